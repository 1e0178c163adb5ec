' Connects the screen's control events to BusinessLogic handlers. The constructor subscribes each
' handler once and keeps no state of its own. It needs the configuration's Fields and
' BusinessLogic to exist already, which is why Configuration.Initialise builds Controller after
' them.
#Region "Imports"

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Controls.Popups
Imports RalnoRo.WinForms.Layout.Editors
Imports RalnoRo.WinForms.Controls.Editors
Imports RalnoRo.WinForms.Layout.Popups
Imports RalnoRo.WinForms.Controls.Dates

#End Region

Namespace StockLocation_DispatchPallet.Details

  Public Class Controller

    ''' <summary>
    ''' Each new Controller built on the same configuration would attach every handler again, so
    ''' exactly one is created per configuration.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      With config

        ' Tab switches route to BusinessLogic.TabChanged.
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

        ' Save and Cancel on the Main tab go to BusinessLogic methods with matching names.
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        AddHandler .Fields.PrintLabelButton.Click, AddressOf .BusinessLogic.PrintLabelButton_Click
        AddHandler .Fields.CloseDispatchPalletButton.Click, AddressOf .BusinessLogic.CloseDispatchPalletButton_Click
        AddHandler .Fields.Main_StockLocation_CompleteDispatchPalletButton.Click, AddressOf .BusinessLogic.Main_StockLocation_CompleteDispatchPalletButton_Click
        AddHandler .Fields.Main_EditStockLocation_MoveButton.Click, AddressOf .BusinessLogic.MAIN_EDITSTOCKLOCATION_MOVEBUTTON_Click
        AddHandler .Fields.Main_EditDispatchLoadButton.Click, AddressOf .BusinessLogic.MAIN_EDITDISPATCHLOADBUTTON_Click
        AddHandler .Fields.Asset_ExportAssetReportToExcelButton.Click, AddressOf .BusinessLogic.Asset_ExportAssetReportToExcelButton_Click

        ' The dispatch layer and asset grids handle both button clicks and row double-clicks. The
        ' stock location movement grid handles button clicks only. No events are wired for the
        ' movement grid here.
        AddHandler .Fields.StockLocation_DispatchLayerGrid.ButtonClick, AddressOf .BusinessLogic.StockLocation_DispatchLayerGrid_ButtonClick
        AddHandler .Fields.StockLocation_DispatchLayerGrid.RowDoubleClick, AddressOf .BusinessLogic.StockLocation_DispatchLayerGrid_RowDoubleClick
        AddHandler .Fields.Asset_DispatchPalletGrid.ButtonClick, AddressOf .BusinessLogic.Asset_DispatchPalletGrid_ButtonClick
        AddHandler .Fields.Asset_DispatchPalletGrid.RowDoubleClick, AddressOf .BusinessLogic.Asset_DispatchPalletGrid_RowDoubleClick
        AddHandler .Fields.StockLocationMovementGrid.ButtonClick, AddressOf .BusinessLogic.StockLocationMovementGrid_ButtonClick

        ' Filter, load, active-flag and layer-count changes reach BusinessLogic as they happen,
        ' not only on save.
        AddHandler .Fields.Asset_DispatchLayerStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Asset_DispatchLayerStockLocationIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.DispatchLoadIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchLoadIDComboBox_SelectedValueChanged

        AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
        AddHandler .Fields.LayerCountTextBox.TextChanged, AddressOf .BusinessLogic.LayerCountTextBox_TextChanged

      End With

    End Sub

  End Class

End Namespace
