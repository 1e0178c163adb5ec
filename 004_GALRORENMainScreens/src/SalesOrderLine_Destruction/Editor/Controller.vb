Namespace SalesOrderLine_Destruction.Editor
''' <summary>
''' Connects control events to the BusinessLogic handlers. It needs Fields and BusinessLogic built
''' before it.
''' </summary>
Public Class Controller
  ''' <summary>
  ''' AddHandler runs once per wiring with no RemoveHandler anywhere, so building a second
  ''' Controller on the same config would run each handler twice per event.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)
    With config

      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.AssetSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoTextBox_TextChanged
      AddHandler .Fields.AssetSerialNoTextBox.Validated, AddressOf .BusinessLogic.AssetSerialNoTextBox_Validated
      AddHandler .Fields.SIMIMEINoTextBox.TextChanged, AddressOf .BusinessLogic.SIMIMEINoTextBox_TextChanged
      AddHandler .Fields.SIMRecoveredYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SIMRecoveredYNAnswerIDComboBox_SelectedValueChanged
    End With
  End Sub
End Class
End Namespace
