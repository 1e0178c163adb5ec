' Lays out a WinForms screen for a pending list by arranging controls taken from a Configuration
' into nested sections, columns, rows and cells, which are handed to layout panel classes.
' CreateScreen builds a fixed-height header band above a body that holds an expanded filter
' column, a zero-width collapsed filter column and a content column. It calls GetFilterPanel for
' the stacked filter controls and GetGridPanel for the grid, then registers the grid panel in the
' shared tab dock under the key "Grid". Initialise selects a tab by that same key, and only
' CreateScreen adds it, so Initialise should run after CreateScreen. The class creates none of the
' input controls; it only positions the ones held in _cfg.Fields.
Imports RalnoRo.WinForms.Layout.Views

Namespace ClientInvoiceSummaryLine_PendingList.List

Public Class View

    ''' <summary>
    ''' Every control placed by this view, including the tab dock, comes from this configuration's
    ''' Fields; the reference is set once in the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the configuration; no layout is built until CreateScreen is called.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' The key "Grid" must match the one passed to AddTabToTabDock in CreateScreen, or a different
    ''' tab, or none, is selected.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Builds two sections: index 0 is the header band and index 1 is the body. Later steps reach
    ''' rows and columns by index, such as ViewRows(2) and ViewColumns(2), so the order of the Add
    ''' calls fixes those indexes. Each call also builds a new filter panel and grid panel and calls
    ''' AddTabToTabDock again.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        ' The header is fixed at 118 pixels. Its three rows take 32 + 32 + 29 = 93, and the
        ' column's 10-pixel top and bottom padding adds 20, so 113 of the 118 pixels are used.
        Dim sections As New System.Collections.Generic.List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 118
            }
        }

        ' The single header column gets the HEADER_PANEL id and the application colours, with 10
        ' pixels of padding on every side.
        sections(0).AddViewColumn(
            New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            }
        )
        ' The title cell is sized by percent, while the user info cell beside it has a fixed 300
        ' pixels.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300
            }
        )
        ' The second row holds only the subtitle, again at 32 pixels.
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            }
        )
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )
        ' The third row is 29 pixels high. The export button has a fixed width of 160 pixels,
        ' including 10 pixels of right padding.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.ExportClientInvoiceSummaryLine_PendingListButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
            }
        )
        ' An empty cell follows the export button so the row has a cell beyond the button's fixed
        ' width.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        ' The body section sets no height, unlike the 118-pixel header section above it.
        sections.Add(New ViewSection())

        ' Column 0 of the body is the expanded filter column. It has a fixed width of 215 pixels
        ' and the EXPANDED_FILTER_PANEL id, and its padding leaves 10 pixels at the bottom.
        sections(1).AddViewColumn(
            New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .WidthSizeType = SizeType.Absolute,
                .Width = 215,
                .Padding = New System.Windows.Forms.Padding(5, 0, 0, 10)
            }
        )
        ' The top row, 41 pixels high, pairs the filter title label with a collapse button fixed
        ' at 30 pixels wide.
        sections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .Padding = New System.Windows.Forms.Padding(0, 0, 2, 0),
                .HeightSizeType = SizeType.Absolute,
                .Height = 41,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelCollapseButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 30
                    }
                }
            }
        )
        ' The filter row sets no height, unlike its siblings, which have fixed heights of 41, 22
        ' and 39, together 102 pixels. It carries the FILTER_PANEL id and holds the panel built by
        ' GetFilterPanel.
        sections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = GetFilterPanel()
                    }
                }
            }
        )
        ' A 22-pixel row for the filter validation label, placed between the filter controls and
        ' the action buttons.
        sections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 22,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Filter_ValidationLabel
                    }
                }
            }
        )
        ' The clear and filter buttons sit on either side of an empty 10-pixel cell that keeps
        ' them apart. The row has 5 pixels of padding on the left and 10 on the right.
        sections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .Padding = New System.Windows.Forms.Padding(5, 0, 10, 0),
                .HeightSizeType = SizeType.Absolute,
                .Height = 39,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelClearButton
                    },
                    New ViewCell With {
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 10
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelFilterButton
                    }
                }
            }
        )

        ' Column 1 is the collapsed filter column. It starts at width 0, so it takes no space when
        ' the screen is built, while the 215-pixel expanded column shows. The two columns are told
        ' apart by their COLLAPSED_FILTER_PANEL and EXPANDED_FILTER_PANEL ids.
        sections(1).AddViewColumn(
            New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New System.Windows.Forms.Padding(5, 0, 2, 10),
                .WidthSizeType = SizeType.Absolute,
                .Width = 0
            }
        )
        ' The expand button is fixed at 30 pixels wide and is followed by an empty filler cell,
        ' mirroring the collapse button row in column 0.
        sections(1).ViewColumns(1).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 41,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelExpandButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 30
                    },
                    New ViewCell()
                }
            }
        )
        ' The collapsed label is given a 36-pixel wide, 100-pixel tall cell.
        sections(1).ViewColumns(1).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 100,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 36
                    }
                }
            }
        )

        ' Column 2 is the content column. It sets no width and is reached below as ViewColumns(2),
        ' so it must stay the third column added.
        sections(1).AddViewColumn(
            New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            }
        )

        ' The grid panel is built and registered under "Grid" before the tab dock is placed in the
        ' content column. Initialise selects a tab by this same key.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        ' The content column has one row with a single cell holding the whole tab dock, so the
        ' grid reaches the screen only through its tab.
        sections(1).ViewColumns(2).AddViewRow(
            New ViewRow With {
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Tabs.TabDock
                    }
                }
            }
        )

        ' The outer panel is given the SCREEN_PANEL id. The second constructor argument is passed
        ' as Nothing.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds one section, one column, one row and one cell, each set to 100 percent, so the grid
    ''' is the panel's only content. The column adds 10 pixels of padding on every side, and the
    ''' grid cell adds 6 more at the bottom.
    ''' </summary>
    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New System.Collections.Generic.List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        }

        sections(0).AddViewColumn(
            New ViewColumn With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        )
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.Grid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
            }
        )

        ' AutoScroll is on with a minimum scroll area of 935 by 200 pixels, so the panel scrolls
        ' rather than shrinking its content below that size.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing) With {.AutoScrollMinSize = New System.Drawing.Size(935, 200), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Stacks six filter groups in one column: client, sales order, client invoice group, invoice
    ''' line type, asset type and hazardous battery consignment client. Each group is a 23-pixel
    ''' label row, a 29-pixel control row and a 12-pixel spacer row, so 64 pixels per group and 384
    ''' in total. The section adds 20 pixels of top padding before the first group.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New System.Collections.Generic.List(Of ViewSection) From {
            New ViewSection With {
                .Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
            }
        }

        ' The column's 5 pixels of right padding keep the filter controls clear of the right edge
        ' of the 215-pixel filter column.
        sections(0).AddViewColumn(
            New ViewColumn With {
                .Padding = New System.Windows.Forms.Padding(0, 0, 5, 0)
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ClientIDFilterComboBox_Label
                    }
                }
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ClientIDFilterComboBox
                    }
                }
            }
        )
        ' The 12-pixel empty rows are only spacers between filter groups; they hold no cells.
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12}
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.SalesOrderIDFilterSelector_Label
                    }
                }
            }
        )
        ' The sales order row pairs the selector with a 28-pixel button. The selector has 3 pixels
        ' of right padding to separate the two, and the button has 6 pixels of bottom padding.
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.SalesOrderIDFilterSelector,
                        .Padding = New Padding(0, 0, 3, 0)
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.SalesOrderIDFilterSelector_Button,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 28,
                        .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
                    }
                }
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12}
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ClientInvoiceGroupIDFilterComboBox_Label
                    }
                }
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ClientInvoiceGroupIDFilterComboBox
                    }
                }
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12}
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.InvoiceLineTypeIDFilterComboBox_Label
                    }
                }
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.InvoiceLineTypeIDFilterComboBox
                    }
                }
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12}
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label
                    }
                }
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.AssetTypeIDFilterComboBox
                    }
                }
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12}
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.HazardousBatteryConsignmentClientIDFilterComboBox_Label
                    }
                }
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New System.Collections.Generic.List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.HazardousBatteryConsignmentClientIDFilterComboBox
                    }
                }
            }
        )
        ' The spacer after the last group keeps the same 64-pixel rhythm, so every group,
        ' including the sixth, takes the same height.
        sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12}
        )

        ' AddRow appends one further row after all the fixed-height rows, with no size settings
        ' given here.
        sections(0).ViewColumns(0).AddRow()

        ' The panel is created from the single section, with 395 as the second argument and
        ' Nothing as the third.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 395, Nothing)
    End Function
End Class

End Namespace
