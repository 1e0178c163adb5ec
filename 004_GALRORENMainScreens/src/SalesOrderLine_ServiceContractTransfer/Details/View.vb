' Builds the layout for a screen that filters assets and transfers them between service contracts
' on sales order lines; it only arranges controls that the Configuration's Fields already holds
' and creates none of its own. CreateScreen nests ViewSection, ViewColumn, ViewRow and ViewCell
' objects into a header band over a row with three side-by-side columns: an expanded filter panel,
' a collapsed filter strip and a content area. The two private builders supply the filter form and
' the tab page that CreateScreen embeds. In this class the "Main" tab is added only by
' CreateScreen, so Initialise depends on CreateScreen having run first.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Types
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrderLine_ServiceContractTransfer.Details
Public Class View

    ''' <summary>
    ''' Read-only and set once in the constructor; every control placed below comes from its Fields,
    ''' so a layout change never needs a new control created here.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the "Main" tab, which CreateScreen registers in the tab dock; call this after
    ''' CreateScreen so that tab exists.
    ''' </summary>
    Public Sub Initialise()
        With _cfg.Fields
            .Tabs.SelectTab("Main")
        End With
    End Sub

    ''' <summary>
    ''' Items are reached by position (layout(1), ViewColumns(2), ViewRows(1) and so on), so each
    ''' index depends on the order of the Add calls before it; reordering or inserting an Add shifts
    ''' every later index in the same list.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        ' The header section is fixed at 118 pixels; its three rows (32 + 32 + 29 = 93) plus the
        ' column's 10-pixel top and bottom padding come to 113, leaving 5 pixels of slack.
        Dim layout = New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
        }
        ' Each panel column is tagged with a shared library constant as its Id, so it can be
        ' identified by that name rather than by its position.
        layout(0).AddViewColumn(New ViewColumn With {
                                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                .BackColor = MAINFORMSV.ApplicationColor,
                                .ForeColor = MAINFORMSV.ForeColor,
                                .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
        ' Title row: the title takes the percentage-sized remainder, and the user-info label keeps
        ' a fixed 300 pixels on the right.
        layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The edit button keeps a fixed 160 pixels with 10 pixels of right padding. The empty cell
        ' after it holds no control and only fills the rest of the row.
        layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EditSalesOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)})
        layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
        ' Added after the header, so it becomes index 1. It sets no height of its own, so it takes
        ' whatever space the layout gives it below the 118-pixel header.
        layout.Add(New ViewSection())
        ' First of three columns in this section: the expanded filter panel, fixed at 215 pixels
        ' wide.
        layout(1).AddViewColumn(New ViewColumn With {
                                .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                .BackColor = MAINFORMSV.ApplicationColor,
                                .ForeColor = MAINFORMSV.ForeColor,
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 215,
                                .Padding = New System.Windows.Forms.Padding(5, 0, 0, 10)})
        ' Top row of the expanded panel: the filter heading shares 41 pixels of height with a
        ' 30-pixel-wide collapse button.
        layout(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                .Padding = New System.Windows.Forms.Padding(0, 0, 2, 0),
                                                .HeightSizeType = SizeType.Absolute,
                                                .Height = 41,
                                                .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
            New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
        }})
        ' The filter form itself is built by GetFilterPanel. This row sets no height and carries
        ' its own Id, unlike its fixed-height neighbours.
        layout(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                            .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                            .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = GetFilterPanel()}
        }})
        ' A 22-pixel row reserved for the filter validation label, placed between the filter form
        ' and its buttons.
        layout(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                .HeightSizeType = SizeType.Absolute,
                                                .Height = 22,
                                                .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}
        }})
        ' Clear and Filter sit on either side of an empty 10-pixel cell that acts only as a gap.
        ' Neither button has a width, so they share the rest of the row.
        layout(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                .Padding = New System.Windows.Forms.Padding(5, 0, 10, 0),
                                                .HeightSizeType = SizeType.Absolute,
                                                .Height = 39,
                                                .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
            New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10},
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}
        }})
        ' The collapsed strip starts at width 0, so only the 215-pixel expanded column shows at
        ' first; it holds the expand button and the collapsed filter label.
        layout(1).AddViewColumn(New ViewColumn With {
                                .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                .BackColor = MAINFORMSV.ApplicationColor,
                                .ForeColor = MAINFORMSV.ForeColor,
                                .Padding = New System.Windows.Forms.Padding(5, 0, 2, 10),
                                .WidthSizeType = SizeType.Absolute,
                                .Width = 0})
        ' The 30-pixel expand button is followed by an empty cell that takes the rest of the
        ' 41-pixel row.
        layout(1).ViewColumns(1).AddViewRow(New ViewRow() With {
                                            .HeightSizeType = SizeType.Absolute,
                                            .Height = 41,
                                            .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
            New ViewCell
        }})
        ' A 100-pixel-tall row that holds the collapsed filter label in a 36-pixel-wide cell.
        layout(1).ViewColumns(1).AddViewRow(New ViewRow() With {
                                            .HeightSizeType = SizeType.Absolute,
                                            .Height = 100,
                                            .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
        }})
        ' Third column (index 2) with no width set, leaving it the space the two filter columns do
        ' not use.
        layout(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' GetMainPanel is called here, and its panel is registered as the "Main" tab before the
        ' tab dock is placed in the content column below. This is also the registration that
        ' Initialise's SelectTab relies on.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
        ' The whole tab dock, not a single tab page, fills the content column's only row and cell.
        layout(1).ViewColumns(2).AddViewRow(
            New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        ' Wraps both sections in the screen's root LayoutPanel, tagged with the screen-panel Id.
        Return New LayoutPanel(layout) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the page for the "Main" tab with three sections stacked top to bottom: a 39-pixel
    ''' toolbar, a grid that stretches, and a 35-pixel button bar.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        ' Only two sections are created here; the button bar is appended later as layout(2), so
        ' the grid section stays at index 1.
        Dim layout = New List(Of ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39},
            New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        ' Toolbar left column: 250 pixels wide with 10 pixels of padding on every side, holding a
        ' single 29-pixel row.
        layout(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The add-all button is 199 pixels wide. Adding the column's 20 pixels of horizontal
        ' padding gives 219, which fits within the 250-pixel column.
        layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_SalesOrderTransferLine_AddAllButton, .WidthSizeType = SizeType.Absolute, .Width = 199, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
        ' The right column takes 100 percent of the remaining toolbar width and holds only an
        ' empty cell, so the add-all button stays pinned to the left.
        layout(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
        layout(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        layout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
        ' The grid section has a single percentage-sized column, row and cell, so the grid takes
        ' all of that section's space inside the 10-pixel padding.
        layout(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
        layout(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        layout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
        ' Appended as the third section (index 2), fixed at 35 pixels, holding a 30-pixel row of
        ' buttons.
        layout.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        layout(2).AddViewColumn(New ViewColumn)
        layout(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        layout(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        ' The empty leading cell is added first and has no width set, so Cancel and then Save,
        ' each 100 pixels wide with 10 pixels of right padding, follow it toward the end of the
        ' row.
        layout(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)})
        layout(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)})
        ' AutoScroll with a minimum scroll size of 935 by 447 pixels asks for scrolling, rather
        ' than squeezing, once the visible area is smaller than that.
        Return New Panel(layout) With {.AutoScrollMinSize = New Size(935, 447), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Builds the stacked filter form shown in the expanded filter column. Each filter is a
    ''' 23-pixel label row, then a 29-pixel input row, then a 12-pixel empty spacer row.
    ''' </summary>
    Private Function GetFilterPanel() As Panel
        ' A single section whose 20-pixel top padding separates the first filter label from the
        ' heading row above it in the expanded column.
        Dim layout = New List(Of ViewSection) From {New ViewSection With {.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)}}
        ' The 5-pixel right padding keeps the inputs clear of the column's right edge.
        layout(0).AddViewColumn(New ViewColumn() With {.Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)})
        ' First filter group; the next ten groups below repeat the same 23/29/12 pattern, so a new
        ' filter should keep those heights to match the rest.
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                            .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}
                                            })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                            .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}
                                            })
        ' The empty 12-pixel rows carry no cells and only space one filter group from the next.
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterAssetStatusIDFilterComboBox_Label}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterAssetStatusIDFilterComboBox}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CurrentServiceContractIDFilterComboBox_Label}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CurrentServiceContractIDFilterComboBox}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CriticalFailureCategoryIDFilterComboBox_Label}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CriticalFailureCategoryIDFilterComboBox}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                            .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CurrentSalesOrderIDFilterSelector_Label}}
                                            })
        ' The only input row with two controls: the selector takes what is left after the 28-pixel
        ' button, and its 3 pixels of right padding keep the two apart.
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                            .HeightSizeType = SizeType.Absolute, .Height = 29,
                                            .ViewCells = New List(Of ViewCell) From {
                                                New ViewCell With {.Control = _cfg.Fields.CurrentSalesOrderIDFilterSelector, .Padding = New System.Windows.Forms.Padding(0, 0, 3, 0)},
                                                New ViewCell With {.Control = _cfg.Fields.CurrentSalesOrderIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)}
                                                }
                                            })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}}
        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}}
                    })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                                    .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageStockLocationNameFilterTextBox_Label}}
                                    })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                        .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageStockLocationNameFilterTextBox}}
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' The check box breaks the label-above-input pattern. Its label and its 13-pixel-wide box
        ' share one 29-pixel row, and no separate 23-pixel label row comes first.
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                        .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {.Control = _cfg.Fields.IsNotPendingTransferFilterCheckBox_Label},
                                            New ViewCell With {.Control = _cfg.Fields.IsNotPendingTransferFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                                        }
                                        })
        layout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' A final row is added with no height or cells set, after all the fixed-height rows.
        layout(0).ViewColumns(0).AddRow()

        ' The height is set explicitly at 756 pixels. The fixed rows above add up to 745 pixels:
        ' eleven groups of 23 + 29 + 12 = 64, which is 704, plus the 29 + 12 check-box rows.
        Return New Panel(layout) With {.Height = 756}
    End Function


End Class
End Namespace
