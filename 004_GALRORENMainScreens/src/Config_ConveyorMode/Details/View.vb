Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace Config_ConveyorMode.Details
''' <summary>
''' Lays out the conveyor settings from the controls held in Fields: a header, then four tabs (the
''' mode and its stock cages, the lanes, the stock cage lane parameters and the owner lanes).
''' Written after Client.Details' and ConveyorLane.Editor's views.
''' </summary>
Public Class View

    ''' <summary>
    ''' Holds Fields, whose controls the layout places. The View only arranges them; the only
    ''' controls it creates itself are the separators and the empty filler cells.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' "Main" is a name given to AddTabToTabDock in CreateScreen, so call this after it.
    ''' </summary>
    Public Sub Initialise()
        ' The tab is found by its string key, so this name must match the one passed to
        ' AddTabToTabDock exactly; renaming the tab there alone would leave this selection with
        ' nothing to find.
        _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

    ''' <summary>
    ''' A 118-pixel header (title, subtitle and the stocktakes button), then the tab dock.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        ' The 118 pixels hold the three fixed rows, 32 + 32 + 29 = 93, plus the column's 10-pixel
        ' top and bottom padding, which makes 113 and leaves 5 pixels over.
        Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}}
        With sections(0)
            .AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            .ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' The title cell is sized by percent and the user-info cell is a fixed 300 pixels
            ' after it, so the title gets whatever width the user info leaves on the first row.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            .ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            .ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ViewStocktakeButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' The empty cell after the 160-pixel stocktakes button has no size set and takes the
            ' rest of the row, leaving the button at the left.
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
        End With

        ' The content section has no height set. Below the fixed 118-pixel header, it is the
        ' section that takes the rest of the screen.
        sections.Add(New ViewSection())
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' The names are the keys the screen selects its tabs by.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
        ' The lanes tab passes no filters and no buttons, so GetGridPanel builds it as a grid
        ' alone. The other two grid tabs each bring their own Cancel and Save.
        _cfg.Fields.Tabs.AddTabToTabDock("ConveyorLane", GetGridPanel(Nothing, _cfg.Fields.ConveyorLaneGrid, Nothing, Nothing))
        ' Of the grid tabs, only Conveyor Outputs has a filter section. It is built fresh each
        ' time CreateScreen runs.
        _cfg.Fields.Tabs.AddTabToTabDock("ConveyorOutput", GetGridPanel(GetConveyorOutputFilterSection(), _cfg.Fields.ConveyorOutputGrid, _cfg.Fields.ConveyorOutputCancelButton, _cfg.Fields.ConveyorOutputSaveButton))
        _cfg.Fields.Tabs.AddTabToTabDock("ConveyorLaneOwnerClient", GetGridPanel(Nothing, _cfg.Fields.ConveyorLaneOwnerClientGrid, _cfg.Fields.ConveyorLaneOwnerClientCancelButton, _cfg.Fields.ConveyorLaneOwnerClientSaveButton))
        ' The tab dock, now holding all four tabs, is the single cell of the content column's only
        ' row.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        ' The sections go in as header first, then content, which is the top-to-bottom order of
        ' the screen.
        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' One 29-pixel row per setting: a 220-pixel label, a 300-pixel control and, where the mode has
    ''' one, the 160-pixel button that opens its work screen. Then Cancel and Save under a separator.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        ' The 310 pixels hold ten 29-pixel setting rows, 290, plus the column's 10-pixel top and
        ' bottom padding. That is 310 exactly, so adding a setting row means raising this height
        ' as well.
        Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 310}}
        ' The fixed 700 pixels hold the cell widths 220 + 300 + 160 = 680 plus 10 pixels of
        ' padding on each side, 700 in all.
        Dim column As New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 700, .Padding = New Padding(10, 10, 10, 10)}
        sections(0).AddViewColumn(column)
        With _cfg.Fields
            ' A setting with no work screen passes Nothing as its button. The 160-pixel cell is
            ' still added, so every label and control stays aligned in the same columns.
            AddSettingRow(column, .ConveyorModeIDComboBox_Label, .ConveyorModeIDComboBox, Nothing)
            AddSettingRow(column, .DeliveryPalletStockLocationNameTextBox_Label, .DeliveryPalletStockLocationNameTextBox, .Main_ViewMovement_CheckedInButton)
            AddSettingRow(column, .PostCheckInStocktakeStockLocationIDComboBox_Label, .PostCheckInStocktakeStockLocationIDComboBox, .Main_EditStocktakeAsset_PostCheckInButton)
            AddSettingRow(column, .PostCheckInReSortStocktakeRefTextBox_Label, .PostCheckInReSortStocktakeRefTextBox, Nothing)
            AddSettingRow(column, .DispatchPalletReSortStocktakeStockLocationIDComboBox_Label, .DispatchPalletReSortStocktakeStockLocationIDComboBox, .Main_EditStocktakeAsset_DispatchPalletReSortButton)
            AddSettingRow(column, .DispatchPalletReSortStocktakeRefTextBox_Label, .DispatchPalletReSortStocktakeRefTextBox, Nothing)
            AddSettingRow(column, .DispatchPickStockCageStockLocationIDComboBox_Label, .DispatchPickStockCageStockLocationIDComboBox, Nothing)
            AddSettingRow(column, .DispatchPickDispatchOrderIDComboBox_Label, .DispatchPickDispatchOrderIDComboBox, .Main_EditDispatchOrder_ProcessingButton)
            AddSettingRow(column, .StocktakeReSortStocktakeStockLocationIDComboBox_Label, .StocktakeReSortStocktakeStockLocationIDComboBox, .Main_EditStocktakeAssetButton)
            AddSettingRow(column, .StocktakeReSortStocktakeRefTextBox_Label, .StocktakeReSortStocktakeRefTextBox, Nothing)
        End With
        ' Cancel and Save get their own section below the settings rather than sharing the fixed
        ' 310-pixel section.
        sections.Add(GetButtonSection(_cfg.Fields.MainCancelButton, _cfg.Fields.MainSaveButton))
        Return New Panel(sections)

    End Function

    ''' <summary>
    ''' Every setting row has the same four cells. The 6-pixel bottom padding on each cell leaves
    ''' the controls 29 - 6 = 23 pixels of height.
    ''' </summary>
    Private Sub AddSettingRow(column As ViewColumn, label As Control, control As Control, button As Control)
        Dim row As New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29}
        row.ViewCells.Add(New ViewCell With {.Control = label, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})
        row.ViewCells.Add(New ViewCell With {.Control = control, .WidthSizeType = SizeType.Absolute, .Width = 300, .Padding = New Padding(0, 0, 10, 6)})
        row.ViewCells.Add(New ViewCell With {.Control = button, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
        ' The trailing empty cell takes any width beyond the three fixed cells, so the row does
        ' not stretch them.
        row.ViewCells.Add(New ViewCell())
        column.AddViewRow(row)
    End Sub

    ''' <summary>
    ''' The mode and stock cage filters of the lane parameters, and the button that refreshes them.
    ''' </summary>
    Private Function GetConveyorOutputFilterSection() As ViewSection
        ' The 39 pixels are the 29-pixel filter row plus the column's 10-pixel top padding. Its
        ' bottom padding is 0, so the grid section's own 10-pixel top padding spaces the two
        ' sections.
        Dim section As New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39}
        section.AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 0)})
        Dim row As New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29}
        Dim f As Fields = _cfg.Fields
        row.ViewCells.Add(New ViewCell With {.Control = f.ConveyorOutput_ConveyorModeIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110})
        row.ViewCells.Add(New ViewCell With {.Control = f.ConveyorOutput_ConveyorModeIDFilterComboBox, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 20, 6)})
        row.ViewCells.Add(New ViewCell With {.Control = f.ConveyorOutput_StockCageStockLocationIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 90})
        row.ViewCells.Add(New ViewCell With {.Control = f.ConveyorOutput_StockCageStockLocationIDFilterComboBox, .WidthSizeType = SizeType.Absolute, .Width = 260, .Padding = New Padding(0, 0, 20, 6)})
        ' The fixed widths add up to 110 + 220 + 90 + 260 + 180 = 860 pixels before the empty
        ' filler cell. The 20-pixel right padding on each combo separates it from the label that
        ' follows.
        row.ViewCells.Add(New ViewCell With {.Control = f.ConveyorOutput_ConveyorOutput_RefreshButton, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
        row.ViewCells.Add(New ViewCell())
        section.ViewColumns(0).AddViewRow(row)
        Return section
    End Function

    ''' <summary>
    ''' A grid filling the tab, under the tab's filters where it has them and over its Cancel and
    ''' Save buttons where it has them.
    ''' </summary>
    Private Function GetGridPanel(filterSection As ViewSection, grid As Control, cancelButton As Control, saveButton As Control) As Panel
        ' Sections are added from top to bottom: the optional filter section, then the grid, then
        ' the optional buttons.
        Dim sections As New List(Of ViewSection)
        If filterSection IsNot Nothing Then sections.Add(filterSection)
        ' This is the only percent-height section in the panel, so the grid takes all the height
        ' that the filter and button sections leave.
        Dim gridSection As New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
        gridSection.AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        gridSection.ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        gridSection.ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections.Add(gridSection)
        ' Only saveButton decides whether the button section is added. In CreateScreen, each tab
        ' passes either both buttons or neither.
        If saveButton IsNot Nothing Then sections.Add(GetButtonSection(cancelButton, saveButton))
        Return New Panel(sections)
    End Function

    ''' <summary>
    ''' A separator over Cancel and Save, 100 pixels each, at the right.
    ''' </summary>
    Private Function GetButtonSection(cancelButton As Control, saveButton As Control) As ViewSection
        ' The 55 pixels hold the 5-pixel separator row and the 40-pixel button row, plus the
        ' column's 10-pixel bottom padding.
        Dim section As New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55}
        section.AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        section.ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        section.ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator()})
        section.ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' The leading empty cell takes the free width and pushes Cancel and Save to the right
        ' edge.
        section.ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
        section.ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = cancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        ' Save has no right padding, unlike Cancel's 10 pixels, so its edge meets the column's own
        ' 5-pixel padding.
        section.ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = saveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        Return section
    End Function

End Class
End Namespace
