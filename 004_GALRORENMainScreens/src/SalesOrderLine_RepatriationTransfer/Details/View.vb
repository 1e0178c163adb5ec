' Arranges the controls of a details screen into a header, a filter area that has an expanded
' column and a collapsed column, and a tabbed content area holding a grid with Save and Cancel
' buttons, all built from the RalnoRo layout model. In that model a list of ViewSection objects
' holds ViewColumns, which hold ViewRows, which hold ViewCells, and the list is turned into a
' LayoutPanel or Panel at the end. Every control placed comes from the shared Configuration's
' Fields, so this class only arranges controls and creates none of them. CreateScreen builds the
' whole screen and calls GetFilterPanel and GetMainPanel for the nested parts, registering the
' main content as the tab "Main". Initialise selects that tab by the same name, so it relies on
' CreateScreen having registered it first.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrderLine_RepatriationTransfer.Details

    ''' <summary>
    ''' Holds only the configuration. Each build method creates a fresh section list on every call,
    ''' so the class keeps no layout state between calls.
    ''' </summary>
    Public Class View

#Region "Declarations"

        ''' <summary>
        ''' Set once in the constructor and read by every method through its Fields. Because nothing
        ''' here replaces it, all layouts built by one View place the same control instances.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Stores the configuration as given. No layout is built here, so nothing appears until
        ''' CreateScreen is called.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config

        End Sub

#End Region

#Region "Initialise"

        Public Sub Initialise()
            ' The tab name must match the "Main" passed to AddTabToTabDock in CreateScreen, the
            ' only place in this class where the tab is added. Calling Initialise before
            ' CreateScreen would ask for a tab this class has not yet registered.
            _cfg.Fields.Tabs.SelectTab("Main")

        End Sub

#End Region

