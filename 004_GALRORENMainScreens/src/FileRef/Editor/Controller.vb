' Wires the editor's three buttons and file name box to BusinessLogic handlers; it must be
' constructed after Fields and BusinessLogic exist, as Configuration.Initialise ensures.
Namespace FileRef.Editor
    Public Class Controller

        Public Sub New(config As GALROREN.Main.Screens.FileRef.Editor.Configuration)

            With config

                ' Buttons
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' Controls
                AddHandler .Fields.FileNameTextBox.TextChanged, AddressOf .BusinessLogic.FileNameTextBox_TextChanged

            End With

        End Sub

    End Class

End Namespace
