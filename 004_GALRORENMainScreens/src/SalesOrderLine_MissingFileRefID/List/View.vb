' Builds a list screen's layout from controls that the Configuration already holds, arranging them
' into sections, columns, rows and cells that a LayoutPanel then hosts. CreateScreen assembles a
' fixed-height header band above a body holding an expanded filter column, a zero-width collapsed
' filter column and a content column. GetFilterPanel and GetGridPanel build the two nested panels:
' the stacked filter fields and the grid, which goes into a tab named "Grid" in the
' configuration's tab dock. Initialise selects that tab, and only CreateScreen adds it, so
' Initialise depends on CreateScreen having run first.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrderLine_MissingFileRefID.List
    ''' <summary>
    ''' Creates no controls of its own: every control placed here is read from _cfg.Fields, so this
    ''' class decides only where the controls sit and how big they are.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Shared source of the controls and the tab container; set once in the constructor and
        ''' read by every layout method.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration; no layout work happens until CreateScreen is called.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Relies on the "Grid" tab that CreateScreen registers through AddTabToTabDock; the name
        ''' must match that call exactly.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Later steps reach parts by position (sections(1).ViewColumns(2), ViewRows(2) and so on),
        ''' so the order of the Add calls below fixes those indexes; inserting a section, column or
        ''' row earlier shifts every index after it.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header band is a fixed 118 pixels high. Its three rows take 32 + 32 + 29 = 93,
            ' and the column's top and bottom padding of 10 each bring the total to 113.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118
                }
            }

            ' One header column carries the HEADER_PANEL id and takes its colours from MAINFORMSV,
            ' so the header shares the filter columns' colouring.
            sections(0).AddViewColumn(
                New ViewColumn() With {
                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Padding(10, 10, 10, 10)
                }
            )

            ' This becomes ViewRows(0) because it is the first row added to the header column.
            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 32
                }
            )

            ' The title is sized as a percentage, while the user-info cell beside it is fixed at
            ' 300 pixels.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell() With {
                    .Control = _cfg.Fields.HeaderPanelTitleLabel,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100
                }
            )
            ' Fixed at 300 pixels, so the user-info text keeps its width whatever the title's
            ' length.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell() With {
                    .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 300
                }
            )

            ' Added second, so it becomes ViewRows(1), which the subtitle cell below relies on.
            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 32
                }
            )

            ' The subtitle is the only cell in row 1, so it gets the whole 100 percent width.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell() With {
                    .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100
                }
            )

            ' A third row, 29 pixels high, becomes ViewRows(2) and holds the action button.
            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                }
            )

            ' The button cell is 179 pixels wide including its 10-pixel right padding, which keeps
            ' a gap before the next cell.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell() With {
                    .Control = _cfg.Fields.AddSalesOrderLine_CheckInPhotoButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 179,
                    .Padding = New Padding(0, 0, 10, 0)
                }
            )

            ' An empty cell with no control or size settings fills the rest of the button row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' The second section sets no height, unlike the 118-pixel header, and holds the filter
            ' and content columns side by side.
            sections.Add(New ViewSection())

            ' This expanded filter column is 215 pixels wide and is ViewColumns(0) of the body
            ' section.
            sections(1).AddViewColumn(
                New ViewColumn() With {
                    .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 215,
                    .Padding = New Padding(5, 0, 0, 10)
                }
            )

            ' The label and the 30-pixel collapse button share a 41-pixel row; the expand button
            ' in the collapsed column sits in a row of the same 41-pixel height.
            sections(1).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .Padding = New Padding(0, 0, 2, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                        },
                        New ViewCell() With {
                            .Control = _cfg.Fields.FilterPanelCollapseButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 30
                        }
                    }
                }
            )

            ' The FILTER_PANEL id marks the row hosting the nested filter panel. The row sets no
            ' height, unlike its fixed-height neighbours.
            sections(1).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = GetFilterPanel()
                        }
                    }
                }
            )

            ' A 22-pixel row keeps space for the filter validation label between the fields and
            ' the buttons.
            sections(1).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 22,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.Filter_ValidationLabel
                        }
                    }
                }
            )

            ' The clear and filter buttons are split by a 10-pixel empty spacer cell; the row's
            ' left and right padding are 5 and 10.
            sections(1).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .Padding = New Padding(5, 0, 10, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.FilterPanelClearButton
                        },
                        New ViewCell() With {
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 10
                        },
                        New ViewCell() With {
                            .Control = _cfg.Fields.FilterPanelFilterButton
                        }
                    }
                }
            )

            ' This column is built with width 0, so as created it takes no horizontal space and
            ' the 215-pixel expanded column is what shows. Its COLLAPSED_FILTER_PANEL id tells it
            ' apart from the expanded one.
            sections(1).AddViewColumn(
                New ViewColumn() With {
                    .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Padding(5, 0, 2, 10),
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 0
                }
            )

            ' Holds the 30-pixel expand button, followed by an empty cell with no settings.
            sections(1).ViewColumns(1).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.FilterPanelExpandButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 30
                        },
                        New ViewCell()
                    }
                }
            )

            ' A 100-pixel-high, 36-pixel-wide cell holds the collapsed filter label.
            sections(1).ViewColumns(1).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 100,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 36
                        }
                    }
                }
            )

            ' Added third, so it is ViewColumns(2); it sets no width, unlike the 215- and 0-pixel
            ' filter columns beside it.
            sections(1).AddViewColumn(
                New ViewColumn() With {
                    .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                }
            )

            ' The grid panel is registered as the "Grid" tab before the tab dock is placed. This
            ' is also the tab that Initialise later selects.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

            ' The tab dock control fills the content column, so the grid reaches the screen only
            ' through the tab registered above.
            sections(1).ViewColumns(2).AddViewRow(
                New ViewRow() With {
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.Tabs.TabDock
                        }
                    }
                }
            )

            ' The outer panel is tagged SCREEN_PANEL and receives both sections in order: the
            ' header first, then the body.
            Return New LayoutPanel(sections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

        ''' <summary>
        ''' Builds a single-cell layout so that the grid fills its tab, with scrolling handled by
        ''' the returned panel.
        ''' </summary>
        Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }

            ' Percent sizing at 100 on the section, column and row lets the grid stretch with the
            ' tab, inside 10 pixels of padding on each side.
            sections(0).AddViewColumn(
                New ViewColumn() With {
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(10, 10, 10, 10)
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            )

            ' The 6-pixel bottom padding leaves a gap beneath the grid inside the padded column.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell() With {
                    .Control = _cfg.Fields.Grid,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                }
            )

            ' AutoScroll is on with a minimum scroll size of 935 by 200 pixels. When the tab is
            ' smaller than that, the panel scrolls instead of squeezing the grid below that size.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {
                .AutoScrollMinSize = New Size(935, 200),
                .AutoScroll = True
            }
        End Function

        ''' <summary>
        ''' Stacks twelve filter inputs in one column; each input has its label above it and a
        ''' spacer below it.
        ''' </summary>
        Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            ' The 20-pixel top padding pushes the first label down from the panel's upper edge.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .Padding = New Padding(0, 20, 0, 0)
                }
            }

            ' The 5-pixel right padding keeps the inputs off the column's right edge.
            sections(0).AddViewColumn(
                New ViewColumn() With {
                    .Padding = New Padding(0, 0, 5, 0)
                }
            )

            ' Each filter follows the same pattern: a 23-pixel label row, a 29-pixel input row and
            ' a 12-pixel spacer row, 64 pixels in all. Across the twelve filters that gives 12 ×
            ' 64 = 768 pixels of fixed rows.
            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.LocationIDFilterComboBox_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.LocationIDFilterComboBox
                        }
                    }
                }
            )

            ' The spacer rows carry no cells; their only job is the 12-pixel gap between one
            ' filter and the next label.
            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.StockCageStockLocationNameFilterTextBox_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.StockCageStockLocationNameFilterTextBox
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.StockLayerStockLocationNameFilterTextBox_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.StockLayerStockLocationNameFilterTextBox
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            ' The two date pickers come next to each other, the from-date first and then the
            ' to-date, in the same label, input, spacer pattern.
            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.CheckedInDateFromFilterDatePicker_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.CheckedInDateFromFilterDatePicker
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            ' The to-date picker's label follows the from-date spacer.
            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.CheckedInDateToFilterDatePicker_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.CheckedInDateToFilterDatePicker
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.ConsignmentClientIDFilterComboBox
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.AssetStatusIDFilterComboBox_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.AssetStatusIDFilterComboBox
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.OwnerClientIDFilterComboBox_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.OwnerClientIDFilterComboBox
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.AssetTypeIDFilterComboBox
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.AssetModelIDFilterComboBox_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.AssetModelIDFilterComboBox
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.ManufacturerIDFilterComboBox
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            ' The serial-number text box is the last filter in the stack.
            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label
                        }
                    }
                }
            )

            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = _cfg.Fields.AssetSerialNoFilterTextBox
                        }
                    }
                }
            )

            ' The final filter still gets its 12-pixel spacer, so the last input is followed by
            ' the same gap as every other one.
            sections(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 12
                }
            )

            ' A final row is appended with no settings given here, after all the fixed-height
            ' rows.
            sections(0).ViewColumns(0).AddRow()

            ' Unlike the grid panel, this panel is created with a second constructor argument,
            ' 773, alongside the sections.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 773)
        End Function
    End Class
End Namespace
