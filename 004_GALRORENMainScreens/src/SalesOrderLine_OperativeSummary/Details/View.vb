' Builds the WinForms layout tree for an operative summary screen of sales order lines and hands
' the finished tree back as a single layout panel. CreateScreen stacks a fixed-height header
' section over a body section. The body holds three columns: an expanded filter column, a
' collapsed filter column and a content column. The content column shows a tab dock holding two
' grid panels, and the filter column embeds the panel built by GetFilterPanel. Every control comes
' from the shared configuration's Fields, so this class only positions controls and never creates
' them. Initialise relies on the tab keys that CreateScreen registers.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrderLine_OperativeSummary.Details
    ''' <summary>
    ''' Turns the controls held by a Configuration into nested sections, columns, rows and cells,
    ''' which is the structure the layout library's panels take.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen and of the tab container, fixed for the
        ''' life of the view.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration only; no layout is built until CreateScreen is called.
        ''' </summary>
        Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Chooses which tab the dock shows first.
        ''' </summary>
        Public Sub Initialise()
            ' The key matches the first key passed to AddTabToTabDock in CreateScreen, so the
            ' total grid panel is the one displayed. Renaming either string on its own breaks that
            ' match.
            _cfg.Fields.Tabs.SelectTab("SalesOrderLine_OperativeSummaryTotal")
        End Sub

        ''' <summary>
        ''' Assembles the whole screen top-down: the header section is filled first, then the body
        ''' section's filter and content columns. The tab pages are registered before the tab dock
        ''' control is placed in the content column.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header section has a fixed height of 118 pixels rather than a share of the form,
            ' so it does not grow when the window is resized.
            Dim viewSections As New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
        }

            ' A single header column spans the section and uses the application colours. Its
            ' 10-pixel padding on all sides leaves room for the three rows below: 32 + 32 + 29 =
            ' 93 pixels plus 20 of vertical padding makes 113, inside the 118-pixel section.
            viewSections(0).AddViewColumn(New ViewColumn() With {
                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Padding(10, 10, 10, 10)})

            ' Rows are added and then reached by index, so each ViewRows(n) below must follow the
            ' nth AddViewRow call on this column.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title takes the full percentage width, while the user info label beside it is
            ' pinned to 300 pixels. This keeps the user info a constant size as the window width
            ' changes.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The subtitle row holds one cell, so the subtitle gets the whole row width.
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The three export buttons have fixed widths of 335, 328 and 349 pixels. Each also has
            ' 10 pixels of right padding, which acts as the gap to the next button.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportSalesOrderLine_OperativeSummaryTotalButton, .WidthSizeType = SizeType.Absolute, .Width = 335, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportSalesOrderLine_OperativeSummarySubTotalButton, .WidthSizeType = SizeType.Absolute, .Width = 328, .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportSalesOrderLine_OperativeProcessingButton, .WidthSizeType = SizeType.Absolute, .Width = 349, .Padding = New Padding(0, 0, 10, 0)})

            ' An empty cell with default sizing follows the fixed-width buttons at the end of the
            ' row.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' The body section has no height settings, unlike the fixed header, so it takes its
            ' size from the section defaults.
            viewSections.Add(New ViewSection)
            ' The expanded filter column has a fixed width of 215 pixels and carries the
            ' EXPANDED_FILTER_PANEL Id. It is listed first, so it sits at the left edge of the
            ' body.
            viewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 215,
                        .Padding = New Padding(5, 0, 0, 10)})


            ' The column's top row is 41 pixels high and holds the filter title plus a 30-pixel
            ' collapse button. The title cell has no width set, so it shares the rest of the row.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(0, 0, 2, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of ViewCell) From {
                            New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                            New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                    }})


            ' This row has no height settings and carries the FILTER_PANEL Id. It hosts the
            ' label-and-input stack built by GetFilterPanel, between the fixed title row above and
            ' the fixed rows below.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                    .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetFilterPanel()}}})

            ' A 22-pixel row under the filters is reserved for the validation label.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22,
                 .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})

            ' The action row places Clear and Filter side by side, with a 10-pixel empty cell as
            ' the gap. The two button cells have no width set.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0),
                                                          .HeightSizeType = SizeType.Absolute,
                                                          .Height = 39,
                                                          .ViewCells = New List(Of ViewCell) From {
                                                                 New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                 New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                                 New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}
                                                        }})

            ' The collapsed filter column is created with a width of 0, so only the expanded
            ' column shows when the screen is first built. Both filter columns carry distinct Ids
            ' from the layout constants.
            viewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 0,
                        .Padding = New Padding(5, 0, 2, 10)})

            ' The collapsed column's first row matches the 41-pixel height of the expanded title
            ' row. It holds the 30-pixel expand button, followed by an empty cell.
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                          .HeightSizeType = SizeType.Absolute,
                                                          .Height = 41,
                                                          .ViewCells = New List(Of ViewCell) From {
                                                                 New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                                 New ViewCell()
                                                        }})

            ' A 100-pixel row gives the collapsed label a narrow 36-pixel strip.
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                          .HeightSizeType = SizeType.Absolute,
                                                          .Height = 100,
                                                          .ViewCells = New List(Of ViewCell) From {
                                                                 New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                                                        }})

            ' The content column has no width settings and carries the CONTENT_PANEL Id. It is the
            ' third column, so ViewColumns(2) below refers to it.
            viewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The two grid panels are registered on the tab dock under string keys; the first key
            ' is the one Initialise selects. The processing export button in the header has no tab
            ' of its own here.
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine_OperativeSummaryTotal", GetSalesOrderLine_OperativeSummaryTotalPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine_OperativeSummarySubTotal", GetSalesOrderLine_OperativeSummarySubTotalPanel())

            ' The tab dock control is placed in the content column only after both tabs are added.
            ' It fills a single row with no height settings.
            viewSections(1).ViewColumns(2).AddViewRow(New ViewRow() With {
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
                    }})
            ' The finished section list becomes the root layout panel, tagged with the
            ' SCREEN_PANEL Id.
            Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Wraps the total grid in a one-section, one-column, one-row layout where every size is
        ''' 100 percent, so the grid fills its tab page.
        ''' </summary>
        Private Function GetSalesOrderLine_OperativeSummaryTotalPanel() As Panel
            Dim panelViewSection As New List(Of ViewSection)
            panelViewSection.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            panelViewSection(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid takes the full cell, with 6 pixels of bottom padding on top of the column's
            ' 10-pixel padding.
            panelViewSection(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalesOrderLine_OperativeSummaryTotalGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' AutoScroll with a minimum size of 935 by 200 pixels makes the page show scroll bars
            ' instead of shrinking the grid below that size when the tab area is smaller.
            Return New Panel(panelViewSection) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Same structure as the total panel, but holds the subtotal grid. A layout change meant
        ''' for both tabs has to be made in both methods.
        ''' </summary>
        Private Function GetSalesOrderLine_OperativeSummarySubTotalPanel() As Panel
            Dim panelViewSection As New List(Of ViewSection)
            panelViewSection.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

            panelViewSection(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            panelViewSection(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalesOrderLine_OperativeSummarySubTotalGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' Uses the same 935 by 200 scroll minimum as the total panel, so both tabs scroll
            ' alike.
            Return New Panel(panelViewSection) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the vertical stack of filter inputs that goes into the FILTER_PANEL row of the
        ''' expanded filter column. The stack covers eight filters: two dates followed by six combo
        ''' boxes.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            'filterPanelViewItems
            Dim panelViewSection As New List(Of ViewSection)
            ' A 20-pixel top padding separates the first filter label from the column's title row.
            panelViewSection.Add(New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)})

            panelViewSection(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
            ' Each filter follows the same three-row pattern: a 23-pixel label row, a 29-pixel
            ' input row, then an empty 12-pixel spacer. One block is 23 + 29 + 12 = 64 pixels, so
            ' the eight blocks take 512 pixels below the 20-pixel top padding.
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                             New ViewCell() With {.Control = _cfg.Fields.DateFromFilterDatePicker_Label}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {.Control = _cfg.Fields.DateFromFilterDatePicker}}})
            ' The spacer row has no cells; it only adds vertical space before the next label.
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                            New ViewCell() With {.Control = _cfg.Fields.DateToFilterDatePicker_Label}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {.Control = _cfg.Fields.DateToFilterDatePicker}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                            New ViewCell() With {.Control = _cfg.Fields.UserRoleIDFilterComboBox_Label}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {.Control = _cfg.Fields.UserRoleIDFilterComboBox}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                            New ViewCell() With {.Control = _cfg.Fields.ProcessedByUIDFilterComboBox_Label}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {.Control = _cfg.Fields.ProcessedByUIDFilterComboBox}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                            New ViewCell() With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                            New ViewCell() With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                            New ViewCell() With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                            New ViewCell() With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox_Label}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of ViewCell) From {
                                                         New ViewCell() With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox}}})
            panelViewSection(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

            ' After the last 12-pixel spacer, one more row is added with default settings through
            ' AddRow rather than AddViewRow.
            panelViewSection(0).ViewColumns(0).AddRow()
            ' The filter stack is returned as a Panel built with the value 517 passed alongside
            ' the sections.
            Return New Panel(panelViewSection, 517)
        End Function
    End Class
End Namespace
