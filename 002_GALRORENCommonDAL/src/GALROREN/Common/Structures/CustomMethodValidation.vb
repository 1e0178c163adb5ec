' A validation-failure result for the custom-method result interface. The constructor marks it as
' both an error and a validation, stores the one message as both Message and UserMessage, and
' leaves Success False. HasMessage is computed from Message, and the three data-error flags are
' never set, so they stay False.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Structures
Public Class CustomMethodValidation
    Implements ICustomMethodResult

#Region "Properties"

    Public ReadOnly Property Message As String Implements ICustomMethodResult.Message

    Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserMessage

    Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success

    Public ReadOnly Property HasError As Boolean Implements ICustomMethodResult.HasError

    Public ReadOnly Property IsValidation As Boolean Implements ICustomMethodResult.IsValidation

#End Region

#Region "Derived Properties"

    Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
        Get
            ' An empty string still counts as a message; only Nothing gives False.
            Return Message IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsSingleRowDataError As Boolean Implements ICustomMethodResult.IsSingleRowDataError

    Public ReadOnly Property IsEmptyDataError As Boolean Implements ICustomMethodResult.IsEmptyDataError

    Public ReadOnly Property IsScreenDataException As Boolean Implements ICustomMethodResult.IsScreenDataException

#End Region

#Region "Constructors"

    Public Sub New(message As String)
        MyBase.New()
        ' Passing Nothing yields an error whose HasMessage is False.
        _HasError = True
        _IsValidation = True
        _Message = message
        _UserMessage = message
    End Sub

#End Region

End Class
End Namespace
