' A success result for the custom-method result interface: the constructor sets Success to True,
' and every other property keeps its default, so the messages are Nothing and all error and
' validation flags are False.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Structures
Public Class CustomMethodSuccess
    Implements ICustomMethodResult

#Region "Properties"

    Public ReadOnly Property Message As String Implements ICustomMethodResult.Message
    Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserMessage
    Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
    Public ReadOnly Property HasError As Boolean Implements ICustomMethodResult.HasError
    Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
    Public ReadOnly Property IsSingleRowDataError As Boolean Implements ICustomMethodResult.IsSingleRowDataError
    Public ReadOnly Property IsEmptyDataError As Boolean Implements ICustomMethodResult.IsEmptyDataError
    Public ReadOnly Property IsScreenDataException As Boolean Implements ICustomMethodResult.IsScreenDataException

    Public ReadOnly Property IsValidation As Boolean Implements ICustomMethodResult.IsValidation

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        ' Read-only auto-properties are written through their backing fields in the constructor,
        ' and no code here changes them later.
        _Success = True
    End Sub

#End Region

End Class
End Namespace
