' Builds the sales-order list screen as a tree of sections, columns, rows and cells, filling each
' cell with a control from the configuration's Fields. CreateScreen builds a fixed-height header
' above a body with three columns: an expanded filter column, a collapsed filter column and a
' content column. It calls GetFilterPanel for the stacked filter inputs and GetGridPanel for a
' scrollable grid, which it adds as the "Grid" tab before placing the tab dock. Initialise selects
' that tab, so it depends on CreateScreen having run first. The only state is the configuration
' passed to the constructor.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Telerik.WinControls.UI
Imports GALROREN.Main.Classes
Imports RalnoRo.WinForms
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Layout
Namespace SalesOrder.List
Public Class View

    ''' <summary>
    ''' Every control placed by this class, and the tab dock, comes from this configuration's
    ''' Fields, so the view only arranges controls it does not create.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab that CreateScreen adds under the name "Grid"; within this class that tab
    ''' exists only after CreateScreen has run, so this call belongs after it.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Rows and columns are reached by position, as in ViewRows(2), so each index depends on how
    ''' many AddViewRow or AddViewColumn calls came before it. Inserting a row or column here shifts
    ''' every later index and puts controls in the wrong place.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Dim sections As New List(Of ViewSection)
        ' The header section has a fixed height of 118. Its rows are 32, 32 and 29 high, which
        ' makes 93, inside 10-pixel padding at top and bottom.
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

        sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                       .BackColor = MAINFORMSV.ApplicationColor,
                                                       .ForeColor = MAINFORMSV.ForeColor,
                                                       .Padding = New Padding(10, 10, 10, 10)})
        ' First header row: the title takes a percent width and the user-info label keeps a fixed
        ' width of 300 beside it.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' Action row: each button is 160 wide with 10 of right padding, so the buttons are spaced
        ' apart.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddSalesOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        ' This cell holds no control and only fills the rest of the row after the two buttons.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

        ' The body section is given no size settings, unlike the 118-high header above it.
        sections.Add(New ViewSection)

        ' The expanded filter column is fixed at 215 wide and holds the filter heading, the filter
        ' inputs, the validation message and the clear and filter buttons, in that order.
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                                       .BackColor = MAINFORMSV.ApplicationColor,
                                                       .ForeColor = MAINFORMSV.ForeColor,
                                                       .WidthSizeType = SizeType.Absolute,
                                                       .Width = 215,
                                                       .Padding = New Padding(5, 0, 0, 10)})
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41})
        ' Assigning ViewCells replaces the row's cell list outright, unlike the header rows, which
        ' use Add. The label fills the row beside a collapse button fixed at 30 wide.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells = New List(Of ViewCell) From
            {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
             New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}
        ' This row is tagged with the FILTER_PANEL id and has no fixed height. It holds the tall
        ' stack of inputs that GetFilterPanel builds.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL})
        sections(1).ViewColumns(0).ViewRows(1).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22})
        ' A fixed 22-high row for the filter validation label, between the inputs and the buttons.
        sections(1).ViewColumns(0).ViewRows(2).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39})
        ' The clear and filter buttons are separated by an empty cell fixed at 10 wide. This row's
        ' padding of 5 left and 10 right insets both buttons from the column edges.
        sections(1).ViewColumns(0).ViewRows(3).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                                        New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                                                        New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}

        ' The collapsed filter column starts at absolute width 0, so at first it takes no
        ' horizontal space next to the 215-wide expanded column.
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                                       .BackColor = MAINFORMSV.ApplicationColor,
                                                       .ForeColor = MAINFORMSV.ForeColor,
                                                       .Padding = New Padding(5, 0, 2, 10),
                                                       .WidthSizeType = SizeType.Absolute,
                                                       .Width = 0})
        sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41})
        ' The expand button is fixed at 30 wide, matching the collapse button in the expanded
        ' column. The trailing cell holds no control.
        sections(1).ViewColumns(1).ViewRows(0).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                                                        New ViewCell}
        sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100})
        ' A 100-high row holds the collapsed filter label in a cell 36 wide.
        sections(1).ViewColumns(1).ViewRows(1).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}

        ' The content column sets no width, unlike the two filter columns.
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The grid panel is added to the tab dock under the name "Grid", which is the name
        ' Initialise later selects. This happens before the dock itself is placed in the layout.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
        ' The row is built with its cell list already set, because the tab dock is its only
        ' content.
        sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        ' The returned panel carries the SCREEN_PANEL id. The header, filter panel and content
        ' columns carry their own ids from the same constants.
        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Wraps the grid in a single full-size cell, with 10 of padding around the column and 6 below
    ''' the grid.
    ''' </summary>
    Private Function GetGridPanel() As Panels.Panel
        Dim sections As New List(Of ViewSection)
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        Dim p As New Panels.Panel(sections)
        ' With AutoScroll on, this minimum size of 935 by 200 gives the grid panel scroll bars
        ' whenever it is shown smaller than that, instead of shrinking the grid further.
        p.AutoScrollMinSize = New Size(935, 200)
        p.AutoScroll = True
        Return p
    End Function

    ''' <summary>
    ''' Stacks the filter inputs top to bottom. Each filter uses three rows: a 23-high label row, a
    ''' 29-high input row and a 12-high empty spacer row, so each group is 64 high. Eleven groups
    ''' use rows 0 to 32 and 704 of height. The chargeable check box and its spacer add rows 33 and
    ''' 34 and 41 more, so the fixed rows total 745.
    ''' </summary>
    Private Function GetFilterPanel() As Panels.Panel

        Dim sections As New List(Of ViewSection)
        ' The 20-pixel top padding puts space between the first label and the filter heading row
        ' above this panel.
        sections.Add(New ViewSection With {.Padding = New Padding(0, 20, 0, 0)})

        sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = _cfg.Fields.DBSearchTextFilterTextBox}}

        ' Spacer rows hold no cells but still take an index. That is why the next label lands at
        ' row 3 rather than row 2.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(3).ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = _cfg.Fields.SalesOrderLoadIDFilterSelector_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The selector fills the row minus 3 of right padding, leaving room for its companion
        ' button. The button is fixed at 28 wide, with 6 of bottom padding.
        sections(0).ViewColumns(0).ViewRows(4).ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = _cfg.Fields.SalesOrderLoadIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
            New ViewCell With {.Control = _cfg.Fields.SalesOrderLoadIDFilterSelector_Button, .Padding = New Padding(0, 0, 0, 6), .WidthSizeType = SizeType.Absolute, .Width = 28}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(6).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterSalesOrderStatusIDFilterComboBox_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(7).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterSalesOrderStatusIDFilterComboBox}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(9).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(10).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(12).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.OriginatorClientIDFilterComboBox_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(13).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.OriginatorClientIDFilterComboBox}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(15).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(16).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(18).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SalesOrderTypeIDFilterComboBox_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(19).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SalesOrderTypeIDFilterComboBox}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(21).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupTypeIDFilterComboBox_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(22).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupTypeIDFilterComboBox}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(24).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupIDFilterComboBox_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(25).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupIDFilterComboBox}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(27).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DeliveryFromDateFilterDatePicker_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(28).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DeliveryFromDateFilterDatePicker}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23})
        sections(0).ViewColumns(0).ViewRows(30).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DeliveryToDateFilterDatePicker_Label}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(31).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DeliveryToDateFilterDatePicker}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The check box row puts the label and box on one 29-high line instead of using the
        ' two-row label-and-input pattern. The box is fixed at 13 wide.
        sections(0).ViewColumns(0).ViewRows(33).ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.IsChargeableFilterCheckBox_Label},
                                                                                        New ViewCell With {.Control = _cfg.Fields.IsChargeableFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}

        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        ' A final row is added with AddRow instead of AddViewRow with a ViewRow, and no height is
        ' set here.
        sections(0).ViewColumns(0).AddRow()

        ' The panel is built from these sections, plus the value 756 passed as a second
        ' constructor argument.
        Return New Panels.Panel(sections, 756)

    End Function

End Class
End Namespace
