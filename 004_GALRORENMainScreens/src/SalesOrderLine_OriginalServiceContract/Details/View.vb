' Builds the layout of a filterable grid screen by placing controls taken from the configuration
' into nested sections, columns, rows and cells. CreateScreen stacks a header strip above a body
' section that holds an expanded filter column, a collapsed filter column and a content column.
' GetFilterPanel supplies the stacked filter inputs for the expanded column. GetGridPanel supplies
' the grid page, which is registered as the "Grid" tab of the tab dock. Initialise selects that
' tab, so it must run after CreateScreen has added it.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout

Namespace SalesOrderLine_OriginalServiceContract.Details

    ''' <summary>
    ''' Arranges controls and creates none of its own: every control it places comes from the Fields
    ''' of the configuration it is given.
    ''' </summary>
    Public Class View

#Region "Constructor"

        ''' <summary>
        ''' Set once in the constructor and read by every layout method to reach the shared controls
        ''' and the tab dock.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Screen Creation"

        ''' <summary>
        ''' Selects the tab by the same "Grid" key that CreateScreen passes to AddTabToTabDock, so
        ''' the two strings must match.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Nested items are reached by index, such as sections(0).ViewColumns(0).ViewRows(2). Each
        ''' index is the position at which that item was added, so inserting or reordering an Add
        ''' call shifts every later index that refers to the same list.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim sections As New List(Of ViewSection)
            ' Header section. It is declared AutoSize with height 118, which is close to its three
            ' rows (32 + 32 + 29 = 93) plus the column's 10 top and 10 bottom padding.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 118})
            ' Tagged with the header panel Id and painted with the application colours.
            sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
            ' The title takes 100 percent of the width left over, and the user info label beside
            ' it keeps a fixed 300.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.AutoSize, .Width = 300})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Third header row. The edit button is 160 wide with 10 of right padding.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditSalesOrderButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' An empty cell with no control follows the button, so the row has two cells.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' FilterPanel Side
            sections.Add(New ViewSection)

            ' Expanded filter column with a declared width of 215. The two filter columns and the
            ' content column below all share section 1.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.AutoSize, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            ' Heading row: the filter label is on the left, and the 30-wide collapse button is on
            ' the right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.AutoSize, .Height = 41, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.AutoSize, .Width = 30}})})
            ' The filter inputs from GetFilterPanel go in a row tagged with the filter panel Id.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = GetFilterPanel()}})})
            ' A 22-high row reserved for the filter validation label.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 22, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}})})
            ' Clear and Filter buttons with an empty 10-wide cell between them as a gap.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.AutoSize, .Height = 39, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = SizeType.AutoSize, .Width = 10}, New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}})})

            ' Collapsed filter column. It is declared with width 0, while the expanded column
            ' above is declared with 215.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.AutoSize, .Width = 0})
            ' The expand button sits here, paired with the collapse button in the expanded column.
            ' It is followed by an empty cell.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 41, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.AutoSize, .Width = 30}, New ViewCell})})
            ' A narrow 36-wide, 100-high cell holds the collapsed filter label.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 100, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.AutoSize, .Width = 36}})})

            ' Content column. No size is set here, unlike the two filter columns.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The grid panel has to be registered as a tab before the tab dock is placed in the
            ' content row below. Initialise later selects it by this key.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}})})

            ' The whole screen is returned as one LayoutPanel tagged with the screen panel Id.
            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the grid page from three sections: a toolbar, the grid, and a button bar. Section
        ''' 2 is added only after sections 0 and 1 are filled in.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            Dim sections As New List(Of ViewSection)
            ' The toolbar is 39 high, and the grid section below it takes 100 percent of the
            ' remaining height.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 39})
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

            ' The first toolbar column is 360 wide. Its label gets 120, and the combo box takes
            ' the rest as 100 percent.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.AutoSize, .Width = 360, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalServiceContractIDComboBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalServiceContractIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The second toolbar column is 200 wide and holds the 171-wide assign button.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.AutoSize, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid_OriginalServiceContractAssignButton, .WidthSizeType = SizeType.AutoSize, .Width = 171, .Padding = New Padding(0, 0, 0, 6)})

            ' The third toolbar column takes the leftover width as 100 percent and has a single
            ' empty cell.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' The grid fills its section at 100 percent in both directions.
            sections(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The bottom button bar is created here. That makes it index 2 in the sections list.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 35})
            sections(2).AddViewColumn(New ViewColumn)
            sections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 30})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            ' An empty cell comes before the Cancel and Save buttons, which are each 100 wide with
            ' 10 of right padding.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            Dim p = New Panel(sections)
            With p
                ' With AutoScroll on, scroll bars appear once the panel's client area is smaller
                ' than 935 by 447.
                .AutoScrollMinSize = New Drawing.Size(935, 447)
                .AutoScroll = True
            End With
            Return p
        End Function

        ''' <summary>
        ''' Stacks six filters vertically. Each filter uses the same three rows: a 23-high label, a
        ''' 29-high input and an empty 12-high spacer, so each filter adds 64.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            Dim sections As New List(Of ViewSection)
            ' 20 of top padding above the first filter label.
            sections.Add(New ViewSection With {.Padding = New Padding(0, 20, 0, 0)})
            sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}})})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}})})
            ' Empty spacer row that separates this filter from the next.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Label}})})
            ' The sales order selector shares its row with a 28-wide button, and a 3-pixel right
            ' pad keeps the two apart.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)}, New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Button, .WidthSizeType = SizeType.AutoSize, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}})})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.OriginalAssetTypeIDFilterComboBox_Label}})})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.OriginalAssetTypeIDFilterComboBox}})})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.OriginalAssetModelIDFilterComboBox_Label}})})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.OriginalAssetModelIDFilterComboBox}})})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.OriginalManufacturerIDFilterComboBox_Label}})})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.OriginalManufacturerIDFilterComboBox}})})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.OriginalManufactureYearFilterComboBox_Label}})})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.OriginalManufactureYearFilterComboBox}})})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            ' One more row, added with no arguments, after the last spacer.
            sections(0).ViewColumns(0).AddRow()

            ' Unlike GetGridPanel, this panel is built with a second constructor argument of 395
            ' and does not set any scrolling properties.
            Return New Panel(sections, 395)
        End Function

#End Region

    End Class

End Namespace
