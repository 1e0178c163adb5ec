' Builds the layout tree for a list screen: a fixed-height header band on top and, below it, a
' body band with three side-by-side columns for the expanded filters, the collapsed filters and
' the content. Every control placed here comes from the Fields of the Configuration passed to the
' constructor, so View only arranges existing controls and never creates them. CreateScreen
' assembles the whole tree. It calls GetFilterPanel for the filter stack and GetGridPanel for the
' grid, which it registers as the "Grid" tab before placing the tab dock. Initialise selects that
' same tab, so it relies on CreateScreen having registered it first.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace StockLocation_StockCage.List
''' <summary>
''' The only state is the configuration. Each call to CreateScreen builds fresh sections, columns
''' and rows around the same field controls. A second call would place those same controls in a
''' second tree and call AddTabToTabDock with "Grid" again.
''' </summary>
Public Class View
    ''' <summary>
    ''' Source of every control and of the tab container. It is set once and only read afterwards,
    ''' so its Fields must already hold the controls when the layout methods run.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Stores the configuration and does no layout work. Nothing is built until CreateScreen is
    ''' called.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub


    ''' <summary>
    ''' Makes the grid tab the visible one. Call it only after CreateScreen, because that is where
    ''' the tab is added.
    ''' </summary>
    Public Sub Initialise()
        ' The key "Grid" must match the key passed to AddTabToTabDock in CreateScreen. If one is
        ' renamed without the other, SelectTab is asked for a tab that was never added.
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub


    ''' <summary>
    ''' Returns the root panel tagged with SCREEN_PANEL, with sections stacked top to bottom:
    ''' section 0 is the header and section 1 is the body. Later lines reach columns, rows and cells
    ''' by position, such as ViewColumns(0) or ViewRows(2). Those positions come purely from the
    ''' order of the Add calls, so inserting a row or column earlier shifts every later index.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        ' The header section is fixed at 118 px. Its three rows add up to 32 + 32 + 29 = 93 px,
        ' and the header column adds 10 px of padding top and bottom, giving 113 px, which fits
        ' inside 118. Taller rows or more padding would need this height raised.
        Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 118}}

        ' The single header column carries the HEADER_PANEL id. Its colours come from MAINFORMSV,
        ' the same pair used for both filter columns, so the header and filter strips share one
        ' colour scheme.
        viewSections(0).AddViewColumn(New ViewColumn With {
                                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(10, 10, 10, 10)})
        ' Row 0 is 32 px tall and holds the title and the user info label. It is reached as
        ' ViewRows(0) because it is the first row added to this column.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                             .Height = 32})
        ' The title is sized by percent (100), while the label added next is fixed in pixels, so
        ' the title is the cell that gives way when width runs short.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100})
        ' Added after the title, so it sits to the title's right, pinned at 300 px.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
        ' Row 1 holds only the subtitle across the full width. It is ViewRows(1) because the title
        ' row was added first.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                             .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
        ' Row 2 is the 29 px action bar. Its buttons appear left to right in the order their cells
        ' are added.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                             .Height = 29})
        ' Each button cell has 10 px of right padding, which spaces the buttons apart. Their
        ' widths of 160, 160, 179 and 165 add up to 664 px across the bar.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddStockLocation_StockCageButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStorage_AddButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 179, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStorage_EndButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
        ' A trailing cell with no control and no size set, placed after the four fixed-width
        ' buttons to fill the rest of the row.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

        ' The body section is added with no size settings. It holds three columns, reached later
        ' as ViewColumns(0), (1) and (2) in the order they are added.
        viewSections.Add(New ViewSection)
        ' The expanded filter column is fixed at 215 px wide and tagged EXPANDED_FILTER_PANEL so
        ' it can be found by id. Its 10 px bottom padding keeps the clear and filter buttons off
        ' the lower edge.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                                                    .BackColor = MAINFORMSV.ApplicationColor,
                                                                    .ForeColor = MAINFORMSV.ForeColor,
                                                                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                    .Width = 215,
                                                                    .Padding = New Padding(5, 0, 0, 10)})
        ' The top row is 41 px tall. The filter caption has no width set and shares the row with
        ' the 30 px collapse button on its right.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0),
                                                                   .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                   .Height = 41,
                                                                   .ViewCells = New List(Of ViewCell) From {
                                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}}})

        ' This row has no size type or height, unlike the fixed 41, 22 and 39 px rows around it.
        ' It holds the long stack built by GetFilterPanel and is tagged FILTER_PANEL.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                                                    .ViewCells = New List(Of ViewCell) From {
                                                                      New ViewCell With {.Control = GetFilterPanel()}}})
        ' A 22 px strip for the filter validation label. It sits between the filter stack and the
        ' buttons, so any message shows just above them.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                              .Height = 22,
                                                                              .ViewCells = New List(Of ViewCell) From {
                                                                                   New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
        ' The button row is 39 px tall. The clear and filter buttons have no width set and are
        ' separated by an empty 10 px cell, and the row padding insets them 5 px from the left and
        ' 10 px from the right.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0),
                                                                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                    .Height = 39,
                                                                      .ViewCells = New List(Of ViewCell) From {
                                                                        New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                        New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 10},
                                                                        New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' The collapsed filter column starts at width 0, so only the expanded column takes space
        ' when the tree is built. Both columns always exist side by side and are told apart by
        ' their ids.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                                           .BackColor = MAINFORMSV.ApplicationColor,
                                                           .ForeColor = MAINFORMSV.ForeColor,
                                                           .Padding = New Padding(5, 0, 2, 10),
                                                           .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 0})
        ' This row mirrors the expanded column's 41 px top row. It holds the 30 px expand button
        ' where the other column has the collapse button, followed by an empty cell.
        viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                              .Height = 41,
                                                                              .ViewCells = New List(Of ViewCell) From {
                                                                                  New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30},
                                                                                  New ViewCell
                                                                                  }})
        ' A 100 px row whose only cell is the collapsed filter caption, 36 px wide.
        viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                              .Height = 100,
                                                                              .ViewCells = New List(Of ViewCell) From {
                                                                                    New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 36}}})

        ' The content column has no width setting, unlike the two fixed filter columns. As the
        ' third column added, it is ViewColumns(2) below.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' Builds the grid panel and registers it under the key "Grid" before the tab dock is
        ' placed in the layout. Initialise later selects this same key.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        ' The content column's single row holds the tab dock itself, not the grid panel, so the
        ' grid appears in the screen only through the tab registered above.
        viewSections(1).ViewColumns(2).AddViewRow(New ViewRow With {
                                                       .ViewCells = New List(Of ViewCell) From {
                                                       New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function


    ''' <summary>
    ''' Wraps the grid in its own tree of one section, one column and one row. The section height
    ''' and the column width are both 100 percent, and the column has 10 px of padding on every
    ''' side.
    ''' </summary>
    Private Function GetGridPanel() As Panel
        Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100}}
        ' Percent sizing here, rather than fixed pixels, lets the grid follow the tab's size down
        ' to the scroll minimum set on the returned panel.
        viewSections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = Windows.Forms.SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent,
                                                                             .Height = 100})
        ' The grid fills its cell. The 6 px bottom padding adds to the column's 10 px, so the grid
        ' ends 16 px above the panel's lower edge.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' AutoScroll with a minimum scroll size of 935 x 200 px. When the tab area is smaller than
        ' that, the panel scrolls instead of squeezing the content below 935 px wide or 200 px
        ' tall.
        Return New Panel(viewSections) With {.AutoScrollMinSize = New Drawing.Size(935, 200), .AutoScroll = True}
    End Function


    ''' <summary>
    ''' Builds the vertical stack of filter inputs shown in the expanded filter column. Text, combo
    ''' and date filters take a 23 px label row, a 29 px input row and a 12 px spacer, 64 px in all.
    ''' Checkbox filters take one 29 px row with the label and a 13 px check box side by side,
    ''' followed by the same spacer. Filters appear top to bottom in call order, so moving a line
    ''' moves that filter on screen.
    ''' </summary>
    Private Function GetFilterPanel() As Panel
        ' The section's 20 px top padding leaves a gap above the first label. That 20 px is also
        ' counted in the height passed when the panel is built.
        Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}}

        ' A single column whose 5 px right padding keeps the inputs off its right edge.
        viewSections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
        ' Each label row and its input row are added back to back, so the label always sits
        ' directly above its input.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterStockLocationStatusIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterStockLocationStatusIDFilterComboBox}}})
        ' A spacer row with no cells. Every filter group, checkbox rows included, ends with one of
        ' these.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockLocationNameFilterTextBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockLocationNameFilterTextBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameFilterTextBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameFilterTextBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        ' A checkbox row: the label cell comes first with no width set, then the 13 px check box
        ' to its right, both within one 29 px row.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                                                  New ViewCell With {.Control = _cfg.Fields.IsInternalFilterCheckBox_Label},
                                                  New ViewCell With {.Control = _cfg.Fields.IsInternalFilterCheckBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 13}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageOwnerClientIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageOwnerClientIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageReturnReasonIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageReturnReasonIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageServiceContractIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageServiceContractIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        ' Same one-row checkbox layout as above, with 29 px for the row and 13 px for the box.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                                                  New ViewCell With {.Control = _cfg.Fields.IsStockCageForeignAssetFilterCheckBox_Label},
                                                  New ViewCell With {.Control = _cfg.Fields.IsStockCageForeignAssetFilterCheckBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 13}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                                                  New ViewCell With {.Control = _cfg.Fields.IsStockCageRepatriationFilterCheckBox_Label},
                                                  New ViewCell With {.Control = _cfg.Fields.IsStockCageRepatriationFilterCheckBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 13}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageAssetModelIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageAssetModelIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageModelGroupIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageModelGroupIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageAssetStatusIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageAssetStatusIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageFailureCategoryIDFilterComboBox_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageFailureCategoryIDFilterComboBox}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        ' Date filters use the same label, input and spacer pattern as the combo boxes. The
        ' stocktake dates below come in From and To pairs, each with its own picker.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AddedDateFilterDatePicker_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AddedDateFilterDatePicker}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LastNonAssetAuditStocktakeDateFromFilterDatePicker_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LastNonAssetAuditStocktakeDateFromFilterDatePicker}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LastNonAssetAuditStocktakeDateToFilterDatePicker_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LastNonAssetAuditStocktakeDateToFilterDatePicker}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LastAssetAuditStocktakeDateFromFilterDatePicker_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LastAssetAuditStocktakeDateFromFilterDatePicker}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LastAssetAuditStocktakeDateToFilterDatePicker_Label}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LastAssetAuditStocktakeDateToFilterDatePicker}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        ' The IsActive checkbox is the last filter in the stack, followed by a final spacer.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                                                  New ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox_Label},
                                                  New ViewCell With {.Control = _cfg.Fields.IsActiveFilterCheckBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 13}}})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        ' A closing row added with AddRow rather than AddViewRow and given no height here. It is
        ' not part of the 1400 px sum below.
        viewSections(0).ViewColumns(0).AddRow()
        ' 1400 equals the fixed rows plus the section's top padding. The 19 label-and-input groups
        ' at 23 + 29 = 52 px give 988, the four checkbox rows at 29 px give 116, and the 23
        ' spacers at 12 px give 276, so 988 + 116 + 276 + 20 = 1400. Adding, removing or resizing
        ' a filter row changes that sum, and this figure would then no longer match the stack.
        Return New Panel(viewSections, 1400)
    End Function
End Class
End Namespace
