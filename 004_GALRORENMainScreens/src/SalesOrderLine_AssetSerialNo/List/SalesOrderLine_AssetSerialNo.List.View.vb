' Builds the list screen's layout out of controls held in the configuration's Fields. The layout
' has a fixed header band, then a section holding an expanded filter column, a zero-width
' collapsed filter column and a tabbed content column. CreateScreen assembles the whole layout,
' calling GetFilterPanel for the asset serial number filter and GetGridPanel for the grid, which
' it registers as the "Grid" tab. Initialise selects that tab, so it relies on CreateScreen having
' added it first. The view places controls but never creates any of them.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces.Screens
Imports RalnoRo.WinForms.Layout.Views
Imports GALROREN.Common.Interfaces.Screens
Imports GALROREN.Common.Silos
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_AssetSerialNo.List
Public Class View

    ''' <summary>
    ''' Source of every control placed in the layout; this class arranges them but does not create
    ''' them.
    ''' </summary>
    Private ReadOnly _cfg As GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.Configuration

    Public Sub New(config As GALROREN.Main.Screens.SalesOrderLine_AssetSerialNo.List.Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' The "Grid" tab is only added inside CreateScreen, so this must be called after the screen
    ''' has been built.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Each ViewSections(i).ViewColumns(j).ViewRows(k) index refers to the item added in that
    ''' position, so inserting or reordering an Add call shifts which element the later lines
    ''' modify.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Dim ViewSections As New List(Of ViewSection)

        ' The header is fixed at 118; its three rows take 32 + 32 + 29 = 93, and the column's 10
        ' top and 10 bottom padding bring that to 113.
        ViewSections.Add(New ViewSection with {.HeightSizeType = SizeType.Absolute, .Height = 118})
        ViewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor=MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ViewSections(0).ViewColumns(0).AddViewRow(New ViewRow with {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title takes a percentage width while the user info label beside it keeps a fixed
        ' 300.
        ViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        ViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ViewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' An empty cell fills the third header row, leaving 29 of blank space under the subtitle.
        ViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        ' The main section receives three columns in order: expanded filter (index 0), collapsed
        ' filter (index 1) and content (index 2).
        ViewSections.Add(New ViewSection)
        ' The expanded filter column is fixed at 215 wide and stacks a title row with the collapse
        ' button, the filter fields, a validation message and the Clear and Filter buttons.
        ViewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor=MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
        ViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {
                                                                          New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                          New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
        ' This is the only row in the column without a fixed height; the other three take 41 + 22
        ' + 39 = 102.
        ViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
        ViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
        ' A 10-wide empty cell separates the Clear and Filter buttons.
        ViewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {
                                                                          New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                          New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                                          New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' Starts at zero width, so of the two filter columns only the expanded one takes any space
        ' when the screen is first built.
        ViewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor= MAINFORMSV.ApplicationColor, .ForeColor= MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0 })
        ViewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {
                                                                          New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                                          New ViewCell()}})
        ViewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {
                                                                          New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

        ' The content column sets no width, unlike the fixed 215 and 0 filter columns beside it.
        ViewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The grid panel is registered as the "Grid" tab before the tab dock is placed, and this
        ' is the tab Initialise later selects.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
        ViewSections(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

        ' The Id constants on the columns and rows above name the header, filter and content
        ' areas, and this one names the whole screen panel.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(ViewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Wraps the grid in one full-size cell, with 10 of padding around the column and 6 more below
    ''' the grid.
    ''' </summary>
    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim ViewSections As New List(Of ViewSection)
        ViewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ViewSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        ViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' With AutoScroll on and a 935 by 200 minimum, the panel shows scroll bars when its area
        ' is smaller than that size.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(ViewSections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Lays out the asset serial number filter under 20 of top padding: a 23-high label row, a
    ''' 29-high text box row and a 12-high spacer row.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim ViewSections As New List(Of ViewSection)
        ViewSections.Add(New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)})

        ViewSections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
        ViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
                                                                           New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}}})
        ViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                                                                           New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}}})
        ViewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        ' Appends a further row after the spacer.
        ViewSections(0).ViewColumns(0).AddRow()

        Return New RalnoRo.WinForms.Layout.Panels.Panel(ViewSections, 69)
    End Function

End Class
End Namespace
