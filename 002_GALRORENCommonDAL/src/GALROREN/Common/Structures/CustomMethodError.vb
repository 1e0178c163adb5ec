' General-purpose error result for ICustomMethodResult, built from plain text, job results, a
' cache item, a ProcResult or an exception. Every constructor sets HasError and fills Message and
' UserMessage. The cache item, ProcResult and Exception constructors also write a log entry
' through GeneralHelpers.LogError, using the caller-info attributes to name the source as screen
' and member. Only the cache item constructor sets IsScreenDataException, and Success,
' IsValidation and the two data flags are never set, so they stay False.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Jobs.Models

Namespace Global.GALROREN.Common.Structures
    Public Class CustomMethodError
        Implements ICustomMethodResult
        Private _Message As String
        Private _UserMessage As String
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
        ''' Tests only Message, so a job result with a Nothing JobErrorMessage reports False here
        ''' even though UserMessage holds the formatted text.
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
        ''' The same text serves as both the technical and the user message, and nothing is logged.
        ''' </summary>
        Public Sub New(ByVal message As String)
            _HasError = True
            _Message = message
            _UserMessage = message
        End Sub
        Public Sub New(ByVal jobHelperResult As JobHelperResult)
            _HasError = True
            _Message = jobHelperResult.CriticalErrorMessage
            ' If with two operands falls back to CriticalErrorMessage when UserErrorMessage is
            ' Nothing.
            _UserMessage = If(jobHelperResult.UserErrorMessage, jobHelperResult.CriticalErrorMessage)
        End Sub
        Public Sub New(ByVal jobExecutionResult As JobExecutionResult)
            _HasError = True
            _Message = jobExecutionResult.JobErrorMessage
            ' For JobErrorMessage "Timeout" this gives "An error occurred while executing the
            ' local job:", two line breaks, then "Timeout", while Message keeps the bare text.
            _UserMessage = String.Format("{0} executing the local job:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, jobExecutionResult.JobErrorMessage)
        End Sub

        Public Sub New(ByVal cacheItem As DAL.Framework.CacheItem, <System.Runtime.CompilerServices.CallerFilePath> Optional ByVal filePath As String = Nothing, <System.Runtime.CompilerServices.CallerMemberName> Optional ByVal methodName As String = Nothing)
            _HasError = True
            _Message = cacheItem.ExtendedErrorMessage
            _UserMessage = cacheItem.UserErrorMessage(Nothing)
            ' Only this constructor marks the result as a screen data exception, and it logs as
            ' ScreenCacheItemError.
            _IsScreenDataException = True

            Helpers.GeneralHelpers.LogError($"{Helpers.GeneralHelpers.GetScreenNameFromFilePath(filePath)} - {methodName}", DAL.Constants.Enums.ErrorType.ScreenCacheItemError, _UserMessage, Message, Nothing, Nothing, Nothing, Nothing, Nothing, cacheItem.ParameterText, Nothing, Nothing, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal procResult As DAL.Framework.ProcResult, <System.Runtime.CompilerServices.CallerFilePath> Optional ByVal filePath As String = Nothing, <System.Runtime.CompilerServices.CallerMemberName> Optional ByVal methodName As String = Nothing)
            _HasError = True
            _Message = procResult.ExtendedErrorMessage
            _UserMessage = procResult.UserErrorMessage(Nothing, Nothing)
            ' Validation failures are returned as errors but not logged. IsValidation is not taken
            ' from the ProcResult and stays False.
            If procResult.IsNotValidation Then
                Helpers.GeneralHelpers.LogError($"{Helpers.GeneralHelpers.GetScreenNameFromFilePath(filePath)} - {methodName}", DAL.Constants.Enums.ErrorType.ScreenProcResultError, _UserMessage, Message, Nothing, Nothing, Nothing, Nothing, Nothing, procResult.ParameterText, Nothing, Nothing, Nothing, Nothing)
            End If
        End Sub

        Public Sub New(ByVal ex As Exception, Optional ByVal customErrorPrefix As String = Nothing, Optional ByVal userErrorMessage As String = Nothing, <System.Runtime.CompilerServices.CallerFilePath> Optional ByVal filePath As String = Nothing, <System.Runtime.CompilerServices.CallerMemberName> Optional ByVal methodName As String = Nothing)
            _HasError = True
            _Message = ex.Message
            ' With prefix "Save" and ex.Message "timeout", Message becomes "Save: timeout"; with
            ' no prefix it is the exception text unchanged.
            If customErrorPrefix IsNot Nothing Then
                _Message = String.Format("{0}: {1}", customErrorPrefix, Message)
            End If
            ' Without userErrorMessage, the user sees the prefixed technical text.
            _UserMessage = If(userErrorMessage, Message)
            ' Unlike the other logging constructors, this passes the exception object itself and
            ' no parameter text, and it logs under ScreenProcResultError.
            Helpers.GeneralHelpers.LogError($"{Helpers.GeneralHelpers.GetScreenNameFromFilePath(filePath)} - {methodName}", DAL.Constants.Enums.ErrorType.ScreenProcResultError, _UserMessage, Message, Nothing, ex, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Sub
    End Class
End Namespace
