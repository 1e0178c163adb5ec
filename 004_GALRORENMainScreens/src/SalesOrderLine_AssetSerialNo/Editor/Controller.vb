' Connects the save, cancel and new serial number text box events to their BusinessLogic handlers
' when Configuration constructs it during Initialise.
Imports RalnoRo.WinForms.Base

Namespace SalesOrderLine_AssetSerialNo.Editor

Public Class Controller

    Public Sub New(config As Configuration)

        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.NewAssetSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.NewAssetSerialNoTextBox_TextChanged

        End With

    End Sub

End Class

End Namespace
