' Arranges the controls of a screen into a layout tree: a coloured header band, a filter column
' that can be shown expanded or collapsed, and a content area holding a tab dock whose "Grid" tab
' carries a contract combo box, an assign button, the data grid and Cancel/Save buttons. Every
' control comes from the Fields of the Configuration given to the constructor. This class only
' places those controls into ViewSection, ViewColumn, ViewRow and ViewCell objects and wraps them
' in LayoutPanel or Panel instances. CreateScreen builds the whole tree and registers the "Grid"
' tab, and Initialise selects that tab by the same literal name.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants.View
Imports GALROREN.Main
Namespace SalesOrderLine_ServiceContractReq.Details
    Public Class View
        ''' <summary>
        ''' Supplies every control and the tab container placed by this view. The view builds only
        ''' the layout panels around them, so the same control instances appear wherever they are
        ''' placed.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration as given, with no check. A Nothing value would only fail later,
        ''' when Initialise or CreateScreen reads its Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Switches the tab dock to the grid tab. The tab it selects is the one CreateScreen
        ''' registers, and both methods use the literal "Grid", so renaming one without the other
        ''' breaks the link.
        ''' </summary>
        Public Sub Initialise()

            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub

        ''' <summary>
        ''' Builds the root layout in two sections: a header of fixed height 118, and a second
        ''' section created without size settings that holds the filter and content columns side by
        ''' side. The section, column and row indexes used below depend on the order of the Add
        ''' calls, so inserting an element earlier shifts every later index.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim Sections As New List(Of ViewSection) From {
                New ViewSection With {
                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                        .Height = 118}
                         }

            ' The header's single column gets the HEADER_PANEL id, the application colours and 10
            ' pixels of padding on every side. Its three rows are 32 + 32 + 29 = 93 pixels tall,
            ' inside a section of 118.
            Sections(0).AddViewColumn(New ViewColumn() With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            ' The title's width is a percentage while the user-info cell next to it has an
            ' absolute width of 300. With Windows.Forms.SizeType rules, the absolute width is
            ' reserved first and the 100 percent title takes whatever width remains.
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' An empty cell fills the third header row, so the 29-pixel row keeps its height with
            ' no control in it.
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell()) 'Blank Cell

            ' The second section is added after construction, so it is reached as Sections(1). Its
            ' three columns, in order, are the expanded filter column (0), the collapsed filter
            ' column (1) and the content column (2).
            Sections.Add(New ViewSection())
            ' The expanded filter column is a fixed 215 pixels wide. Its padding adds 5 on the
            ' left and 10 at the bottom.
            Sections(1).AddViewColumn(New ViewColumn() With {.Id = EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 215, .Padding = New Windows.Forms.Padding(5, 0, 0, 10)})
            ' The top row pairs the filter heading label with a 30-pixel collapse button. The
            ' label cell sets no width.
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Windows.Forms.Padding(0, 0, 2, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}}})
            ' This row has no height setting and gets the FILTER_PANEL id. It holds the scrollable
            ' list of filter inputs built by GetFilterPanel.
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
            ' A fixed 22-pixel row under the filters holds the filter validation label.
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
            ' The Clear and Filter buttons sit in cells with no width set, with a fixed 10-pixel
            ' empty cell between them as a gap.
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Windows.Forms.Padding(5, 0, 10, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 10}, New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            ' The collapsed column starts with a width of 0, so only the expanded filter column
            ' takes space when the screen first appears. Its distinct COLLAPSED_FILTER_PANEL id,
            ' like EXPANDED_FILTER_PANEL, lets each column be found separately.
            Sections(1).AddViewColumn(New ViewColumn() With {.Id = COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(5, 0, 2, 10), .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 0})
            ' The expand button takes a fixed 30 pixels, and an empty cell fills the rest of the
            ' row.
            Sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}, New ViewCell()}})
            ' The collapsed filter label gets a 36 by 100 pixel cell below the expand button.
            Sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 36}}})

            ' The content column is third, index 2, and sets no width.
            Sections(1).AddViewColumn(New ViewColumn() With {.Id = CONTENT_PANEL})
            ' Builds the grid panel and registers it under "Grid" before the tab dock is placed in
            ' the layout. This is the same name Initialise later selects.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            Sections(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Tabs.TabDock
                    }
                }})
            ' The root LayoutPanel takes the sections and gets the SCREEN_PANEL id.
            Return New LayoutPanel(Sections) With {.Id = SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the grid tab's content in three sections stacked top to bottom: a 39-pixel
        ''' toolbar, a 100 percent area for the grid, and a 35-pixel button bar. The button bar is
        ''' added after the list is created.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            Dim Sections = New List(Of ViewSection) From {
                    New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39},
                    New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100}
                     }
            ' The toolbar's first column is 600 pixels wide with 10-pixel padding. The label takes
            ' 110 and the assign button 219, so the 100 percent combo box gets about 600 − 20 −
            ' 110 − 219 = 251 pixels, before cell padding.
            Sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceContractIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceContractIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid_ServiceContractAssignButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 219, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
            ' A second toolbar column takes the remaining width and holds only an empty cell. This
            ' keeps the first column at its fixed 600 pixels.
            Sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            Sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            Sections(1).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The grid fills its column at 100 percent in both directions and gets 6 pixels of
            ' bottom padding.
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' This section is appended after construction and becomes Sections(2), below the grid
            ' section.
            Sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
            Sections(2).AddViewColumn(New ViewColumn())
            Sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' The leading empty cell has no width set and comes before the two fixed 100-pixel
            ' buttons, Cancel and then Save. Each button has 10 pixels of right padding.
            Sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            Sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            Sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

            ' The panel scrolls instead of shrinking its contents once the tab area is smaller
            ' than 935 by 447 pixels.
            Return New Panel(Sections) With {.AutoScrollMinSize = New System.Drawing.Size(935, 447), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the filter inputs as one column of label-and-control pairs. Each pair is a
        ''' 23-pixel label row, a 29-pixel input row and a 12-pixel empty spacer row. The first
        ''' section adds 20 pixels of top padding, and the column adds 5 pixels on the right.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            Dim Sections = New List(Of ViewSection) From {
                    New ViewSection With {.Padding = New Windows.Forms.Padding(0, 20, 0, 0)}
             }
            Sections(0).AddViewColumn(New ViewColumn With {.Padding = New Windows.Forms.Padding(0, 0, 5, 0)})

            ' Rows appear in the order they are added here. Adding a filter means inserting its
            ' label row, its input row and a 12-pixel spacer together at the wanted position.
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ManufactureYearFromFilterComboBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ManufactureYearFromFilterComboBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ManufactureYearToFilterComboBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ManufactureYearToFilterComboBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.BadgeClientIDFilterComboBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.BadgeClientIDFilterComboBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LabelClientIDFilterComboBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LabelClientIDFilterComboBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageStockLocationNameFilterTextBox_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.StockCageStockLocationNameFilterTextBox}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CheckedInDateFromFilterDatePicker_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CheckedInDateFromFilterDatePicker}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CheckedInDateToFilterDatePicker_Label}}})
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CheckedInDateToFilterDatePicker}}})
            ' This spacer closes the thirteenth pair, so the fixed rows total 13 × (23 + 29 + 12)
            ' = 832 pixels.
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            ' A last row is added with no settings after all the fixed-height rows.
            Sections(0).ViewColumns(0).AddRow()

            ' The finished section list is passed to Panel together with the value 837.
            Return New Panel(Sections, 837)

        End Function

    End Class
End Namespace
