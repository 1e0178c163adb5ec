' Builds the layout for the stock location summary screen out of controls that already exist on
' the shared Configuration's Fields, and creates none of its own. CreateScreen puts together a
' fixed-height header band above a second band. That band holds a filter column that can expand or
' collapse, followed by a content column with a tab dock. GetStockLocation_SummaryPanel and
' GetStockLocation_ItemPanel each build one tab page for that dock, and GetFilterPanel builds the
' stack of filter controls. Initialise picks a tab by the same key that CreateScreen registers, so
' it depends on CreateScreen having added the tabs first.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Main.MAINFORMSV
Imports RalnoRo.WinForms
Namespace StockLocation_Summary.Details
    ''' <summary>
    ''' Arranges controls into sections, columns, rows and cells. The controls it places all come
    ''' from the injected configuration.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Source of every control and of the tab dock that this view places; it is set once in the
        ''' constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Stores the configuration as given; no control is touched until CreateScreen or
        ''' Initialise is called.
        ''' </summary>
        Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' Makes the summary tab the visible one; call this only after CreateScreen has added the
        ''' tabs to the dock.
        ''' </summary>
        Public Sub Initialise()
            ' The key must match the first AddTabToTabDock call in CreateScreen character for
            ' character, or a different tab, or none, is selected.
            _cfg.Fields.Tabs.SelectTab("StockLocation_Summary")
        End Sub

