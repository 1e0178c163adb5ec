' Connects the editor dialog's control events to the matching BusinessLogic handlers when
' Configuration creates it during Initialise.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTime
Namespace ClientInvoice_SalesOrder.Editor
Public Class Controller

#Region " Control Event Handlers "

  ''' <summary>
  ''' Fields and BusinessLogic must exist first; handlers are attached once, because Initialise
  ''' creates the controller only when none exists yet.
  ''' </summary>
  Public Sub New(config As Configuration)

    With config

      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.ConsignmentClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDComboBox_SelectedValueChanged
       AddHandler .Fields.SalesOrderIDSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderIDSelector_TextChanged
      AddHandler .Fields.SalesOrderIDSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderIDSelectorButton_Click

    End With

   End Sub

#End Region

End Class
End Namespace
