' Connects the editor's three buttons and the change events of the asset type, maximum count and
' asset model inputs to BusinessLogic handlers. Initialise builds this class after Fields and
' BusinessLogic, since both are read here.
Namespace DispatchOrderAssetType.Editor
Public Class Controller

#Region "Constructors"

    Public Sub New(ByVal config As Configuration)

        With config

            ' Button event handlers
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' ComboBox and TextBox event handlers
			AddHandler .Fields.AssetTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDComboBox_SelectedValueChanged
			AddHandler .Fields.MaxAssetCountTextBox.TextChanged, AddressOf .BusinessLogic.MaxAssetCountTextBox_TextChanged
			AddHandler .Fields.AssetModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDComboBox_SelectedValueChanged

		End With

    End Sub

#End Region

End Class
End Namespace
