' Handlers for the user editor's signature image: one loads a chosen file into the signature
' picture box through an image helper and shows any error it reports, the other empties the box.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures

Namespace DBUser.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function Main_SelectSignatureImageButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
        Dim fields = _cfg.Fields

        Dim fileName As String
        fileName = MainFormHelpers.ShowOpenFileDialog("Signature Image", Nothing, "Image Files|*.jpg;*.jpeg;*.png;*.gif;*.tif;*.png", Nothing)
        ' VB treats a Nothing string as equal to "", so only a non-empty path gets through.
        If fileName > "" Then
            Dim handler As New Common.Helpers.ImageHelper
            ' The picture box takes whatever CreateImage returns before its ErrorMessage is
            ' checked.
            fields.SignatureImagePictureBox.Image = handler.CreateImage(fileName, Nothing, Nothing, Nothing, Nothing)
            If Not handler.ErrorMessage Is Nothing Then
                MessageBoxHelper.ShowOK( _
                    String.Format("{0} processing the image:{1}{2}{3}", _
                        "An error occurred while", vbCrLf, vbCrLf, _
                        handler.ErrorMessage), False)
            End If
        End If

        ' Success is returned even when the helper reported an error.
        Return New CustomMethodSuccess
    End Function

    Friend Function Main_ClearSignatureImageButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
        _cfg.Fields.SignatureImagePictureBox.Image = Nothing

        Return New CustomMethodSuccess
    End Function

End Class
End Namespace
