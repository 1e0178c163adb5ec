' Connects the editor's buttons and text boxes to their BusinessLogic handlers during
' construction, so the configuration must create Fields and BusinessLogic before the Controller.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common.Controls

Namespace SalesOrder_Delivery.Editor

  Public Class Controller

    Public Sub New(config As Configuration)

      With config

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        ' Each text box is cast to its masked type, integer or decimal, to reach its TextChanged
        ' event.
        AddHandler CType(.Fields.DeliveryPalletCountTextBox, MaskedTextBox(Of Integer)).TextChanged, AddressOf .BusinessLogic.DeliveryPalletCountTextBox_TextChanged
        AddHandler CType(.Fields.UnloadedWeightTextBox, MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.UnloadedWeightTextBox_TextChanged
        AddHandler CType(.Fields.WeighbridgeTicketNoTextBox, MaskedTextBox(Of Integer)).TextChanged, AddressOf .BusinessLogic.WeighbridgeTicketNoTextBox_TextChanged

      End With

    End Sub

  End Class

End Namespace