#Region "Screen"

        ''' <summary>
        ''' Builds two sections. Section 0 is the header. Section 1 holds three side-by-side
        ''' columns: the expanded filters, the collapsed filter strip and the content. Later steps
        ''' reach every part by position; for example, sections(1).ViewColumns(2) is the content
        ''' column only because it is the third column added to the second section. Inserting a
        ''' section, column or row earlier would shift every index that follows and put controls in
        ''' the wrong place.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            'section(0) Header Panel
            Dim sections As New List(Of ViewSection)

            'HeaderPanel
            sections.Add(New ViewSection() With {
                             .HeightSizeType = SizeType.AutoSize,
                             .Height = 118
                         })

            ' The header column takes the header panel id and the MAINFORMSV colours. Its padding
            ' of 10 on every side frames the three rows added below it.
            sections(0).AddViewColumn(New ViewColumn With {
                                          .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                          .BackColor = MAINFORMSV.ApplicationColor,
                                          .ForeColor = MAINFORMSV.ForeColor,
                                          .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' First header row, holding the title and the user info. The three header rows are 32,
            ' 32 and 29 high, which sum to 93. Adding the column's 10 top and 10 bottom padding
            ' gives 113, just under the 118 set on the section.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .HeightSizeType = SizeType.AutoSize,
                                                      .Height = 32
                                                  })

            ' The title is the only percent-sized cell in this row, at 100. The user info next to
            ' it is AutoSize with a figure of 300.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' Added second, so the user info follows the title in the row's cell order.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.AutoSize, .Width = 300})

            ' Second header row. ViewRows(1) below is valid only because this row is added here,
            ' after row 0.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .HeightSizeType = SizeType.AutoSize,
                                                      .Height = 32
                                                  })


            ' The subtitle sits alone in its row at 100 percent.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' Third header row, 29 high, sized for the edit button it holds.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .HeightSizeType = SizeType.AutoSize,
                                                      .Height = 29
                                                  })
            ' The edit button is AutoSize with 160. Its Padding of (0, 0, 10, 0) puts 10 on the
            ' right only, since Padding takes left, top, right and bottom in that order.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EditSalesOrderButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' An empty cell with no control and no size follows the button, so the button is not
            ' the last cell in the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            'SUB FILTER PANEL
            sections.Add(New ViewSection)

            'ExpandedFilterPanel
            sections(1).AddViewColumn(New ViewColumn With {
                                          .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                          .BackColor = MAINFORMSV.ApplicationColor,
                                          .ForeColor = MAINFORMSV.ForeColor,
                                          .WidthSizeType = SizeType.AutoSize,
                                          .Width = 215,
                                          .Padding = New Padding(5, 0, 0, 10)
                                      })


            ' Top row of the expanded filter column: the filter label plus a collapse button,
            ' AutoSize at 30. This column is AutoSize with 215 while the collapsed column below
            ' uses 0, so the width figure is the main setting that differs between the two forms.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .Padding = New Padding(0, 0, 2, 0),
                                                      .HeightSizeType = SizeType.AutoSize,
                                                      .Height = 41,
                                                      .ViewCells = New List(Of ViewCell) From {
                                                               New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                               New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.AutoSize, .Width = 30}
                                                           }
                                                  })

            ' This row carries the FILTER_PANEL id and holds the panel built by GetFilterPanel, so
            ' GetFilterPanel runs during CreateScreen. Unlike its neighbours, the row sets no
            ' height size type.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                                  .ViewCells = New List(Of ViewCell) From {
                                                           New ViewCell With {.Control = GetFilterPanel()}
                                                       }
                                              })

            ' A 22-high row for the filter validation label, between the filter fields and the
            ' action buttons.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = SizeType.AutoSize,
                                                  .Height = 22,
                                                  .ViewCells = New List(Of ViewCell) From {
                                                           New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                                                       }
                                              })

            ' Clear and Filter buttons separated by a 10-wide AutoSize cell with no control, which
            ' serves only as a gap. The row is padded 5 on the left and 10 on the right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .Padding = New Padding(5, 0, 10, 0),
                                                  .HeightSizeType = SizeType.AutoSize,
                                                  .Height = 39,
                                                  .ViewCells = New List(Of ViewCell) From {
                                                           New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                           New ViewCell With {.WidthSizeType = SizeType.AutoSize, .Width = 10},
                                                           New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
                                                       }
                                                  })

            'CollapsedFilterPanel
            sections(1).AddViewColumn(New ViewColumn With {
                                          .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                          .BackColor = MAINFORMSV.ApplicationColor,
                                          .ForeColor = MAINFORMSV.ForeColor,
                                          .Padding = New Padding(5, 0, 2, 10),
                                          .WidthSizeType = SizeType.AutoSize,
                                          .Width = 0
                                      })

            ' Top row of the collapsed column. Its height of 41 matches the collapse row in the
            ' expanded column. The 30-wide expand button mirrors the 30-wide collapse button, and
            ' an empty cell follows it.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                      .HeightSizeType = SizeType.AutoSize,
                                                      .Height = 41,
                                                      .ViewCells = New List(Of ViewCell) From {
                                                          New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.AutoSize, .Width = 30},
                                                          New ViewCell
                                                      }
                                                  })

            ' The collapsed filter label is AutoSize with a width of 36 and sits in a row 100
            ' high.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                                                       .HeightSizeType = SizeType.AutoSize,
                                                       .Height = 100,
                                                       .ViewCells = New List(Of ViewCell) From {
                                                           New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.AutoSize, .Width = 36}
                                                       }
                                                   })

            'ContentPanel
            sections(1).AddViewColumn(New ViewColumn With {
                                          .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                      })

            'Tabs
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())

            ' The Main tab is added to the dock on the line above, before the dock is placed in
            ' the content column. So when the dock enters the layout, it already holds
            ' GetMainPanel's content.
            sections(1).ViewColumns(2).AddViewRow(New ViewRow With {
                                                         .ViewCells = New List(Of ViewCell) From {
                                                             New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                                                     }
                                                 })

            ' The finished section list goes to a LayoutPanel with the SCREEN_PANEL id. The View
            ' keeps no reference to the list, so any change to the layout means calling
            ' CreateScreen again.
            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

#End Region

#Region "Panels"

        ''' <summary>
        ''' Builds the Main tab content as three stacked sections: a toolbar that is AutoSize with
        ''' 39, the grid section at 100 percent, and a button bar that is AutoSize with 35. The
        ''' third section is added only after the grid's cells are in place, which works because
        ''' sections(2) is used only after that Add.
        ''' </summary>
        Private Function GetMainPanel() As Panel

            ' This is a new list, separate from the one in CreateScreen, so the indexes below
            ' count from 0 again.
            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection() With {
                         .HeightSizeType = SizeType.AutoSize,
                         .Height = 39
                     })

            ' The only percent-sized section in this panel, which makes it the one meant to take
            ' the remaining height for the grid.
            sections.Add(New ViewSection() With {
                         .HeightSizeType = SizeType.Percent,
                         .Height = 100
                     })


            ' Left toolbar column, AutoSize with 250 and padded 10 on every side. The add-all
            ' button inside it is 199 wide, and 199 plus 10 left and 10 right padding is 219,
            ' within the 250.
            sections(0).AddViewColumn(New ViewColumn() With {
                                          .WidthSizeType = SizeType.AutoSize,
                                          .Width = 250,
                                          .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' A single 29-high row for the add-all button.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29
                                                 })
            ' The add-all button has 6 of bottom padding and nothing else, the same bottom padding
            ' given to the grid below.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                          .Control = _cfg.Fields.Main_SalesOrderTransferLine_AddAllButton,
                                                          .WidthSizeType = SizeType.AutoSize,
                                                          .Width = 199,
                                                          .Padding = New Padding(0, 0, 0, 6)
                                                        })

            ' Right toolbar column at 100 percent width, also padded 10 on every side.
            sections(0).AddViewColumn(New ViewColumn() With {
                                          .WidthSizeType = SizeType.Percent,
                                          .Width = 100,
                                          .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' Its one row is percent-sized at 100 and holds a single empty cell.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.Percent,
                                                    .Height = 100
                                                 })
            ' An empty 100-percent cell with no control. It is the only content of the second
            ' toolbar column.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})


            ' The grid column is percent-sized at 100 and uses the same 10-unit padding as the
            ' toolbar columns, so its edges line up with theirs.
            sections(1).AddViewColumn(New ViewColumn() With {
                                          .WidthSizeType = SizeType.Percent,
                                          .Width = 100,
                                          .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' One percent-sized row at 100, so the grid cell is the only thing in the growing
            ' section.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                      .HeightSizeType = SizeType.Percent,
                                                      .Height = 100
                                                  })

            'Grid
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'OrderProcessStepPanel
            sections.Add(New ViewSection() With {
                         .HeightSizeType = SizeType.AutoSize,
                         .Height = 35
                     })

            ' The button bar's column is created with default settings and, unlike every other
            ' column here, has no padding or size set.
            sections(2).AddViewColumn(New ViewColumn())

            ' The row is AutoSize with 30, inside a section that is AutoSize with 35.
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize,
                                                                        .Height = 30}
                                                 )
            ' An empty first cell with no size set, ahead of the two buttons. It makes Cancel and
            ' Save the second and third cells.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            ' Cancel comes before Save in cell order. Both are AutoSize with 100 and have 10 of
            ' right padding.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            ' Save is the last cell, yet it still carries the same right padding of 10 as Cancel.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' AutoScroll is turned on with a minimum scroll size of 935 by 447, so the tab content
            ' keeps at least that area and scrolls when less space is available.
            Return New Panel(sections) With {.AutoScrollMinSize = New System.Drawing.Size(935, 447), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Builds the filter fields as one column. Each field uses three rows: a label row 23 high,
        ''' a control row 29 high and an empty spacer 12 high, which is 64 per field. Thirteen
        ''' fields follow that pattern, giving 13 times 64, or 832. The checkbox row (29) and its
        ''' spacer (12) add 41 for a total of 873, and the section's top padding of 20 brings it to
        ''' 893. A final AddRow closes the column.
        ''' </summary>
        Private Function GetFilterPanel() As Panel


            ' This is a local list, separate from the other two methods, so sections(0) here means
            ' this panel's single section.
            Dim sections As New List(Of ViewSection)
            ' The only section in this panel. Its padding is 20 at the top and nothing on the
            ' other sides.
            sections.Add(New ViewSection() With {
                                         .Padding = New Padding(0, 20, 0, 0)
                         })

            ' One column for every field, with 5 of right padding so the controls stop short of
            ' the panel's right edge.
            sections(0).AddViewColumn(New ViewColumn() With {
                                          .Padding = New Padding(0, 0, 5, 0)
                                      })

            ' The owner client filter comes first: its label row, followed on the next line by its
            ' combo box row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.OwnerClientIDFilterComboBox_Label}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.OwnerClientIDFilterComboBox}
                                                    }
                                                 })
            ' A spacer row with no cells, only a height of 12. The same spacer follows every
            ' field, so removing one closes the gap between two fields.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                     .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 12
                                                  })


            ' Consignment client filter, using the same 23, 29 and 12 pattern as the owner filter
            ' above.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 12
                                                 })

            ' Location filter, using the same label, combo box and spacer pattern.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 12
                                                  })
            ' The handling unit location name is a text box rather than a combo box, but it keeps
            ' the same 23 and 29 row heights so the column stays even.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                     .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 23,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameFilterTextBox_Label}
                                                    }
                                                  })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameFilterTextBox}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 12
                                                  })

            ' Asset status filter, following the same three-row pattern.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.FilterAssetStatusIDFilterComboBox_Label}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.FilterAssetStatusIDFilterComboBox}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 12
                                                 })

            ' Asset type filter, following the same three-row pattern.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                     .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 23,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}
                                                     }
                                                  })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                     .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 29,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}
                                                     }
                                                  })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                     .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 12
                                                 })

            ' Asset model filter, following the same three-row pattern.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}
                                                      }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 12
                                                 })

            ' Manufacturer filter, following the same three-row pattern.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox}
                                                      }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                     .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 12
                                                  })

            ' Current service contract filter, following the same three-row pattern.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.CurrentServiceContractIDFilterComboBox_Label}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.CurrentServiceContractIDFilterComboBox}
                                                      }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 12
                                                  })


            ' Critical failure category filter, following the same three-row pattern.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.CriticalFailureCategoryIDFilterComboBox_Label}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.CriticalFailureCategoryIDFilterComboBox}
                                                    }
                                                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 12
                                                 })

            ' The label row for the current sales order selector. Its control row below differs
            ' from the others by holding two cells.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.CurrentSalesOrderIDFilterSelector_Label}
                                                    }
                                                 })
            ' The selector and a 28-wide AutoSize button share one row. The selector's right
            ' padding of 3 separates them, and the button's bottom padding of 6 matches the
            ' add-all button in GetMainPanel.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.CurrentSalesOrderIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                                                        New ViewCell With {.Control = _cfg.Fields.CurrentSalesOrderIDFilterSelector_Button, .WidthSizeType = SizeType.AutoSize, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
                                                    }
                                                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 12
                                                 })

            ' Asset serial number is a text box, again at 23 and 29 so it lines up with the combo
            ' box fields.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 23,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}
                                                    }
                                                 })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}
                                                    }
                                                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 12
                                                 })

            ' The stock cage location name text box is the last field that uses the three-row
            ' pattern.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 23,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell With {.Control = _cfg.Fields.StockCageStockLocationNameFilterTextBox_Label}
                                                     }
                                                  })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.StockCageStockLocationNameFilterTextBox}
                                                    }
                                                 })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 12
                                                  })

            ' The checkbox and its label share one 29-high row. The checkbox is AutoSize with 13,
            ' so this field takes 29 plus a 12 spacer, or 41, instead of the 64 used by the other
            ' fields.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                     .HeightSizeType = SizeType.AutoSize,
                                                     .Height = 29,
                                                     .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.IsNotPendingTransferFilterCheckBox_Label},
                                                        New ViewCell With {.Control = _cfg.Fields.IsNotPendingTransferFilterCheckBox, .WidthSizeType = SizeType.AutoSize, .Width = 13}
                                                     }
                                                  })


            ' Trailing spacer after the checkbox row, matching the gap that follows every other
            ' field.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.AutoSize,
                                                    .Height = 12
                                                 })

            ' A row added with no settings through AddRow. It is the last row of the column, below
            ' every field.
            sections(0).ViewColumns(0).AddRow()

            ' Unlike GetMainPanel, no scroll settings are set on this panel here. It is returned
            ' directly into the FILTER_PANEL row in CreateScreen.
            Return New Panel(sections, 884)

        End Function

#End Region

    End Class

End Namespace