#Region "Create Screen"
        ''' <summary>
        ''' Returns the whole screen as a two-section layout panel: a 118-pixel header and a body
        ''' made up of the filter column, the collapsed filter strip and the tab content. Columns
        ''' and rows are reached by position (Item(0), ViewColumns(1) and so on), so the order of
        ''' the Add calls fixes every index used later in the method.
        ''' </summary>
        Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Sections stack from top to bottom in the order they are added; index 0 is the header
            ' and index 1 is the body.
            Dim sections As New List(Of Layout.Views.ViewSection)

            ' The header rows below total 32 + 32 + 29 = 93 pixels, plus 10 pixels of column
            ' padding top and bottom, which makes 113 and leaves 5 pixels spare within this fixed
            ' 118.
            sections.Add(New Layout.Views.ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 118
            })
            With sections
                ' The header takes its colours from the application colour settings so that it
                ' matches the filter columns below, which use the same pair.
                .Item(0).AddViewColumn(New Layout.Views.ViewColumn With {
                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                    .BackColor = ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Padding(10, 10, 10, 10)
                })
                'Title Panel
                With .Item(0).ViewColumns(0)
                    ' First header row: the title, with the user info on the same line.
                    .AddViewRow(New Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 32
                    })
                    ' At Percent 100 the title takes whatever width the fixed 300-pixel user info
                    ' cell next to it leaves over.
                    .ViewRows(0).ViewCells.Add(
                        New Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.HeaderPanelTitleLabel,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                        }
                    )
                    ' A fixed width keeps the user info the same size however wide the window is.
                    .ViewRows(0).ViewCells.Add(
                        New Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 300
                        }
                    )
                    ' Second header row, holding only the subtitle across the full width.
                    .AddViewRow(New Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 32
                    })
                    .ViewRows(1).ViewCells.Add(
                        New Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                        }
                    )
                    ' The third header row has one empty cell, so it only fills vertical space.
                    .AddViewRow(New Layout.Views.ViewRow With {
                      .HeightSizeType = SizeType.Absolute,
                      .Height = 29
                  })
                    ' A cell with no control, giving the row its single column.
                    .ViewRows(2).ViewCells.Add(
                        New Layout.Views.ViewCell
                    )
                End With
                'Filter Panel
                .Add(New Layout.Views.ViewSection)
                ' Body section; its columns are, by position, 0 for the expanded filter, 1 for the
                ' collapsed strip and 2 for the content.
                With .Item(1)
                    ' Expanded filter column at a fixed 215 pixels; with 5 pixels of left padding
                    ' that leaves 210 pixels for its rows.
                    .AddViewColumn(New Layout.Views.ViewColumn With {
                        .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                      .BackColor = ApplicationColor,
                      .ForeColor = MAINFORMSV.ForeColor,
                      .WidthSizeType = SizeType.Absolute,
                      .Width = 215,
                      .Padding = New Padding(5, 0, 0, 10)
                  })
                    With .ViewColumns(0)
                        ' Filter header row: the label fills the width left after the 30-pixel
                        ' collapse button, and the row's 2-pixel right padding keeps the button
                        ' off the column edge.
                        .AddViewRow(New Layout.Views.ViewRow With {
                            .Padding = New Padding(0, 0, 2, 0),
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 41,
                            .ViewCells = New List(Of Layout.Views.ViewCell) From {
                                New Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                                },
                                New Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.FilterPanelCollapseButton,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 30
                                }
                            }
                        })
                        ' This row is given no height type, unlike its fixed-height neighbours,
                        ' and holds the filter stack. GetFilterPanel is called right here, without
                        ' parentheses, so its panel is built while the screen is being laid out.
                        .AddViewRow(New Layout.Views.ViewRow With {
                            .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                            .ViewCells = New List(Of Layout.Views.ViewCell) From {
                                New Layout.Views.ViewCell With {
                                    .Control = GetFilterPanel
                                }
                            }
                        })
                        ' A 22-pixel row under the filters for the validation label.
                        .AddViewRow(New Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 22,
                            .ViewCells = New List(Of Layout.Views.ViewCell) From {
                                 New Layout.Views.ViewCell() With {
                                       .Control = _cfg.Fields.Filter_ValidationLabel
                                       }
                                                          }
                        })
                        ' Button row: Clear, then a 10-pixel empty spacer cell, then Filter.
                        ' Neither button has a width set, and the row's padding of 5 on the left
                        ' and 10 on the right insets them.
                        .AddViewRow(New Layout.Views.ViewRow With {
                            .Padding = New Padding(5, 0, 10, 0),
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 39,
                            .ViewCells = New List(Of Layout.Views.ViewCell) From {
                                New Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.FilterPanelClearButton
                                },
                                New Layout.Views.ViewCell With {
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 10
                                },
                                New Layout.Views.ViewCell With {
                                        .Control = _cfg.Fields.FilterPanelFilterButton
                                       }
                            }
                        })
                    End With
                    'Collapsed Panel
                    .AddViewColumn(New Layout.Views.ViewColumn With {
                        .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                        .BackColor = ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(5, 0, 2, 10),
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 0
                    })
                    ' Collapsed strip, starting at Absolute width 0 so that it takes no space
                    ' while the expanded column shows. Its first row puts the 30-pixel expand
                    ' button ahead of an empty cell.
                    With .ViewColumns(1)
                        .AddViewRow(New Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 41,
                            .ViewCells = New List(Of Layout.Views.ViewCell) From {
                            New Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.FilterPanelExpandButton,
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 30
                            },
                            New Layout.Views.ViewCell
                        }
                        })

                        ' A 100-pixel row holding the collapsed filter label in a cell 36 pixels
                        ' wide.
                        .AddViewRow(New Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 100,
                            .ViewCells = New List(Of Layout.Views.ViewCell) From {
                            New Layout.Views.ViewCell With {
                                .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 36
                            }
                        }
                        })
                    End With
                    ' Content column with no width settings; it receives the tab dock below.
                    .AddViewColumn(New Layout.Views.ViewColumn With {
                        .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                      })
                    ' Each tab's panel is built here when the tab is registered. The keys are the
                    ' strings that Initialise and other tab lookups must use.
                    _cfg.Fields.Tabs.AddTabToTabDock("StockLocation_Summary", GetStockLocation_SummaryPanel)
                    _cfg.Fields.Tabs.AddTabToTabDock("StockLocation_Item", GetStockLocation_ItemPanel)
                    ' The content column has one row whose single cell holds the dock that now
                    ' contains both tabs.
                    .ViewColumns(2).AddViewRow(New Layout.Views.ViewRow With {
                        .ViewCells = New List(Of Layout.Views.ViewCell) From {
                            New Layout.Views.ViewCell() With {
                                .Control = _cfg.Fields.Tabs.TabDock
                                }
                                                         }
                      })
                End With
            End With
            ' The outer panel carries the screen panel Id taken from the library's view constants.
            Return New Layout.Panels.LayoutPanel(sections) With {
              .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
          }
        End Function

        ''' <summary>
        ''' Summary tab page: a 39-pixel toolbar over a grid that fills the rest, scrolling once the
        ''' page is smaller than its minimum size.
        ''' </summary>
        Private Function GetStockLocation_SummaryPanel() As Layout.Panels.Panel
            Dim sections As New List(Of Layout.Views.ViewSection)

            ' 39 = 10 pixels of column padding at the top + the 29-pixel button row; the padding
            ' below falls outside this height.
            sections.Add(New Layout.Views.ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 39
            })
            ' The second section takes 100 percent of the height left after the toolbar.
            sections.Add(New Layout.Views.ViewSection With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })


            With sections
                ' The differant rows
                ' Row 1 - Options Row
                .Item(0).AddViewColumn(New Layout.Views.ViewColumn With {
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 200,
                        .Padding = New Padding(10, 10, 10, 10)
                })
                ' Column / Button Row
                With .Item(0).ViewColumns(0)
                    ' Column 0 is 200 pixels wide; after 10 pixels of padding on each side it
                    ' leaves 180, and the 160-pixel export button fits inside that.
                    .AddViewRow(New Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 29
                    })
                    ' The 6-pixel bottom padding on the cell draws the button in from the row's
                    ' lower edge.
                    .ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.StockLocation_Summary_ExportToExcelButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 160,
                            .Padding = New Padding(0, 0, 0, 6)
                     })
                End With

                ' A stretching column after the export button pushes it to the left.
                .Item(0).AddViewColumn(New Layout.Views.ViewColumn With {
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100,
                        .Padding = New Padding(10, 10, 10, 10)
                })
                With .Item(0).ViewColumns(1)
                    .AddViewRow(New Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 29
                    })
                    ' An empty 100-percent cell whose only job is to fill the stretching column.
                    .ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                     })
                End With
                ' Set the width and height of the Custom Grid
                .Item(1).AddViewColumn(New Layout.Views.ViewColumn With {
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100,
                        .Padding = New Padding(10, 10, 10, 10)
                })
                With .Item(1).ViewColumns(0) ' Left Hand View
                    ' A single full-height row, so the grid fills the whole lower section apart
                    ' from padding.
                    .AddViewRow(New Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Percent,
                        .Height = 100
                    })
                    .ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Control = _cfg.Fields.StockLocation_SummaryGrid,
                            .Padding = New Padding(0, 0, 0, 6)
                     })

                End With

            End With
            ' The sections are wrapped in a panel so that scrolling can be set on the result.
            Dim pnl As New Layout.Panels.Panel(sections)
            With pnl
                ' With AutoScroll on, scroll bars appear once the panel is smaller than 935 by 229
                ' pixels. Of that height, 39 goes to the toolbar and 190 to the grid area.
                .AutoScrollMinSize = New Size(935, 229)
                .AutoScroll = True
            End With
            Return pnl
        End Function

        ''' <summary>
        ''' Item tab page: it follows the same plan as the summary page, but its toolbar is taller
        ''' and adds two filter combo boxes on the right.
        ''' </summary>
        Private Function GetStockLocation_ItemPanel() As Layout.Panels.Panel
            Dim sections As New List(Of Layout.Views.ViewSection)

            ' 68 = 10 pixels of top padding + two 29-pixel rows, sized for the filter column that
            ' holds the two combo rows.
            sections.Add(New Layout.Views.ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 68
            })
            sections.Add(New Layout.Views.ViewSection With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })


            With sections
                ' Row 1 - Options Row
                .Item(0).AddViewColumn(New Layout.Views.ViewColumn With {
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 200,
                        .Padding = New Padding(10, 10, 10, 10)
                })
                ' Column / Button Row
                With .Item(0).ViewColumns(0)
                    .AddViewRow(New Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 29
                    })
                    .ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.StockLocation_Item_ExportToExcelButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 160,
                            .Padding = New Padding(0, 0, 0, 6)
                     })
                End With
                ' Center
                .Item(0).AddViewColumn(New Layout.Views.ViewColumn With {
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100,
                        .Padding = New Padding(10, 10, 10, 10)
                })
                With .Item(0).ViewColumns(1)
                    .AddViewRow(New Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 29
                    })
                    .ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                     })
                End With
                ' Right-hand column, fixed at 500 pixels; after padding that leaves 480, so each
                ' combo box gets 480 - 150 = 330 pixels beside its 150-pixel label.
                .Item(0).AddViewColumn(New Layout.Views.ViewColumn With {
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 500,
                        .Padding = New Padding(10, 10, 10, 10)
                })
                With .Item(0).ViewColumns(2)
                    .AddViewRow(New Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 29
                    })
                    ' Label and combo share the row. The label is fixed at 150 pixels and the
                    ' combo fills what is left.
                    .ViewRows(0).ViewCells.Add(
                        New Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.StockLocation_Item_StockLocationStockLocationIDFilterComboBox_Label,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 150,
                            .Padding = New Padding(0, 0, 0, 6)
                        }
                    )
                    .ViewRows(0).ViewCells.Add(
                        New Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.StockLocation_Item_StockLocationStockLocationIDFilterComboBox,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(0, 0, 0, 6)
                        }
                    )
                    ' The second row repeats the label and combo pattern for the location type
                    ' filter.
                    .AddViewRow(New Layout.Views.ViewRow With {
                                .HeightSizeType = SizeType.Absolute,
                                .Height = 29
                          })
                    .ViewRows(1).ViewCells.Add(
                                New Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.StockLocation_Item_StockLocationTypeIDFilterComboBox_Label,
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 150,
                                    .Padding = New Padding(0, 0, 0, 6)
                                }
                            )
                    .ViewRows(1).ViewCells.Add(
                                New Layout.Views.ViewCell With {
                                    .Control = _cfg.Fields.StockLocation_Item_StockLocationTypeIDFilterComboBox,
                                    .WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(0, 0, 0, 6)
                                }
                            )
                End With
                ' Set the width and height of the Custom Grid
                .Item(1).AddViewColumn(New Layout.Views.ViewColumn With {
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100,
                        .Padding = New Padding(10, 10, 10, 10)
                })
                With .Item(1).ViewColumns(0) ' Left Hand View
                    .AddViewRow(New Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Percent,
                        .Height = 100
                    })
                    ' The item grid fills the single full-height row, as the summary grid does on
                    ' its page.
                    .ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Control = _cfg.Fields.StockLocation_ItemGrid,
                            .Padding = New Padding(0, 0, 0, 6)
                     })

                End With
            End With
            Dim pnl As New Layout.Panels.Panel(sections)
            With pnl
                ' Minimum scroll size is 935 by 287, which is 68 for the toolbar and 219 for the
                ' grid area, so this page starts scrolling at a greater height than the summary
                ' page.
                .AutoScrollMinSize = New Size(935, 287)
                .AutoScroll = True
            End With
            Return pnl
        End Function

        ''' <summary>
        ''' Builds the filter stack placed in the expanded column: a location combo and two asset
        ''' checkboxes, with fixed rows separated by 12-pixel spacer rows.
        ''' </summary>
        Private Function GetFilterPanel() As Layout.Panels.Panel
            Dim sections As New List(Of Layout.Views.ViewSection)
            ' The 20-pixel top padding sets the stack apart from the filter header row above it.
            sections.Add(New Layout.Views.ViewSection With {
                .Padding = New Padding(0, 20, 0, 0)
            })
            With sections.Item(0)
                .AddViewColumn(New Layout.Views.ViewColumn With {
                          .Padding = New Padding(0, 0, 5, 0)
                      })
                With .ViewColumns(0)
                    ' Fixed rows in order: 23 label, 29 combo, 12 spacer, 29 checkbox, 12, 29
                    ' checkbox, 12, a total of 146 pixels before the final row.
                    .AddViewRow(New Layout.Views.ViewRow With {
                                .HeightSizeType = SizeType.Absolute,
                                .Height = 23,
                                .ViewCells = New List(Of Layout.Views.ViewCell) From {
                                    New Layout.Views.ViewCell() With {
                                          .Control = _cfg.Fields.LocationIDFilterComboBox_Label
                                     }
                                                                                     }
                          })
                    .AddViewRow(New Layout.Views.ViewRow With {
                                .HeightSizeType = SizeType.Absolute,
                                .Height = 29,
                                .ViewCells = New List(Of Layout.Views.ViewCell) From {
                                    New Layout.Views.ViewCell() With {
                                          .Control = _cfg.Fields.LocationIDFilterComboBox
                                          }
                                                                                     }
                          })
                    ' This spacer row has no cells and separates the combo from the first checkbox
                    ' row.
                    .AddViewRow(New Layout.Views.ViewRow With {
                                .HeightSizeType = SizeType.Absolute,
                                .Height = 12
                                            })
                    ' The label cell has no width set and fills what is left after the checkbox's
                    ' fixed 13-pixel cell.
                    .AddViewRow(New Layout.Views.ViewRow With {
                                .HeightSizeType = SizeType.Absolute,
                                .Height = 29,
                                .ViewCells = New List(Of Layout.Views.ViewCell) From {
                                    New Layout.Views.ViewCell() With {
                                          .Control = _cfg.Fields.HasAssetFilterCheckBox_Label
                                          },
                                    New Layout.Views.ViewCell() With {
                                          .Control = _cfg.Fields.HasAssetFilterCheckBox,
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 13
                                          }
                                                                                         }
                          })
                    .AddViewRow(New Layout.Views.ViewRow With {
                                .HeightSizeType = SizeType.Absolute,
                                .Height = 12
                                            })
                    .AddViewRow(New Layout.Views.ViewRow With {
                                .HeightSizeType = SizeType.Absolute,
                                .Height = 29,
                                .ViewCells = New List(Of Layout.Views.ViewCell) From {
                                    New Layout.Views.ViewCell() With {
                                          .Control = _cfg.Fields.HasNoAssetFilterCheckBox_Label
                                          },
                                    New Layout.Views.ViewCell() With {
                                          .Control = _cfg.Fields.HasNoAssetFilterCheckBox,
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 13
                                          }
                                                                                         }
                          })
                    .AddViewRow(New Layout.Views.ViewRow With {
                                .HeightSizeType = SizeType.Absolute,
                                .Height = 12
                                            })
                    ' A last row with no size settings, added after the final spacer.
                    .AddRow()
                End With
            End With
            ' Builds the panel from the single section, passing 151 as the second constructor
            ' argument.
            Return New Layout.Panels.Panel(sections, 151)
        End Function
#End Region

    End Class
End Namespace
