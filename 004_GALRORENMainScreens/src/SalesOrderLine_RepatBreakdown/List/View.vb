' Builds a list screen as a tree of ViewSection, ViewColumn, ViewRow and ViewCell objects, and
' places in it controls taken from the Fields of the Configuration given to the constructor.
' CreateScreen makes a fixed-height header band above a body of three columns: an expanded filter
' column, a collapsed filter column that starts at zero width, and a content column holding a tab
' dock. GetFilterPanel and GetGridPanel build the nested panels that CreateScreen places.
' Initialise selects the "Grid" tab that CreateScreen adds, so it belongs after CreateScreen.
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants

Namespace SalesOrderLine_RepatBreakdown.List
Public Class View
    ''' <summary>
    ''' Source of every control placed on the screen. It is set once in the constructor and only
    ''' read afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab by the key "Grid", the same key CreateScreen passes to AddTabToTabDock. The
    ''' tab exists only after CreateScreen has run, and renaming either key means renaming both.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Returns the whole screen as a LayoutPanel with Id SCREEN_PANEL. The cells hold the control
    ''' instances kept in _cfg.Fields, so the layout only arranges controls that the configuration
    ''' owns.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        ' Width in pixels of the expanded filter column. It is used only where that column is
        ' created.
        Const FILTER_PANEL_WIDTH = 215

        ' The header section has a fixed 118 px height. The three header rows added below take 32
        ' + 32 + 29 = 93 px of it.
        Dim screenLayout = New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 118}
        }
        screenLayout(0).AddViewColumn(New ViewColumn With {
            .Id = HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
        })
        ' Header rows are reached by position (ViewRows(0), (1), (2)), so the order of these
        ' AddViewRow calls fixes the indexes. Inserting a row earlier would shift every later
        ' index.
        screenLayout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        screenLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })
        ' The user info label has a fixed 300 px in the same row, while the title label is sized
        ' as a percentage beside it.
        screenLayout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
            .WidthSizeType = SizeType.Absolute,
            .Width = 300
        })
        screenLayout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        screenLayout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
            .WidthSizeType = SizeType.Percent,
            .Width = 100
        })
        screenLayout(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The export button is fixed at 160 px, with 10 px right padding separating it from the
        ' next cell.
        screenLayout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        ' An empty cell with no control follows the button, the same pairing used in the collapsed
        ' column's expand-button row.
        screenLayout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        ' The body section sets no height. Its three columns are added in order and later reached
        ' as ViewColumns(0), (1) and (2), so their order must not change.
        screenLayout.Add(New ViewSection())
        screenLayout(1).AddViewColumn(New ViewColumn With {
            .Id = EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = FILTER_PANEL_WIDTH, .Padding = New Padding(5, 0, 0, 10)})
        ' The expanded column's top row is 41 px, matching the first row of the collapsed column.
        ' Both the collapse and expand buttons therefore sit in 41 px rows at 30 px wide.
        screenLayout(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
        ' This row, with Id FILTER_PANEL, sets no height and holds the stacked filter fields built
        ' by GetFilterPanel.
        screenLayout(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
        ' A 22 px row for the validation label sits between the filter fields and the buttons.
        screenLayout(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
        ' The clear and filter buttons share one 39 px row, separated by an empty 10 px cell.
        screenLayout(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' Setting the width to zero of the Filter panel column that will be displayed when expanded
        screenLayout(1).AddViewColumn(New ViewColumn With {
            .Id = COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
        ' Top row of the collapsed column: the 30 px expand button, followed by an empty cell.
        screenLayout(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New ViewCell()}})
        ' The collapsed filter label gets a fixed 36 px width inside a 100 px row.
        screenLayout(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})
        ' The content column sets no width and is the third column, index 2.
        screenLayout(1).AddViewColumn(New ViewColumn With {
            .Id = CONTENT_PANEL})
        ' The grid panel goes into the tab dock as "Grid" before the TabDock control is placed in
        ' the content column's only row.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
        screenLayout(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})
        Return New LayoutPanel(screenLayout) With {.Id = SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the grid tab page. Its single section, column and row are all at 100%, so the grid
    ''' takes all the space inside the 10 px column padding, less 6 px padding under the grid.
    ''' </summary>
    Private Function GetGridPanel() As Panel
        Dim tab = New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100}
        }
        tab(0).AddViewColumn(New ViewColumn With {
            .WidthSizeType = SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
        })
        tab(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        tab(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
            .Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)
        })

        ' With AutoScroll on, the panel scrolls once its visible area falls below 935 by 200
        ' pixels rather than shrinking the grid further.
        Return New Panel(tab) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Builds the filter stack as one column in which each filter takes three rows: a 23 px label,
    ''' a 29 px input and a 12 px spacer, 64 px per filter. The section adds 20 px of top padding
    ''' and the column 5 px of right padding.
    ''' </summary>
    Private Function GetFilterPanel() As Panel
        Dim filter = New List(Of ViewSection) From {
            New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
        }
        filter(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})

        ' First filter group. Every following group repeats the label, input and spacer rows in
        ' the same order.
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CompositeOwnerClientIDFilterComboBox_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CompositeOwnerClientIDFilterComboBox}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.RepatAssetStatusIDFilterComboBox_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.RepatAssetStatusIDFilterComboBox}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})


        ' The sales order group puts two cells in its input row: the selector, with 3 px right
        ' padding, and a 28 px button beside it.
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)}, New ViewCell() With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        ' The from-date and to-date pickers form consecutive groups following the same 64 px
        ' pattern.
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DestructionApprovedFromDateFilterDatePicker_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DestructionApprovedFromDateFilterDatePicker}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DestructionApprovedToDateFilterDatePicker_Label}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DestructionApprovedToDateFilterDatePicker}}})
        filter(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        ' One more row is added with no settings after the final spacer.
        filter(0).ViewColumns(0).AddRow()
        ' The fixed rows above come to 11 groups × 64 px = 704 px, or 724 px with the 20 px
        ' section padding, and 715 is passed to the Panel constructor. Adding or removing a filter
        ' group changes the total by 64 px.
        Return New Panel(filter, 715)
    End Function

End Class
End Namespace
