' Builds the WinForms layout for a list screen: a fixed header band, a filter sidebar with
' expanded and collapsed forms, and a content area holding a tabbed grid. CreateScreen nests
' sections, columns, rows and cells around controls taken from the configuration's Fields. It
' calls GetFilterPanel and GetGridPanel for the inner panels and registers the grid panel as the
' tab named "Grid". Initialise selects that tab by name, and CreateScreen is the only place in
' this class that adds it, so the two names must stay identical. The class only arranges controls
' the configuration already holds; it creates none of the field controls itself.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace AssetServiceItem_CodeAndFailure.List
Public Class View

    ''' <summary>
    ''' Source of every field control and of the tab dock; the same instances are placed into the
    ''' layout, so the configuration and this view share them.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the configuration; no layout exists until CreateScreen runs.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab by the name CreateScreen registers it under, so it relies on CreateScreen
    ''' having already added the "Grid" tab to the tab dock.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Returns a root layout of two stacked sections: a header fixed at 118 pixels, then a body
    ''' split into three side-by-side columns for the expanded filter, the collapsed filter and the
    ''' content.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
        }

        ' The header column's 10-pixel padding on every side plus its three fixed rows (32 + 32 +
        ' 29 = 93) use 113 of the section's 118 pixels.
        sections(0).AddViewColumn _
            (New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = ApplicationColor, .ForeColor = ForeColor, .Padding = New Padding(10, 10, 10, 10)})

        ' Report Info
        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        ' ViewRows(0) refers to the row added just above, because rows are looked up by the order
        ' they were added; inserting or removing a row shifts every later index in this method.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add _
            (New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' The user info label keeps a fixed 300-pixel width beside the percent-sized title on the
        ' same row.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add _
            (New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        ' Second header row, reached as ViewRows(1), holds only the subtitle at full percent
        ' width.
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add _
            (New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        ' The export button is fixed at 160 pixels with 10 pixels of right padding, keeping a gap
        ' before the next cell.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add _
            (New ViewCell With {.Control = _cfg.Fields.ExportAssetServiceItem_CodeAndFailureButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})

        ' An empty cell with no control fills the rest of the button row beside the export button.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add _
            (New ViewCell)

        ' Body section, given no size settings; its columns are referenced below as
        ' ViewColumns(0), (1) and (2) in the order they are added.
        sections.Add _
            (New ViewSection)

        ' Expanded filter column at a fixed 215 pixels, tagged with the expanded-panel id.
        sections(1).AddViewColumn _
            (New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = ApplicationColor, .ForeColor = ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
        ' Expanded filter panel
        sections(1).ViewColumns(0).AddViewRow _
            (New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                       New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})

        ' The filter fields from GetFilterPanel sit in a row given no fixed height, between the
        ' 41-pixel title row and the fixed validation and button rows.
        sections(1).ViewColumns(0).AddViewRow _
            (New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = GetFilterPanel()}}})

        ' Row reserving 22 pixels for the filter validation label under the filter fields.
        sections(1).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})

        ' Clear and Filter buttons are separated by a control-less 10-pixel cell used purely as a
        ' spacer.
        sections(1).ViewColumns(0).AddViewRow _
            (New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) _
                 From {
                     New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                     New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                     New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' Collapsed filter panel
        sections(1).AddViewColumn _
            (New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = ApplicationColor, .ForeColor = ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})

        ' The collapsed column is declared with width 0, so at first only the expanded column is
        ' visible; its 41-pixel top row matches the expanded column's top row height.
        sections(1).ViewColumns(1).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                       New ViewCell}})

        ' The collapsed-state label is fixed at 36 pixels wide and 100 tall inside the collapsed
        ' column.
        sections(1).ViewColumns(1).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

        ' Third body column, tagged as the content panel, with no width settings; it is reached as
        ' ViewColumns(2).
        sections(1).AddViewColumn _
            (New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' The grid panel is built and registered as the "Grid" tab before the tab dock is placed
        ' in the content column, so the dock already holds the tab when the layout is returned.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
        sections(1).ViewColumns(2).AddViewRow _
            (New ViewRow With {
             .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}
             })

        ' The assembled sections become the root panel, tagged with the screen-panel id.
        Return New LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Wraps the grid in a single section, column and row, each sized at 100 percent, so the grid
    ''' occupies the whole tab inside 10 pixels of padding.
    ''' </summary>
    Private Function GetGridPanel() As Panel
        Dim sections As New List(Of ViewSection) From {
                    New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

        sections(0).AddViewColumn _
            (New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

        ' Grid section
        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})

        ' The extra 6 pixels of bottom padding leave a gap under the grid within the row.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add _
            (New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' With AutoScroll on and a minimum scroll size of 935 by 200, scroll bars appear once the
        ' visible area drops below that size.
        Return New Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Stacks the filter fields in one column: each labelled field uses a 23-pixel label row, a
    ''' 29-pixel control row and a 12-pixel spacer row, so 64 pixels per field.
    ''' </summary>
    Private Function GetFilterPanel() As Panel
        Dim sections As New List(Of ViewSection) From {
                New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
        }

        ' The single column keeps 5 pixels of right padding; the section above adds 20 pixels at
        ' the top.
        sections(0).AddViewColumn _
            (New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

        ' Every row here is fixed height, so the order of these AddViewRow calls is exactly the
        ' top-to-bottom order of the filters.
        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' The processed-from and processed-to date pickers use the same label, control and spacer
        ' pattern as the combo boxes.
        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.ProcessedFromDateFilterDatePicker_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.ProcessedFromDateFilterDatePicker}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.ProcessedToDateFilterDatePicker_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.ProcessedToDateFilterDatePicker}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Asset type and asset model filters follow as separate combo boxes, each with its own
        ' label row.
        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Service contract, service item type and failure category filters continue the 64-pixel
        ' pattern.
        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.ServiceItemTypeIDFilterComboBox_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.ServiceItemTypeIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.FailureCategoryIDFilterComboBox_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.FailureCategoryIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' The repair-success and status combo boxes complete the run of combo filters before the
        ' text box.
        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.RepairSuccessYNAnswerIDFilterComboBox_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.RepairSuccessYNAnswerIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.FilterAssetServiceItemStatusIDFilterComboBox_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.FilterAssetServiceItemStatusIDFilterComboBox}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Serial number filter is the only text box; eleven labelled fields in all take 11 × 64 =
        ' 704 pixels.
        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Check box filters put the label and a 13-pixel-wide check box on one 29-pixel row
        ' instead of a separate label row.
        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.IsInStockFilterCheckBox_Label},
                       New ViewCell With {.Control = _cfg.Fields.IsInStockFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' With both check box rows and their spacers (2 × (29 + 12) = 82), the fixed rows total
        ' 704 + 82 = 786 pixels.
        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) _
                 From {New ViewCell With {.Control = _cfg.Fields.IsLastFilterCheckBox_Label},
                       New ViewCell With {.Control = _cfg.Fields.IsLastFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}})

        sections(0).ViewColumns(0).AddViewRow _
            (New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Closes the column with a row given no size settings, after all the fixed-height rows.
        sections(0).ViewColumns(0).AddRow()

        ' The resulting panel is placed by CreateScreen into the filter-panel row of the expanded
        ' column.
        Return New Panel(sections, 791)
    End Function

End Class
End Namespace
