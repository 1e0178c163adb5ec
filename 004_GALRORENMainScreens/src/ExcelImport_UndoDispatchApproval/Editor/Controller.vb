' Attaches the save and cancel buttons' Click events to the BusinessLogic handlers when
' Configuration.Initialise constructs it.
Namespace ExcelImport_UndoDispatchApproval.Editor

    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            End With
        End Sub

    End Class

End Namespace
