' Holds one e-mail attachment as a file name paired with its raw bytes.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers

Public Class EmailAttachment

    Public Property FileName As String
    Public Property Content As Byte()

End Class

End Namespace
