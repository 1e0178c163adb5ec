' Connects the editor's controls to its business logic: when constructed, it routes the save and
' cancel clicks and each combo box, check box and text box change event to the matching
' BusinessLogic handler.
Namespace StockLocation_StockCage.Editor
Public Class Controller

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic to exist already, which Initialise arranges.
    ''' Each AddressOf binds to the BusinessLogic instance present at construction, and no handler
    ''' is ever removed, so a second Controller built over the same fields would make each handler
    ''' fire twice.
    ''' </summary>
    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            ' Combo boxes report through SelectedValueChanged, check boxes through
            ' ToggleStateChanged and text boxes through TextChanged; a new field needs the event
            ' that matches its control type.
            AddHandler .Fields.AssetTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.ConsignmentClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDComboBox_SelectedValueChanged
            AddHandler .Fields.IsInternalCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInternalCheckBox_ToggleStateChanged
            AddHandler .Fields.IsStockCageForeignAssetCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsStockCageForeignAssetCheckBox_ToggleStateChanged
            AddHandler .Fields.IsStockCageRepatriationCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsStockCageRepatriationCheckBox_ToggleStateChanged
            AddHandler .Fields.LayerCountTextBox.TextChanged, AddressOf .BusinessLogic.LayerCountTextBox_TextChanged
            AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
            AddHandler .Fields.StockCageFailureCategoryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageFailureCategoryIDComboBox_SelectedValueChanged
            AddHandler .Fields.StockCageOwnerClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageOwnerClientIDComboBox_SelectedValueChanged
            AddHandler .Fields.StockCageReturnReasonIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageReturnReasonIDComboBox_SelectedValueChanged
            AddHandler .Fields.ParentStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.ParentStockLocationNameTextBox_TextChanged
            AddHandler .Fields.StockCageAssetModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageAssetModelIDComboBox_SelectedValueChanged
            AddHandler .Fields.StockCageAssetStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageAssetStatusIDComboBox_SelectedValueChanged
            AddHandler .Fields.StockCageServiceContractIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageServiceContractIDComboBox_SelectedValueChanged
            AddHandler .Fields.StockCageModelGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockCageModelGroupIDComboBox_SelectedValueChanged
        End With
    End Sub

End Class
End Namespace
