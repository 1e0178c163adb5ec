Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Structures

Namespace ServiceContract.Editor

  ''' <summary>
  ''' Wires the editor's form controls to the business-logic handlers and keeps no state once the
  ''' constructor ends.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Handlers are attached once per Controller. Initialise builds only one Controller, so
    ''' handlers are not added twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

#Region "Events"

      ' Controls and handlers come from the same config, so each event reaches that config's
      ' BusinessLogic instance.
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        ' SelectedValueChanged also fires when code changes the value, not only the user.
        AddHandler .Fields.AssetTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged
        ' TextChanged fires on every keystroke.
        AddHandler .Fields.ServiceContractNameTextBox.TextChanged, AddressOf .BusinessLogic.ServiceContractNameTextBox_TextChanged
        AddHandler .Fields.ServiceTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceTypeIDComboBox_SelectedValueChanged

      End With

#End Region

    End Sub

  End Class

End Namespace
