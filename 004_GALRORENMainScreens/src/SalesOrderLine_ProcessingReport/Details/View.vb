' Builds the layout of a WinForms report screen out of nested ViewSection, ViewColumn, ViewRow and
' ViewCell descriptions, placing controls that the Configuration's Fields already hold.
' CreateScreen makes a fixed-height header with titles, user info and seven export buttons, then a
' body section with three columns: an expanded filter column, a collapsed filter column that
' starts at zero width, and a content column hosting the tab dock. The two private helpers build
' the filter form and the scrolling summary grid panel that CreateScreen inserts. Initialise
' selects the tab that CreateScreen registers under the same key, so CreateScreen has to have run
' first for that tab to exist.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Constants = RalnoRo.WinForms.Constants
Imports Panel = RalnoRo.WinForms.Layout.Panels.Panel

Namespace SalesOrderLine_ProcessingReport.Details
    Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen and of the tab dock; set once in the
        ''' constructor and never replaced.
        ''' </summary>
        ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The key string must match the one passed to AddTabToTabDock in CreateScreen, or a
        ''' different tab is asked for.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("SalesOrderLine_ProcessingSummary")
        End Sub

        ''' <summary>
        ''' Indexes such as ViewRows(2) or ViewColumns(1) refer to the order of the Add calls above
        ''' them, so inserting or reordering an Add shifts which element later lines configure.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header height of 118 has to hold the column's 10 top and 10 bottom padding plus
            ' rows of 32, 32 and 29, which is 113, leaving 5 to spare; taller rows would need a
            ' larger section height.
            Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
            }

            viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title cell takes 100 percent beside the fixed 300-wide user info cell on the
            ' same row.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The seven export buttons have fixed widths of 165, 165, 179 and four times 160, 1149
            ' in total, each with 10 of right padding as a gap before the next button.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportSalesOrderLine_ProcessingButton, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportSalesOrderLine_CheckedInBreakdownButton, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportSalesOrderLine_CheckInPhotoBreakdownButton, .WidthSizeType = SizeType.Absolute, .Width = 179, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportSalesOrderLine_StockCageReSortBreakdownButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportSalesOrderLine_ProcessingBreakdownButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportSalesOrderLine_ForeignAssetDecisionBreakdownButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportSalesOrderLine_DestructionBreakdownButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' An empty cell with no size set ends the button row after the fixed-width buttons.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' The body section sets no height, unlike the 118-high header before it.
            viewSections.Add(New ViewSection)

            ' The expanded filter column is 215 wide and stacks a title row with a 30-wide
            ' collapse button, the filter form, a validation message row and the clear/filter
            ' button row.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                }
            })
            ' This row has the FILTER_PANEL Id and no height set; it is the only unsized row in
            ' the column, between fixed rows of 41, 22 and 39.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = GetFilterPanel()}
                }
            })
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                }
            })
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                    New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
                }
            })

            ' The collapsed column starts at width 0, so only the expanded filter column shows at
            ' first; the two columns carry distinct Ids from Constants.View.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                    New ViewCell
                }
            })
            ' The collapsed label gets a fixed 36-wide cell in a 100-high row under the expand
            ' button.
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                }
            })

            viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL}) 'Report Content

            ' The summary panel is registered with the tab dock before the dock itself is placed
            ' into the layout below.
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine_ProcessingSummary", GetSalesOrderLine_ProcessingSummaryPanel())

            viewSections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds a single cell that fills the whole panel with the summary grid, inside 10 of
        ''' padding on each side and 6 extra at the bottom of the cell.
        ''' </summary>
        Private Function GetSalesOrderLine_ProcessingSummaryPanel() As Panel
            Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }
            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_ProcessingSummaryGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Dim ret = New Panel(viewSections)
            ' With AutoScroll on, a panel made smaller than 935 by 200 scrolls instead of
            ' squeezing the grid below that size.
            ret.AutoScrollMinSize = New Size(935, 200)
            ret.AutoScroll = True
            Return ret
        End Function

        ''' <summary>
        ''' Stacks seven label and input pairs in one column, for the date from, date to,
        ''' consignment client, service type, service contract, asset type and asset model filters.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
            }
            viewSections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

            ' Each pair is a 23-high label row, then a 29-high input row, then a 12-high empty
            ' spacer row, 64 in all; seven pairs give 448, below the section's 20 of top padding.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DateFromFilterDatePicker_Label}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DateFromFilterDatePicker}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DateToFilterDatePicker_Label}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DateToFilterDatePicker}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ServiceTypeIDFilterComboBox_Label}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ServiceTypeIDFilterComboBox}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox_Label}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}}
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' The column ends with a row from AddRow, given no size here, after the last 12-high
            ' spacer.
            viewSections(0).ViewColumns(0).AddRow()

            Return New Panel(viewSections, 453)
        End Function

    End Class
End Namespace
