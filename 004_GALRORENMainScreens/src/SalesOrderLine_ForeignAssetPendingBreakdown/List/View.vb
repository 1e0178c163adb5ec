' Builds the layout for a list screen: a fixed-height header band above a body with an expanded
' filter column, a collapsed filter strip and a content area that holds a tabbed grid. Every
' control comes from the Configuration given to the constructor, and this class only arranges them
' into ViewSection, ViewColumn, ViewRow and ViewCell trees wrapped in LayoutPanel or Panel
' objects. CreateScreen calls GetFilterPanel and GetGridPanel while it builds, and it registers
' the grid panel as the "Grid" tab. Initialise selects that tab, so it depends on CreateScreen
' having run first.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrderLine_ForeignAssetPendingBreakdown.List

Public Class View

    ''' <summary>
    ''' Source of every control placed on the screen. The same Fields instances are put into the
    ''' layout, so changes made through the configuration show on screen.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab by name. The name must match the one passed to AddTabToTabDock in
    ''' CreateScreen, or no grid tab exists to select.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    Public Function CreateScreen() As LayoutPanel

        ' Two sections. Section 0 is the header with an absolute height of 118. Section 1 sets no
        ' height and holds the filter columns and the content.
        Dim views As New List(Of ViewSection)

        ' The header rows below are 32 + 32 + 29 = 93 high. Adding the column's top and bottom
        ' padding of 10 + 10 gives 113, which fits inside 118, so changing a row height here may
        ' need this value raised.
        views.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                        .Height = 118})


        ' The header has one column, padded 10 on every side and painted in the application
        ' colours.
        views(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = ApplicationColor, .ForeColor = ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        ' Rows are later reached by index through ViewRows(0), (1) and (2) in the order AddViewRow
        ' is called. Inserting a row shifts those indices and the cell additions that follow them.
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
        ' The user-info label has a fixed width of 300. The title, sized at 100 percent, is meant
        ' to take the width left over, following the SizeType meanings.
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        ' A cell with no control and no size settings after the 160-wide export button. It leaves
        ' the rest of the third header row empty.
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        views.Add(New ViewSection)
        ' The expanded filter column has a fixed width of 215. Its Id separates it from the
        ' collapsed column that is added next in the same section.
        views(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = ApplicationColor, .ForeColor = ForeColor, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 215, .Padding = New Windows.Forms.Padding(5, 0, 0, 10)})
        views(1).ViewColumns(0).AddViewRow(
            New ViewRow With {.Padding = New Windows.Forms.Padding(0, 0, 2, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41,
                              .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                       New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}}})
        ' The filter-field panel sits in a row with no height settings, between the fixed 41-high
        ' title row above and the 22 and 39 high rows below it.
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
        ' Row for the filter validation message, with a fixed height of 22.
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 22,
                                                             .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
        ' Clear and Filter buttons with a 10-wide empty cell between them. The buttons themselves
        ' set no width.
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Windows.Forms.Padding(5, 0, 10, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39,
                                                             .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                                                                        New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 10},
                                                                                                                        New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' The collapsed filter column starts at width 0, so at first only the expanded filter
        ' column takes space in the body.
        views(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = ApplicationColor, .ForeColor = ForeColor, .Padding = New Windows.Forms.Padding(5, 0, 2, 10), .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 0})
        ' Top row of the collapsed strip: the 30-wide expand button, followed by an empty cell for
        ' the rest of the row.
        views(1).ViewColumns(1).AddViewRow(
            New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41,
                              .ViewCells = New List(Of ViewCell) From {
                                     New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30},
                                     New ViewCell()}})
        ' The collapsed label sits in a cell 36 wide and 100 high.
        views(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 100,
                                                             .ViewCells = New List(Of ViewCell) From {
                                                                       New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 36}}})

        ' The content column sets no width, unlike the two filter columns that have absolute
        ' widths.
        views(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' The grid panel is registered as the "Grid" tab before the TabDock is placed in the
        ' content column below.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        views(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        ' The outer panel is tagged with the SCREEN_PANEL Id, beside the HEADER_PANEL, filter and
        ' CONTENT_PANEL Ids set on the inner parts.
        Return New LayoutPanel(views) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Wraps the grid in one section, one column and one row, each at 100 percent. The column is
    ''' padded 10 on every side and the grid gets 6 of bottom padding.
    ''' </summary>
    Private Function GetGridPanel() As Panel
        Dim views As New List(Of ViewSection)
        views.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        ' With AutoScroll on, scrollbars appear once the panel is narrower than 935 or shorter
        ' than 200, which follows the usual WinForms AutoScrollMinSize behaviour.
        Dim pnl As New Panel(views) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}

        Return pnl

    End Function

    ''' <summary>
    ''' Stacks six filters top to bottom, each as a 23-high label row, a 29-high input row and a
    ''' 12-high spacer. That makes 6 × 64 = 384 of fixed row height below the section's top padding
    ''' of 20.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim views As New List(Of ViewSection)
        views.Add(New ViewSection With {.Padding = New Windows.Forms.Padding(0, 20, 0, 0)})

        ' The column is padded 5 on the right, so the inputs stop short of the filter column's
        ' edge.
        views(0).AddViewColumn(New ViewColumn With {.Padding = New Windows.Forms.Padding(0, 0, 5, 0)})

        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                               .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                             .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                            .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ForeignAssetStatusIDFilterComboBox_Label}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                             .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ForeignAssetStatusIDFilterComboBox}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                            .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Label}}})
        ' The sales-order selector shares its row with a 28-wide button. The selector's right
        ' padding of 3 leaves a gap between the two.
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                             .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector, .Padding = New Windows.Forms.Padding(0, 0, 3, 0)},
                                                                                                                           New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Button, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 28, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                            .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                             .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                             .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                             .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23,
                                                             .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29,
                                                             .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}}})
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
        ' A final row added with no size settings, after the last 12-high spacer and below the
        ' fixed-height rows.
        views(0).ViewColumns(0).AddRow()

        Return New Panel(views, 395)
    End Function


End Class

End Namespace
