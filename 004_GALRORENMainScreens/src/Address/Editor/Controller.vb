' Wires the editor's buttons and text boxes to BusinessLogic handlers in its constructor and keeps
' no state of its own. Configuration must have built Fields and BusinessLogic before creating it.
' The handlers stay attached for as long as those controls exist.
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Screens.Libraries
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base

Namespace Address.Editor
  Public Class Controller
    Public Sub New(config As Configuration)

      With config
        ' The button captioned "Clear" is MainDeleteButton, so clicking it runs
        ' DeleteButton_Click.
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


        AddHandler .Fields.Main_ExtPostcodeMapButton.Click, AddressOf .BusinessLogic.Main_ExtPostcodeMapButton_Click

        ' Each text box's TextChanged goes to its own handler; DataBinder suppresses events while
        ' it loads values.
        AddHandler .Fields.Address1TextBox.TextChanged, AddressOf .BusinessLogic.Address1TextBox_TextChanged
        AddHandler .Fields.Address2TextBox.TextChanged, AddressOf .BusinessLogic.Address2TextBox_TextChanged
        AddHandler .Fields.Address3TextBox.TextChanged, AddressOf .BusinessLogic.Address3TextBox_TextChanged
        AddHandler .Fields.CountyTextBox.TextChanged, AddressOf .BusinessLogic.CountyTextBox_TextChanged
        AddHandler .Fields.PostCodeTextBox.TextChanged, AddressOf .BusinessLogic.PostCodeTextBox_TextChanged
        AddHandler .Fields.TownTextBox.TextChanged, AddressOf .BusinessLogic.TownTextBox_TextChanged
      End With

    End Sub

  End Class
End Namespace
