' Attaches the editor's Save, Close and source-contract combo events to the handlers in the
' configuration's business logic; no reference is kept, and each construction adds another set of
' handlers.
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ServiceItem_Copy.Editor

    Public Class Controller
        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.FromServiceContractIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromServiceContractIDComboBox_SelectedValueChanged
            End With
        End Sub
    End Class

End Namespace
