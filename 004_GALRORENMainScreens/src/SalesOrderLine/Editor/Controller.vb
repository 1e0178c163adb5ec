' Connects the editor's controls to the BusinessLogic handlers. The constructor is its only member
' and reads Fields and BusinessLogic from the Configuration, so both must exist before it runs;
' Initialise builds it just once. The save and cancel buttons are wired to their clicks, the two
' text boxes to TextChanged and every combo box to SelectedValueChanged.
Namespace SalesOrderLine.Editor

    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.AssetSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoTextBox_TextChanged
                ' The serial number box is the only control that also gets a Validated handler, so
                ' work there can run after the field passes validation on leaving it.
                AddHandler .Fields.AssetSerialNoTextBox.Validated, AddressOf .BusinessLogic.AssetSerialNoTextBox_Validated
                AddHandler .Fields.ClientPalletRefTextBox.TextChanged, AddressOf .BusinessLogic.ClientPalletRefTextBox_TextChanged
                AddHandler .Fields.OriginalAssetTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginalAssetTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.OriginalManufactureYearComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginalManufactureYearComboBox_SelectedValueChanged
                AddHandler .Fields.SuggestedOwnerClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SuggestedOwnerClientIDComboBox_SelectedValueChanged
                AddHandler .Fields.OriginalAssetModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginalAssetModelIDComboBox_SelectedValueChanged
                AddHandler .Fields.OriginalManufacturerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginalManufacturerIDComboBox_SelectedValueChanged
                AddHandler .Fields.OriginalServiceContractIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginalServiceContractIDComboBox_SelectedValueChanged

            End With

        End Sub

    End Class

End Namespace
