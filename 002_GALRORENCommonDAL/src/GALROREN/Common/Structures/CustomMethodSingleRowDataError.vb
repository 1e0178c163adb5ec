' Builds an ICustomMethodResult for a single-row data failure on a DAL.Framework.CacheItem and
' logs it during construction. The constructor takes the cache item's single-row message pair and
' marks the result as an error, a single-row data error and a screen data exception. It then
' writes one ScreenDataError log entry. It mirrors the empty-data result except for the messages
' and flag it uses, and its state does not change afterwards.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Structures
    Public Class CustomMethodSingleRowDataError
        Implements ICustomMethodResult
        Private _Message As String
        Private _UserMessage As String
        ''' <summary>
        ''' _Success, _IsValidation and _IsEmptyDataError are never assigned in this class, so their
        ''' properties stay False.
        ''' </summary>
        Private _Success As Boolean
        Private _HasError As Boolean
        Private _IsValidation As Boolean
        Private _IsSingleRowDataError As Boolean
        Private _IsEmptyDataError As Boolean
        Private _IsScreenDataException As Boolean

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

        Public ReadOnly Property IsValidation As Boolean Implements ICustomMethodResult.IsValidation
            Get
                Return _IsValidation
            End Get
        End Property

        ''' <summary>
        ''' Depends only on SingleRowDataErrorMessage having been non-Nothing; UserMessage plays no
        ''' part.
        ''' </summary>
        Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
            Get
                Return Message IsNot Nothing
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
        ''' <summary>
        ''' When filePath and methodName are omitted, the caller-info attributes fill them at the
        ''' call site. The log source becomes the derived screen name, a dash and the calling
        ''' member.
        ''' </summary>
        Public Sub New(ByVal cacheItem As DAL.Framework.CacheItem, <System.Runtime.CompilerServices.CallerFilePath> Optional ByVal filePath As String = Nothing, <System.Runtime.CompilerServices.CallerMemberName> Optional ByVal methodName As String = Nothing)
            _HasError = True
            _UserMessage = cacheItem.SingleRowUserDataErrorMessage(Nothing)
            _Message = cacheItem.SingleRowDataErrorMessage
            _IsSingleRowDataError = True
            _IsScreenDataException = True
            ' Kept after the assignments because it reads UserMessage and Message through their
            ' properties; it also passes the cache item's ParameterText along with them.
            Helpers.GeneralHelpers.LogError($"{Helpers.GeneralHelpers.GetScreenNameFromFilePath(filePath)} - {methodName}", DAL.Constants.Enums.ErrorType.ScreenDataError, UserMessage, Message, Nothing, Nothing, Nothing, Nothing, Nothing, cacheItem.ParameterText, Nothing, Nothing, Nothing, Nothing)
        End Sub
    End Class
End Namespace
