' Builds the client price list screen by describing its layout as nested view sections, columns,
' rows and cells, each cell holding a control taken from the configuration's Fields. CreateScreen
' makes a fixed-height header section with titles and action buttons. Below it comes a body
' section with three columns: an expanded filter column, a collapsed filter column and a content
' column. GetFilterPanel and GetGridPanel build the nested panels for the filter inputs and for
' the grid with its buttons. CreateScreen registers the grid panel as the tab named Grid, and
' Initialise selects that same name, so it relies on CreateScreen having run first.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Namespace ClientPrice.List
Public Class View

    ''' <summary>
    ''' Source of every control placed on the screen; the view only arranges them and creates none
    ''' of them itself.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab by the name that CreateScreen passes to AddTabToTabDock; the two strings
    ''' have to stay in step.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Each ViewSection is a horizontal band of the screen, and each ViewColumn inside it holds a
    ''' stack of ViewRows of ViewCells. Rows and cells are reached by index just after being added,
    ''' so the order of the Add calls fixes which index refers to which element.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Dim data As New List(Of ViewSection)

        ' The header rows below total 32 + 32 + 29 = 93 px, and with the column's 10 px top and
        ' bottom padding they fit inside this 118 px band.
        data.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118})
        data(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        data(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title is sized by percent while the user info label beside it is fixed at 300 px.
        data(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        data(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        data(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        data(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        data(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The three buttons are fixed at 199, 160 and 160 px, which is 519 px in all. Each has 10
        ' px of right padding as a gap before the next control.
        data(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AddClientPriceButton, .WidthSizeType = SizeType.Absolute, .Width = 199, .Padding = New Padding(0, 0, 10, 0)})
        data(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AddClientPriceItemButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        data(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportToExcelButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        ' An empty, unsized cell ends the button row after the fixed-width buttons.
        data(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        data.Add(New ViewSection)
        ' The expanded filter column is fixed at 215 px. Its Id is one of the shared view
        ' constants that tell it apart from the collapsed column added below.
        data(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})

        ' The heading row pairs the unsized filter label with a 30 px collapse button.
        data(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41,
                                                              .ViewCells = New List(Of ViewCell) From
                                                              {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                              New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
        ' Unlike the rows around it, which are fixed at 41, 22 and 39 px, this row sets no height;
        ' it carries the FILTER_PANEL Id and holds the panel built by GetFilterPanel.
        data(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetFilterPanel()}}})
        data(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
        ' The middle cell has no control and only a 10 px width, so it acts as a gap between the
        ' Clear and Filter buttons.
        data(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39,
                                                              .ViewCells = New List(Of ViewCell) From {
                                                              New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                              New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                              New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' The collapsed filter column starts at width 0, so at first only the expanded column
        ' takes up space. It holds the expand button and the collapsed label.
        data(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor,
                                                     .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})

        data(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41,
                                          .ViewCells = New List(Of ViewCell) From {
                                          New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                          New ViewCell()}})
        ' The collapsed label gets a 36 px wide cell in a 100 px tall row.
        data(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100,
                                          .ViewCells = New List(Of ViewCell) From {
                                          New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

        ' The content column sets no width, unlike the two filter columns before it.
        data(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' The grid panel is placed inside the tab dock under the name Grid rather than straight
        ' into a cell. Its only link to Initialise is this name.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        ' An array literal turned into a list with ToList supplies the row's cells, the same as
        ' the From-initialised lists above.
        data(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}.ToList})

        ' The whole layout is wrapped in one LayoutPanel tagged with the SCREEN_PANEL Id.
        Return New LayoutPanel(data) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Two sections are stacked here: the grid in a 100 percent section, and a fixed 35 px strip
    ''' for the Cancel and Save buttons.
    ''' </summary>
    Private Function GetGridPanel() As Panel
        Dim data As New List(Of ViewSection)

        data.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        data(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' The 6 px bottom padding leaves a gap between the grid and the button strip.
        data(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        data.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        data(1).AddViewColumn(New ViewColumn())
        ' The 30 px row sits inside the 35 px section.
        data(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        ' The leading empty cell comes before the two 100 px buttons, Cancel and then Save.
        data(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        data(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        data(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' AutoScroll is on with a minimum scroll size of 935 by 240 px.
        Return New Panel(data) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}


    End Function

    ''' <summary>
    ''' Builds a single column of filter inputs. Each filter is a 23 px label row followed by a 29
    ''' px control row, and the filters are separated by 12 px spacer rows.
    ''' </summary>
    Private Function GetFilterPanel() As Panel

        Dim data As New List(Of ViewSection)

        ' The section's 20 px top padding and the column's 5 px right padding inset the whole list
        ' of filters.
        data.Add(New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)})
        data(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})

        ' The seven label and control pairs from here to AssetModel take 7 × (23 + 29) = 364 px.
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.FromDateFilterDatePicker_Label}}.ToList})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.FromDateFilterDatePicker}}.ToList})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label}}.ToList})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox}}.ToList})

        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.InvoiceLineTypeIDFilterComboBox_Label}}.ToList})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.InvoiceLineTypeIDFilterComboBox}}.ToList})

        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}.ToList})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}.ToList})

        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.SmartMeterGroupIDFilterComboBox_Label}}.ToList})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.SmartMeterGroupIDFilterComboBox}}.ToList})

        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.HazardGroupIDFilterComboBox_Label}}.ToList})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.HazardGroupIDFilterComboBox}}.ToList})

        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}}.ToList})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}}.ToList})

        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        ' In the two checkbox rows the label cell is unsized and the checkbox cell is fixed at 13
        ' px. Each row is 29 px, so these two rows add 58 px.
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                          .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.HasClientPriceItemFilterCheckBox_Label},
                                                        New ViewCell() With {.Control = _cfg.Fields.HasClientPriceItemFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}.ToList})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29,
                                          .ViewCells = {New ViewCell() With {.Control = _cfg.Fields.HasNoClientPriceItemFilterCheckBox_Label},
                                                        New ViewCell() With {.Control = _cfg.Fields.HasNoClientPriceItemFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}}.ToList})

        ' This is the ninth 12 px spacer, making 108 px of spacers. All the fixed rows together
        ' come to 364 + 108 + 58 = 530 px.
        data(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' AddRow adds one last row with no size given, after the 530 px of fixed rows.
        data(0).ViewColumns(0).AddRow()

        Return New Panel(data, 535)

    End Function

End Class
End Namespace
