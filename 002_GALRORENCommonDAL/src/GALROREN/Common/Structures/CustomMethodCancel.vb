' ICustomMethodResult implementation whose state is never set, because it has no constructor and
' nothing assigns its private fields. Each instance therefore keeps the type defaults: Message and
' UserMessage are Nothing, and Success, HasError, HasMessage and every flag are False. This sets
' it apart from the error result types, which always set HasError.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Structures
    Public Class CustomMethodCancel
        Implements ICustomMethodResult
        ''' <summary>
        ''' Unlike the other result types, HasMessage here reads a stored field rather than testing
        ''' Message, though both give False for this class.
        ''' </summary>
        Private _Message As String
        Private _UserMessage As String
        Private _Success As Boolean
        Private _HasError As Boolean
        Private _HasMessage As Boolean
        Private _IsSingleRowDataError As Boolean
        Private _IsEmptyDataError As Boolean
        Private _IsScreenDataException As Boolean
        Private _IsValidation As Boolean

        Public ReadOnly Property Message As String Implements ICustomMethodResult.Message
            Get
                Return _Message
            End Get
        End Property
        Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserMessage
            Get
                Return _UserMessage
            End Get
        End Property
        ''' <summary>
        ''' Success and HasError both report False, so by these two properties this result is
        ''' neither a success nor an error.
        ''' </summary>
        Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
            Get
                Return _Success
            End Get
        End Property

        Public ReadOnly Property HasError As Boolean Implements ICustomMethodResult.HasError
            Get
                Return _HasError
            End Get
        End Property

        Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
            Get
                Return _HasMessage
            End Get
        End Property

        Public ReadOnly Property IsSingleRowDataError As Boolean Implements ICustomMethodResult.IsSingleRowDataError
            Get
                Return _IsSingleRowDataError
            End Get
        End Property

        Public ReadOnly Property IsEmptyDataError As Boolean Implements ICustomMethodResult.IsEmptyDataError
            Get
                Return _IsEmptyDataError
            End Get
        End Property
        Public ReadOnly Property IsScreenDataException As Boolean Implements ICustomMethodResult.IsScreenDataException
            Get
                Return _IsScreenDataException
            End Get
        End Property
        Public ReadOnly Property IsValidation As Boolean Implements ICustomMethodResult.IsValidation
            Get
                Return _IsValidation
            End Get
        End Property
    End Class

End Namespace
