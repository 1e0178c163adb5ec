' Builds the asset list screen's WinForms layout out of nested layout objects. Sections hold
' columns, columns hold rows, rows hold cells, and each cell carries at most one control taken
' from the shared Configuration's Fields. CreateScreen stacks a fixed-height header section above
' a second section of three side-by-side columns: an expanded filter column, a collapsed filter
' column that starts at zero width, and a content column holding the tab dock. Along the way it
' calls GetFilterPanel for the filter inputs and GetGridPanel for the grid, and registers the grid
' on the tab dock under the key "Grid". Initialise later selects that key. Columns and rows are
' reached by position, so the order in which they are added is part of the layout.
Namespace Asset.List

    ''' <summary>
    ''' Keeps no state beyond the configuration. Each call to CreateScreen builds a new set of
    ''' sections, columns, rows, cells and panels around the controls that _cfg.Fields returns.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Set once in the constructor. Every label, input, button, the grid and the tab control
        ''' used below are read through its Fields member. This class places those controls; the
        ''' only controls it creates itself are the panels returned by GetFilterPanel and
        ''' GetGridPanel.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration, and nothing is laid out until CreateScreen runs. A
        ''' Nothing config is not rejected here; it fails at the first _cfg.Fields access.
        ''' </summary>
        Sub New(config As Configuration)

            _cfg = config

        End Sub

        ''' <summary>
        ''' Brings the grid tab to the front. The "Grid" key must match the one passed to
        ''' AddTabToTabDock in CreateScreen, which is the only place this class adds that tab, so
        ''' CreateScreen has to run first.
        ''' </summary>
        Public Sub Initialise()

            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub

        ''' <summary>
        ''' Returns the whole screen as one LayoutPanel tagged SCREEN_PANEL. Section 0 is the header
        ''' and section 1 holds the filter columns and the content. Both are addressed as s(0) and
        ''' s(1), so the two sections must be added in this order. Building the screen also adds the
        ''' grid tab to _cfg.Fields.Tabs.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            Dim s As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' The header section is fixed at 118 pixels. Its three rows total 32 + 32 + 29 = 93
            ' pixels, and the column's 10-pixel top and bottom padding brings that to 113, leaving
            ' 5 pixels of slack. Raise the 118 if header rows are added or made taller.
            s.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

            ' The header is the only column in section 0, has no width setting, and takes its
            ' colours from MAINFORMSV. Padding arguments follow the WinForms order: left, top,
            ' right, bottom.
            s(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' Inside this block, ViewRows(0), (1) and (2) assume each AddViewRow appends in order.
            ' Each index must therefore follow the AddViewRow call that creates that row.
            With s(0).ViewColumns(0)

                .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

                ' First header row. The title cell is 100 percent and sits beside a 300-pixel user
                ' info cell. If percent cells share whatever the absolute cells leave, as with
                ' WinForms SizeType, a 1000-pixel header minus its 20 pixels of side padding gives
                ' the title 980 - 300 = 680 pixels.
                .ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
                .ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

                .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

                ' The second header row carries only the subtitle, as a single 100-percent cell.
                .ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

                .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

                ' Third header row, 29 pixels high. The export button's cell is 199 pixels wide
                ' with 10 pixels of right padding.
                .ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ExportAssetsReportButton, .WidthSizeType = SizeType.Absolute, .Width = 199, .Padding = New Padding(0, 0, 10, 0)})
                ' An empty cell with no control and no size settings follows the button, so any
                ' width the button does not use stays blank.
                .ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

            End With

            ' Section 1 has no height settings, unlike the 118-pixel header. Its columns are added
            ' in the order expanded filter, collapsed filter, content. The content column is later
            ' reached as ViewColumns(2), so inserting a column ahead of it shifts that index.
            s.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)

            With s(1)

                ' The expanded filter column is 215 pixels wide and uses the header's colours. Its
                ' rows are 41, filter panel, 22 and 39 pixels high. The filter panel row is the
                ' only one here without a fixed height.
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})

                ' Top row of the expanded column: the expanded-state label beside a 30-pixel
                ' collapse button. Its 41-pixel height matches the first row of the collapsed
                ' column.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41,
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})

                ' GetFilterPanel is called inline while this row is built, so every filter control
                ' is placed into its own panel before the rest of section 1 exists. The
                ' FILTER_PANEL Id is the only Id among this column's rows.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetFilterPanel()}}})


                ' A 22-pixel row for Filter_ValidationLabel, between the filter inputs and the
                ' buttons.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22,
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})

                ' Button row: the clear and filter buttons have no width settings and are split by
                ' a 10-pixel empty cell. If paddings are taken from the width, the buttons share
                ' 215 - 5 (column left) - 5 (row left) - 10 (row right) - 10 (gap) = 185 pixels.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39,
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            End With

            ' This is the second column of section 1, and it must stay second: the ViewColumns(1)
            ' calls below and the ViewColumns(2) lookup for the content column rely on that
            ' position.
            With s(1)

                ' The collapsed filter column starts at an absolute width of 0 while the expanded
                ' column is 215. It has its own padding of 5 left and 2 right.
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})

                ' This row is 41 pixels high, the same as the expanded column's first row. It
                ' holds a 30-pixel expand button followed by an empty cell.
                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41,
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                New RalnoRo.WinForms.Layout.Views.ViewCell}})

                ' A 100-pixel row holding the collapsed-state label in a 36-pixel cell. With the
                ' column's 5 and 2 pixels of side padding, that is 43 pixels across.
                .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100,
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

            End With

            With s(1)

                ' The content column, tagged CONTENT_PANEL, has no width setting, unlike the 215-
                ' and 0-pixel filter columns beside it.
                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            End With

            ' Registers the grid panel on the tab dock under "Grid" before the dock itself is
            ' placed in the layout. Initialise later selects this same key.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            ' Index 2 is the content column added just above. The tab dock is the single cell of
            ' its one row, so the grid reaches the screen only through that tab.
            s(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The sections list becomes the screen's layout, with Nothing as the second
            ' constructor argument.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(s, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function
        ''' <summary>
        ''' Wraps the grid in one section, one column, one row and one cell, each set to 100
        ''' percent. The column adds 10 pixels of padding on every side, and the grid's cell adds 6
        ''' pixels at the bottom.
        ''' </summary>
        Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim s As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            s.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

            With s(0)

                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})

                ' The grid is the only control in this panel.
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            End With

            ' AutoScroll with an AutoScrollMinSize of 935 by 200 carries the WinForms meaning of
            ' those properties: when the tab area is smaller than that, scroll bars appear rather
            ' than the content shrinking further. Both remaining constructor arguments are
            ' Nothing.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(s, Nothing, Nothing) With {.AutoScrollMinSize = New System.Drawing.Size(935, 200), .AutoScroll = True}

        End Function
        ''' <summary>
        ''' Lays out the filter inputs shown in the expanded column as one column of rows in a
        ''' single section. Each filter is a 23-pixel label row followed by a 29-pixel input row,
        ''' and consecutive filters are separated by 12-pixel spacer rows. There are 25 such label
        ''' and input pairs, followed by three 29-pixel checkbox rows that keep each label in the
        ''' same row as its checkbox.
        ''' </summary>
        Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim s As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' The section sets only 20 pixels of top padding, and the column adds 5 pixels on the
            ' right.
            s.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)})

            With s(0)

                .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

                ' The first filter pair, for the serial number, has no spacer row above it, only
                ' the section's 20-pixel top padding.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}}})

                ' From here on, every filter is preceded by a 12-pixel spacer row with no cells.
                ' To add a filter, copy the spacer, label (23) and input (29) rows together, 64
                ' pixels in all, with both controls taken from _cfg.Fields.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}}})
                ' Label rows and input rows each hold one cell with no width settings, so the
                ' control in that cell is the row's only content.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockStockLocationStockLocationIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockStockLocationStockLocationIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockHandlingUnitStockLocationNameFilterTextBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockHandlingUnitStockLocationNameFilterTextBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockStockLocationNameFilterTextBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockStockLocationNameFilterTextBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockStockLocationNoFilterTextBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InStockStockLocationNoFilterTextBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                ' Filters follow one another strictly in the order of these rows, so moving a pair
                ' means moving its spacer, label and input rows together.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CompositeOwnerClientIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CompositeOwnerClientIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                ' The sales order filter uses a selector instead of a combo box, and its label row
                ' follows the same 23-pixel pattern.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Label}}})
                ' This is the only filter input row with two cells. The selector has 3 pixels of
                ' right padding and sits beside a 28-pixel button with 6 pixels of bottom padding.
                ' If the unsized cell takes what the button leaves, a 200-pixel row gives the
                ' selector 200 - 28 = 172 pixels, 3 of them padding.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28,
                                .Padding = New Padding(0, 0, 0, 6)}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.WorkflowTypeIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.WorkflowTypeIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.BadgeClientIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.BadgeClientIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LabelClientIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.LabelClientIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ManufactureYearFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ManufactureYearFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterAssetStatusIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterAssetStatusIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterAssetMatchTypeIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterAssetMatchTypeIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterServiceTypeIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterServiceTypeIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CriticalFailureCategoryIDFilterComboBox_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CriticalFailureCategoryIDFilterComboBox}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                ' The delivery date range is laid out as two ordinary label and input pairs, the
                ' from date before the to date.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DeliveryFromDateFilterDatePicker_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DeliveryFromDateFilterDatePicker}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DeliveryToDateFilterDatePicker_Label}}})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DeliveryToDateFilterDatePicker}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                ' Checkbox rows differ from the pairs above. Each is a single 29-pixel row, with
                ' the label in a cell without width settings and the checkbox in a 13-pixel cell
                ' on the right, and there is no separate label row.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HasNoManufactureYearFilterCheckBox_Label},
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HasNoManufactureYearFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                ' IsInStorage and IsNotInStorage are separate checkboxes in adjacent rows, and the
                ' layout does nothing to link them.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsInStorageFilterCheckBox_Label},
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsInStorageFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})

                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsNotInStorageFilterCheckBox_Label},
                                                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsNotInStorageFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})

                ' A trailing 12-pixel spacer after the last checkbox.
                .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

                ' The final row is added through AddRow with no arguments rather than AddViewRow,
                ' so it is given no height, Id or cells here.
                .ViewColumns(0).AddRow()

            End With

            ' Passes the single section and the literal 1734, where GetGridPanel passes Nothing in
            ' that position. The fixed rows above total 25 × (23 + 29) + 3 × 29 + 28 × 12 = 1300 +
            ' 87 + 336 = 1723 pixels before the 20-pixel section padding. The literal is not
            ' computed from the rows, so it does not change when filter rows are added or removed.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(s, 1734, Nothing)

        End Function

    End Class

End Namespace
