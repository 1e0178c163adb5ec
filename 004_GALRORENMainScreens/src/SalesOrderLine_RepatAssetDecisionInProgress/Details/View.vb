Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details
''' <summary>
''' Lays out the repat decisions in progress screen: a header (title, user info, subtitle, MainCancel, MainSave, ViewSalesOrderLine_RepatAssetDecisionReview, Main_ApplyAll buttons), the
''' expanded and collapsed filter columns, and the "Main" tab holding the decision controls and the grid. Written after
''' StockLocation_StockLocation.List and ClientPrice.List.
''' </summary>
Public Class View

    ''' <summary>
    ''' Every control placed by this class comes from this configuration's Fields, so Fields must
    ''' exist before CreateScreen runs.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the "Main" tab, which CreateScreen adds under that name.
    ''' </summary>
    Public Sub Initialise()
        ' This must run after CreateScreen. The "Main" tab exists only once CreateScreen has
        ' called AddTabToTabDock with this same string.
        _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

    ''' <summary>
    ''' There are two sections: a fixed header and a body split into expanded filters, collapsed
    ''' filters and content. The three header rows take 32 + 32 + 29 = 93 px, and 10 px of padding
    ''' above and below brings that to 113 px of the 118 px section.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}}

        ' The header column uses the HEADER_PANEL id and the application colours from MAINFORMSV.
        viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                           .BackColor = MAINFORMSV.ApplicationColor,
                                                           .ForeColor = MAINFORMSV.ForeColor,
                                                           .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title takes the full percentage width beside the fixed 300 px user info label, so it
        ' gets whatever the label leaves.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Each of the four buttons is fixed at 160 px with 10 px of right padding. Together they
        ' take 640 px, in the order cancel, save, review, apply all.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ViewSalesOrderLine_RepatAssetDecisionReviewButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_ApplyAllButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        ' The empty trailing cell fills whatever width the four buttons leave.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

        ' Section 1: expanded filters (index 0), collapsed filters (index 1), content (index 2).
        viewSections.Add(New ViewSection)
        ' Both filter columns carry framework ids, EXPANDED_FILTER_PANEL here and
        ' COLLAPSED_FILTER_PANEL below. The expanded column is fixed at 215 px.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                                           .BackColor = MAINFORMSV.ApplicationColor,
                                                           .ForeColor = MAINFORMSV.ForeColor,
                                                           .WidthSizeType = SizeType.Absolute,
                                                           .Width = 215,
                                                           .Padding = New Padding(5, 0, 0, 10)})
        ' This is a 41 px top row with the filter label beside the 30 px collapse button.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0),
                                                                    .HeightSizeType = SizeType.Absolute,
                                                                    .Height = 41,
                                                                    .ViewCells = New List(Of ViewCell) From {
                                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
        ' This row has no fixed height and holds the four-filter panel from GetFilterPanel under
        ' the FILTER_PANEL id.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                                                    .ViewCells = New List(Of ViewCell) From {
                                                                      New ViewCell With {.Control = GetFilterPanel()}}})
        ' The filter validation label sits in a 22 px row under the filters.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                    .Height = 22,
                                                                    .ViewCells = New List(Of ViewCell) From {
                                                                      New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
        ' Clear and Filter share the row on either side of a fixed 10 px spacer cell.
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0),
                                                                    .HeightSizeType = SizeType.Absolute,
                                                                    .Height = 39,
                                                                    .ViewCells = New List(Of ViewCell) From {
                                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                      New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' The collapsed column starts at width 0, so only the expanded filter column shows at
        ' first.
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                                                           .BackColor = MAINFORMSV.ApplicationColor,
                                                           .ForeColor = MAINFORMSV.ForeColor,
                                                           .Padding = New Padding(5, 0, 2, 10),
                                                           .WidthSizeType = SizeType.Absolute, .Width = 0})
        ' The expand button is 30 px wide, and an empty cell fills the rest of the row.
        viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                    .Height = 41,
                                                                    .ViewCells = New List(Of ViewCell) From {
                                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                                      New ViewCell}})
        ' The collapsed filter label gets a 36 px by 100 px cell.
        viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                    .Height = 100,
                                                                    .ViewCells = New List(Of ViewCell) From {
                                                                      New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' Registering the tab under "Main" is what lets Initialise select it. The panel placed in
        ' it holds both the decision fields and the grid.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetGridPanel())
        viewSections(1).ViewColumns(2).AddViewRow(New ViewRow With {
                                                    .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        ' The returned root panel carries the SCREEN_PANEL id.
        Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' The decision controls (owner, decision, invoice requirement, invoice group) sit above the grid, which fills the rest of the tab.
    ''' </summary>
    Private Function GetGridPanel() As Panel
        ' A single section at 100 percent height, so this panel fills the tab vertically.
        Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        Dim column As ViewColumn = viewSections(0).ViewColumns(0)
        ' The four AddField rows take 4 × 29 = 116 px in the order the calls appear here.
        ' Reordering these calls reorders the fields on screen.
        AddField(column, _cfg.Fields.ClientNameTextBox_Label, _cfg.Fields.ClientNameTextBox)
        AddField(column, _cfg.Fields.RepatAssetDecisionIDComboBox_Label, _cfg.Fields.RepatAssetDecisionIDComboBox)
        AddField(column, _cfg.Fields.ClientInvoiceGroupTypeIDComboBox_Label, _cfg.Fields.ClientInvoiceGroupTypeIDComboBox)
        AddField(column, _cfg.Fields.ClientInvoiceGroupIDComboBox_Label, _cfg.Fields.ClientInvoiceGroupIDComboBox)
        ' The grid row is sized by percentage after the fixed rows, so the grid gets the height
        ' left below the 116 px of fields. It has 6 px of bottom padding.
        column.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100, .ViewCells = New List(Of ViewCell) From {
                            New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}}})

        ' With AutoScroll on and a minimum size of 935 by 240 px, a tab smaller than that scrolls
        ' instead of squeezing the fields and grid.
        Return New Panel(viewSections) With {.AutoScrollMinSize = New Drawing.Size(935, 240), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Filters top to bottom in the order Fields declares them. A label and control filter
    ''' takes 23 + 29 + 12 = 64 px, a check box 29 + 12 = 41 px.
    ''' </summary>
    Private Function GetFilterPanel() As Panel
        ' The 20 px top padding is counted in the panel height given below.
        Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}}
        viewSections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
        Dim column As ViewColumn = viewSections(0).ViewColumns(0)
        ' Four filters at 23 + 29 + 12 = 64 px each, stacked in the order of these calls.
        AddFilter(column, _cfg.Fields.ConsignmentClientIDFilterComboBox_Label, _cfg.Fields.ConsignmentClientIDFilterComboBox)
        AddFilter(column, _cfg.Fields.AssetTypeIDFilterComboBox_Label, _cfg.Fields.AssetTypeIDFilterComboBox)
        AddFilter(column, _cfg.Fields.AssetModelIDFilterComboBox_Label, _cfg.Fields.AssetModelIDFilterComboBox)
        AddFilter(column, _cfg.Fields.RepatAssetActionTextIDFilterComboBox_Label, _cfg.Fields.RepatAssetActionTextIDFilterComboBox)
        ' A trailing row follows the last filter.
        column.AddRow()
        ' 276 = 20 px top padding + 4 × 64 px filters. Adding or removing a filter means changing
        ' this by 64, or by 41 for a check box.
        Return New Panel(viewSections, 276)
    End Function

    ''' <summary>
    ''' Unlike AddFilter, this puts the label and control side by side in one 29 px row, with no
    ''' spacer row. The label is 200 px, the control 300 px, and an empty cell fills the rest.
    ''' </summary>
    Private Sub AddField(column As ViewColumn, label As Control, control As Control)
        column.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
                            New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 200},
                            New ViewCell With {.Control = control, .WidthSizeType = SizeType.Absolute, .Width = 300},
                            New ViewCell}})
    End Sub

    ''' <summary>
    ''' Each filter adds three rows: a 23 px label row, a 29 px control row and an empty 12 px
    ''' spacer, which is where the 64 px per filter above comes from.
    ''' </summary>
    Private Sub AddFilter(column As ViewColumn, label As Control, control As Control)
        column.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = label}}})
        column.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = control}}})
        column.AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
    End Sub

End Class
End Namespace
