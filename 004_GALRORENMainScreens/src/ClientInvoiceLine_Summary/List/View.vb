' Arranges the invoice-line summary list screen from controls that the Configuration already
' holds, and creates no controls of its own. CreateScreen builds two stacked sections. The first
' is a header with titles and two action buttons. The second is a row of three columns: an
' expanded filter sidebar, a collapsed filter strip and a content area holding a tab dock.
' GetFilterPanel and GetGridPanel build the nested panels that CreateScreen places. Initialise
' selects the tab that CreateScreen registers under the same "Grid" name, so it depends on
' CreateScreen having run first.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Namespace ClientInvoiceLine_Summary.List

    Public Class View
        ''' <summary>
        ''' Every method reads its controls through _cfg.Fields, so the same control instances the
        ''' configuration exposes are the ones placed on screen. The field is set once in the
        ''' constructor and never reassigned.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects by the name "Grid", which must stay identical to the name CreateScreen passes to
        ''' AddTabToTabDock, or the two calls refer to different tabs.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Returns a new LayoutPanel tagged SCREEN_PANEL each time it is called. Each call also
        ''' adds another "Grid" tab to the dock and places the same configured controls again, so it
        ''' is meant to be called once per screen.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim sections As New List(Of ViewSection)

            ' Section 0 is the header. It is auto-sized with 118 as its size hint, and it holds a
            ' single column of three rows.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 118})

            ' The header column takes its colours from MAINFORMSV and is tagged with the
            ' HEADER_PANEL id, with 10 pixels of padding on every side.
            sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
            ' The title cell is sized at 100 percent so it takes the row width left over beside
            ' the auto-sized user-info cell, which is given 300 as its hint.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.AutoSize, .Width = 300})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
            ' Each action button is auto-sized with a 160 hint and 10 pixels of right padding,
            ' which keeps the two buttons visually apart.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RefreshClientInvoiceLineButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportClientInvoiceLine_SummaryButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' An empty trailing cell follows the buttons in the same row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' Section 1 gets three columns in a fixed order: expanded filter (index 0), collapsed
            ' filter (index 1) and content (index 2). The ViewColumns(n) lookups below depend on
            ' that order.
            sections.Add(New ViewSection)
            ' The expanded sidebar is auto-sized with a 215 width hint, and its left and bottom
            ' padding line it up with the collapsed strip.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.AutoSize, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})

            ' The top row pairs the filter heading with a 30-wide collapse button, mirroring the
            ' expand button in the collapsed column.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.AutoSize, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.AutoSize, .Width = 30}}})
            ' This row, tagged FILTER_PANEL, holds the panel built by GetFilterPanel. It has no
            ' size settings, unlike the auto-sized rows around it.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel}}})
            ' Reserves a 22-high row for the filter validation message beneath the filters.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
            ' An empty cell 10 wide sits between the Clear and Filter buttons to space them apart.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.AutoSize, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = SizeType.AutoSize, .Width = 10}, New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            ' The collapsed strip starts with width 0 while the expanded sidebar is 215, so at
            ' first the expanded sidebar is the one given width.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.AutoSize, .Width = 0})
            ' The expand button sits in a 41-high row, the same height as the expanded column's
            ' header row, followed by an empty cell.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.AutoSize, .Width = 30}, New ViewCell}})
            ' The collapsed label gets a 36-wide, 100-high cell.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.AutoSize, .Width = 36}}})
            ' The content column has no width settings.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' Registers the grid panel in the tab dock before the dock is placed on screen, so the
            ' dock already holds its "Grid" tab when it is added to the layout.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' Assigning to the function name sets the return value.
            CreateScreen = New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds a panel with one section, one column and one row, whose only cell is the grid at
        ''' 100 percent width and height.
        ''' </summary>
        Private Function GetGridPanel() As Panel

            Dim viewSections As New List(Of ViewSection)

            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The 6-pixel bottom padding keeps the grid off the panel's bottom edge.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' With AutoScroll on and a minimum scroll size of 935 by 200, the panel shows
            ' scrollbars when its visible area is narrower than 935 or shorter than 200, instead
            ' of shrinking the grid further.
            GetGridPanel = New Panel(viewSections) With {.AutoScrollMinSize = New System.Drawing.Size(935, 200), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Stacks every filter in one column. Most filters use three auto-sized rows: a label row
        ''' (23), a control row (29) and a spacer row (12). The two check boxes are the exception
        ''' and put label and box side by side in one row.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            Dim viewSections As New List(Of ViewSection)

            ' The 20-pixel top padding separates the first filter from the sidebar's header row.
            viewSections.Add(New ViewSection With {.Padding = New Padding(0, 20, 0, 0)})
            ' A 5-pixel right padding keeps the filter controls off the sidebar's right edge.
            viewSections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProcessedFromDateFilterDatePicker_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProcessedFromDateFilterDatePicker}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProcessedToDateFilterDatePicker_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ProcessedToDateFilterDatePicker}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.InvoiceLineTypeIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.InvoiceLineTypeIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientInvoiceIDFilterSelector_Label}}})
            ' The invoice selector shares its row with a 28-wide button. The 3-pixel gap to its
            ' right and the 6-pixel bottom padding on the button keep the two apart.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientInvoiceIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)}, New ViewCell With {.Control = _cfg.Fields.ClientInvoiceIDFilterSelector_Button, .WidthSizeType = SizeType.AutoSize, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HazardousBatteryConsignmentClientIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HazardousBatteryConsignmentClientIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SmartMeterGroupIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SmartMeterGroupIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HazardGroupIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HazardGroupIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientPriceIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientPriceIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            ' The label fills the row, and the check box cell is auto-sized with a 13 width hint.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HasClientPriceFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.HasClientPriceFilterCheckBox, .WidthSizeType = SizeType.AutoSize, .Width = 13}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            ' Follows the same single-row label and check box layout as the row above.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.HasNoClientPriceFilterCheckBox_Label}, New ViewCell With {.Control = _cfg.Fields.HasNoClientPriceFilterCheckBox, .WidthSizeType = SizeType.AutoSize, .Width = 13}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 12})

            ' A final row with default settings is added after the last spacer.
            viewSections(0).ViewColumns(0).AddRow()

            ' The 797 passed here is the second argument to the Panel constructor.
            GetFilterPanel = New Panel(viewSections, 797)


        End Function
    End Class

End Namespace
