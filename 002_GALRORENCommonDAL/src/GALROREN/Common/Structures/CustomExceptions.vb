' Exception types that carry a technical message, a separate user-facing message and two flags
' marking a failure as a single-row or an empty-data problem. CacheItemException fills these from
' a DAL.Framework.CacheItem, choosing the matching message pair, or from plain text.
' ScreenDataException adds an ErrorType derived from the two flags. It also has constructors that
' rebuild an exception from an existing CacheItemException or an ICustomMethodResult. In both
' rebuilding constructors the base call first sets UserErrorMessage to the technical message, and
' the following line replaces it.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Structures
    Public Class ScreenDataException
        Inherits CacheItemException
        ''' <summary>
        ''' Either flag gives ScreenDataError. With both flags False, as for an exception built from
        ''' a cache item with default arguments, it gives ScreenCacheItemError.
        ''' </summary>
        Public ReadOnly Property ErrorType As DAL.Constants.Enums.ErrorType
            Get
                Return If(IsSingleRowDataError OrElse IsEmptyDataError, DAL.Constants.Enums.ErrorType.ScreenDataError, DAL.Constants.Enums.ErrorType.ScreenCacheItemError)
            End Get
        End Property

        Public Sub New(ByVal cacheItem As DAL.Framework.CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False)
            MyBase.New(cacheItem, isSingleRowDataError, isEmptyDataError)
        End Sub
        Public Sub New(ByVal message As String, Optional ByVal isSingleRowDataError As Boolean = False, Optional ByVal isEmptyDataError As Boolean = False, Optional ByVal innerException As Exception = Nothing, Optional ByVal parameterText As String = Nothing)
            MyBase.New(message, isSingleRowDataError, isEmptyDataError, innerException, parameterText)
        End Sub
        ''' <summary>
        ''' CacheItem is not carried over, so it is Nothing on the copy, while message, flags, inner
        ''' exception and parameter text are copied.
        ''' </summary>
        Public Sub New(ByVal cacheItemException As CacheItemException)
            MyBase.New(cacheItemException.Message, cacheItemException.IsSingleRowDataError, cacheItemException.IsEmptyDataError, cacheItemException.InnerException, cacheItemException.ParameterText)
            UserErrorMessage = cacheItemException.UserErrorMessage
        End Sub
        ''' <summary>
        ''' InnerException and ParameterText are Nothing here and CacheItem is never set, so only
        ''' the messages and the two flags come from the result.
        ''' </summary>
        Public Sub New(ByVal customMethodResult As ICustomMethodResult)
            MyBase.New(customMethodResult.Message, customMethodResult.IsSingleRowDataError, customMethodResult.IsEmptyDataError, Nothing, Nothing)
            UserErrorMessage = customMethodResult.UserMessage
        End Sub
    End Class

    Public Class CacheItemException
        Inherits Exception

        Public Property CacheItem As DAL.Framework.CacheItem
        Public Property UserErrorMessage As String
        Public Property ParameterText As String
        Public Property IsSingleRowDataError As Boolean
        Public Property IsEmptyDataError As Boolean

        ''' <summary>
        ''' The single-row flag wins over the empty flag: with both True, Message and
        ''' UserErrorMessage come from the single-row pair, yet both flags are stored as True.
        ''' </summary>
        Public Sub New(ByVal cacheItem As DAL.Framework.CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False)
            MyBase.New(If(isSingleRowDataError, cacheItem.SingleRowDataErrorMessage, If(isEmptyDataError, cacheItem.EmptyDataErrorMessage, cacheItem.ExtendedErrorMessage)))
            If isSingleRowDataError Then
                UserErrorMessage = cacheItem.SingleRowUserDataErrorMessage(Nothing)
            ElseIf isEmptyDataError Then
                UserErrorMessage = cacheItem.EmptyUserDataErrorMessage(Nothing)
            Else
                UserErrorMessage = cacheItem.UserErrorMessage(Nothing)
            End If
            Me.CacheItem = cacheItem
            ParameterText = cacheItem.ParameterText
            Me.IsSingleRowDataError = isSingleRowDataError
            Me.IsEmptyDataError = isEmptyDataError
        End Sub
        ''' <summary>
        ''' UserErrorMessage equals the technical message until a caller overwrites it, and
        ''' CacheItem stays Nothing.
        ''' </summary>
        Public Sub New(ByVal message As String, Optional ByVal isSingleRowDataError As Boolean = False, Optional ByVal isEmptyDataError As Boolean = False, Optional ByVal innerException As Exception = Nothing, Optional ByVal parameterText As String = Nothing)
            MyBase.New(message, innerException)
            UserErrorMessage = message
            Me.ParameterText = parameterText
            Me.IsSingleRowDataError = isSingleRowDataError
            Me.IsEmptyDataError = isEmptyDataError
        End Sub
    End Class
End Namespace
