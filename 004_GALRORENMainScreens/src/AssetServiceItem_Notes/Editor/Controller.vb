' When constructed, connects the close button's Click event to BusinessLogic.CancelButton_Click,
' so Fields and BusinessLogic must already exist.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons

Namespace AssetServiceItem_Notes.Editor

    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            End With
        End Sub

    End Class
End Namespace
