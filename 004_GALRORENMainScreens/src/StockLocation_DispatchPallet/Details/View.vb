' Builds the dispatch pallet details screen out of controls held by the configuration.
' CreateScreen lays out a fixed-height header band and a content section, then fills the content
' with a tab dock whose four tabs come from the private panel builders below. Every layout is a
' list of ViewSection objects, each holding ViewColumns, each holding ViewRows of ViewCells. Cells
' are reached by position right after they are added, so each index must match the order of the
' Add calls before it. The class only arranges controls and, apart from one Separator, creates
' none. Initialise selects the Main tab by the same key CreateScreen registers it under.
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators

Namespace StockLocation_DispatchPallet.Details
''' <summary>
''' Holds no state beyond the configuration, so each CreateScreen call builds new section lists
''' around the same control instances taken from _cfg.Fields.
''' </summary>
Public Class View

    ''' <summary>
    ''' Source of every control placed here; it is read through its Fields member and is never
    ''' replaced after construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(config As Configuration)

        _cfg = config

    End Sub

    Public Sub Initialise()

        ' The key "Main" must match the name passed to AddTabToTabDock in CreateScreen; renaming
        ' one without the other leaves this selection pointing at a tab that was never added.
        _cfg.Fields.Tabs.SelectTab("Main")

    End Sub

    ''' <summary>
    ''' Returns the root panel, with section 0 as the header band and section 1 as the content area
    ''' holding the tab dock. The tab panels are built and registered before the dock control is
    ''' placed in the content row.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Dim viewSections As New List(Of ViewSection)

        ' 118 pixels covers the three header rows of 32, 32 and 29 (93 pixels) plus the column's
        ' 10-pixel padding above and below, leaving 5 pixels spare. Changing a row height means
        ' revisiting this figure.
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

        'Header Panel Setup:
        viewSections(0).AddViewColumn(New ViewColumn With {
        .Id = HEADER_PANEL,
        .BackColor = MAINFORMSV.ApplicationColor,
        .ForeColor = MAINFORMSV.ForeColor,
        .Padding = New Padding(10)
      })

        ' The title cell is percent-sized and the user info cell is fixed at 300, so the title
        ' takes the width left over after the user info label.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Both action buttons are fixed at 160 wide, and their 10-pixel right padding is the gap
        ' between them. The trailing empty cell holds no control and only fills the rest of the
        ' row.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PrintLabelButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CloseDispatchPalletButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

        'Content Panel Setup:
        viewSections.Add(New ViewSection)
        ' The content section is added with no size settings, unlike the header's absolute 118.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})

        '###Main Tab
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
        ' Each tab key is the string later used to find the tab, so Initialise depends on the
        ' "Main" key above. The order of these calls is the order in which the tabs are added to
        ' the dock.
        _cfg.Fields.Tabs.AddTabToTabDock("Asset", GetAssetPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("Movement_DispatchPallet", GetMovement_DispatchPalletPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("StockLocationMovement_DispatchPallet", GetStockLocationMovement_DispatchPalletPanel())

        ' The tab dock is the single cell of the single row in the content column, so every tab
        ' panel appears within it.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        ' SCREEN_PANEL, HEADER_PANEL and CONTENT_PANEL come from the imported view constants and
        ' identify the root and its two columns.
        Return New LayoutPanel(viewSections) With {.Id = SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the Main tab. It has a fixed 600-pixel left column of label and field rows, a
    ''' percent-sized right column with a button row above the dispatch layer grid, and a 35-pixel
    ''' bottom section holding Cancel and Save.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        Dim viewSections As New List(Of ViewSection)

        '######################-left
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

        ' The field rows in this column follow one pattern: a 135-pixel label cell, then a 100
        ' percent field cell, each with 6 pixels of bottom padding to space the 29-pixel rows.
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10)})

        ' ViewRows(n) below refers to the nth AddViewRow call on this column, counting from 0.
        ' Inserting a row here shifts every later index by one.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-DispatchPalletID
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' The status label and box share row 0 with the name box. Taking 600, less 20 for padding
        ' and 135 and 65 for the two labels, leaves 380 pixels for the two 100 percent text boxes.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 65, .Padding = New Padding(15, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-LocationPallet
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-StockLocation
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' The 70-pixel button sits after the text box with 6 pixels of left padding, the same
        ' arrangement as the button beside the dispatch load combo box in row 5.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditStockLocation_MoveButton, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(6, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-LayerCount
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LayerCountTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LayerCountTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-LinesCount
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_IsInStockCountTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_IsInStockCountTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-DispatchLoadID
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchLoadIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchLoadIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditDispatchLoadButton, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(6, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-IsActive
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' The separator is the only control this class creates itself. It fills a full row between
        ' the active flag and the three text rows below it.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-Separator
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = New Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-AddedText
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-CompletedText
        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompletedTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompletedTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-ClosedText
        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClosedTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClosedTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        '######################-right
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10)})

        ' The right column is percent-sized, so it receives the width remaining after the fixed
        ' 600-pixel left column.
        viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-Stock Location Summary
        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_StockLocation_CompleteDispatchPalletButton, .WidthSizeType = SizeType.Absolute, .Width = 145, .Padding = New Padding(0, 0, 0, 6)})

        ' Empty filler cell after the 145-pixel button, which holds the button at the left of the
        ' row.
        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

        ' This is the only percent-sized row in the column, so the grid gets the height left after
        ' the 29-pixel button row.
        viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        '-Dispatch Layer Grid
        viewSections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocation_DispatchLayerGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        '######################-bottom
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        ' The bottom section is 35 pixels tall and holds one 30-pixel row.
        viewSections(1).AddViewColumn(New ViewColumn)

        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})

        ' The empty cell comes first so that Cancel and Save follow it at the right end of the
        ' row, each 100 pixels wide with a 10-pixel gap.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' With AutoScroll on and a minimum of 1150 by 447, a smaller tab scrolls instead of
        ' squeezing the fixed-width columns. The left column alone needs 11 rows of 29 plus 20 for
        ' padding, 339 pixels, before the 35-pixel bottom section.
        Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Builds the Asset tab: a 39-pixel header section with export, spacer and filter columns,
    ''' above a percent-sized section filled by the dispatch pallet grid.
    ''' </summary>
    Private Function GetAssetPanel() As Panel

        Dim viewSections As New List(Of ViewSection)

        '******************-header
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39})

        ' Both sections are added up front, so viewSections(1) already exists when the grid is
        ' placed into it further down.
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

        '*******************-Left: Export
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(10)})

        ' The 206-pixel export button fits inside the 250-pixel column after its 10-pixel padding
        ' on each side, which leaves 230 pixels.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        '-export
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Asset_ExportAssetReportToExcelButton, .WidthSizeType = SizeType.Absolute, .Width = 206, .Padding = New Padding(0, 0, 0, 6)})

        '*******************-Centre
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10)})

        viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        ' The centre column holds only an empty cell, so it absorbs the spare width and keeps the
        ' export button and the filter at opposite edges.
        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})


        '*******************-Right: filter Columns
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10)})

        ' The filter column is a fixed 500 pixels, holding a 150-pixel label with the combo box
        ' taking the rest.
        viewSections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        '-Location
        viewSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Asset_DispatchLayerStockLocationIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Asset_DispatchLayerStockLocationIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


        '******************-Bottom: Dispatch Pallet Grid
        viewSections(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10)})
        ' The grid row is the only row in a 100 percent section, so it fills the height below the
        ' header band.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Asset_DispatchPalletGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Uses the same 1150 by 447 scroll minimum as the Main tab.
        Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Builds a tab holding only the movement grid, which fills the single percent-sized section,
    ''' row and cell.
    ''' </summary>
    Private Function GetMovement_DispatchPalletPanel() As Panel

        Dim viewSections As New List(Of ViewSection)

        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})


        '******************-Dispatch I/O
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        '-I/O Grid
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Movement_DispatchPalletGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' The minimum scroll height here is 200 rather than 447, as the tab holds no fixed-height
        ' rows.
        Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Same single-grid layout as GetMovement_DispatchPalletPanel, but it holds the stock location
    ''' movement grid.
    ''' </summary>
    Private Function GetStockLocationMovement_DispatchPalletPanel() As Panel

        Dim viewSections As New List(Of ViewSection)

        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})


        '******************-Dispatch I/O
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        '-I/O Grid
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationMovementGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' Uses the same 1150 by 200 scroll minimum as the other grid-only tab.
        Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

    End Function

End Class
End Namespace
