' Lays out the users list screen from controls held on the shared Configuration's Fields. At the
' top is a fixed 118-high header with titles, user info and the Add and Export buttons. Below it,
' the content section has three columns: the 215-wide expanded filter panel, a collapsed filter
' strip that starts 0 wide, and the content panel whose tab dock holds the grid. CreateScreen
' builds the whole tree, calling GetFilterPanel and GetGridPanel for the nested panels, and
' registers the grid panel as the "Grid" tab, which Initialise then selects. Rows and columns are
' addressed by index, so each index follows the order of the Add calls.
Imports RalnoRo.WinForms

Namespace DBUser.List
''' <summary>
''' The users: header with Add and Export, the filters (role, active, use case 4, search text),
''' then the grid. Written after ErrorLog.List's view.
''' </summary>
Public Class View

    Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal config As Configuration)

		_cfg = config

	End Sub

    ''' <summary>
    ''' Selects the tab that CreateScreen registers as "Grid", so it assumes CreateScreen has
    ''' already added that tab.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Section 0 is the header and section 1 the content; each later sections(n), ViewColumns(n)
    ''' and ViewRows(n) index counts the Add calls before it, so inserting a row, column or section
    ''' earlier shifts every index after it.
    ''' </summary>
    Public Function CreateScreen() As Layout.Panels.LayoutPanel

        Dim sections As New List(Of Layout.Views.ViewSection)

        'Header Panel
        sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118})
        ' The header column takes the application colours and 10 of padding all round; its three
        ' fixed rows, 32 + 32 + 29 = 93 high, plus 20 of top and bottom padding, take 113 of the
        ' section's 118.
        sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title cell is 100 percent wide, so it takes whatever width the 300-wide user info
        ' cell beside it leaves.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' This cell has no control and only fills the rest of the row.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.AddDBUserButton, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell())

        'Content Panel
        sections.Add(New Layout.Views.ViewSection())

        'Filters Panel
        sections(1).AddViewColumn(New Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
        ' Top row of the expanded panel: the filter caption takes the width left beside the
        ' 30-wide collapse button.
        sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
        ' The FILTER_PANEL row Id marks the row holding the nested panel from GetFilterPanel; it
        ' is the only row in this column with no fixed height.
        sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = GetFilterPanel()}}})
        sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
        sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton}, New Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        'Collapsed Filters Panel
        sections(1).AddViewColumn(New Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
        ' The collapsed strip's column is declared 0 wide, so its expand button and 36-wide
        ' collapsed caption take no space until the column is given width.
        sections(1).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New Layout.Views.ViewCell()}})
        sections(1).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

        ' Added third, the content panel is ViewColumns(2), the index the tab dock row below uses.
        sections(1).AddViewColumn(New Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' GetGridPanel is called here, so the grid panel is built once and registered as the
        ' "Grid" tab before the dock itself is placed in the content column.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
        sections(1).ViewColumns(2).AddViewRow(New Layout.Views.ViewRow With {.ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

        'Create Screen
        Return New Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' The grid sits alone in one full-size cell, with 10 of padding round the panel and 6 more
    ''' below the grid.
    ''' </summary>
    Private Function GetGridPanel() As Layout.Panels.Panel

        Dim sections As New List(Of Layout.Views.ViewSection)

        sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        Dim panel As New Layout.Panels.Panel(sections)
        ' With AutoScroll on, a minimum scroll size of 935 by 200 makes the panel scroll rather
        ' than squeeze the grid when the screen is smaller than that.
        panel.AutoScrollMinSize = New Size(935, 200)
        panel.AutoScroll = True
        Return panel

    End Function


    ''' <summary>
    ''' One filter is three rows: a 23 high label, a 29 high control and a 12 high spacer.
    ''' </summary>
    Private Shared Sub AddFilter(sections As List(Of Layout.Views.ViewSection), label As Control, control As Control)
        ' Rows go onto sections(0).ViewColumns(0), so the caller must have created that section
        ' and column first; each call appends below the previous filter.
        sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = label}}})
        sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = control}}})
        sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
    End Sub

    Private Function GetFilterPanel() As Layout.Panels.Panel

        Dim sections As New List(Of Layout.Views.ViewSection)

        sections.Add(New Layout.Views.ViewSection() With {.Padding = New Padding(0, 20, 0, 0)})
        sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})

        ' Each filter is three rows: a 23 high label, a 29 high control and a 12 high spacer, 64
        ' pixels per filter.
        AddFilter(sections, _cfg.Fields.UserRoleIDFilterComboBox_Label, _cfg.Fields.UserRoleIDFilterComboBox)
        ' The calls run top to bottom on screen: role, active, use case 4, then search text;
        ' adding or removing one changes the 276 below by 64.
        AddFilter(sections, _cfg.Fields.IsCompositeActiveFilterCheckBox_Label, _cfg.Fields.IsCompositeActiveFilterCheckBox)
        AddFilter(sections, _cfg.Fields.IsUseCase4AuthorisedFilterCheckBox_Label, _cfg.Fields.IsUseCase4AuthorisedFilterCheckBox)
        AddFilter(sections, _cfg.Fields.DBSearchTextFilterTextBox_Label, _cfg.Fields.DBSearchTextFilterTextBox)

        ' A final row after the four filters, outside the 276 counted for them.
        sections(0).ViewColumns(0).AddRow()

        ' The second argument is the stacked height: 20 of top padding plus 64 per filter.
        Return New Layout.Panels.Panel(sections, 276)

    End Function

End Class
End Namespace
