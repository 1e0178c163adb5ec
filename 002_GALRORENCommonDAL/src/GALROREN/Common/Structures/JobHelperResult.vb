' Holds the outcome of a job step: an error message with user-facing and extended variants, an
' optional Boolean and Integer return, and informational text. A result is an error exactly when
' CriticalErrorMessage is non-empty, so the parameterless constructor yields success. The other
' constructors copy the error text from a CacheItem, a ProcResult, another JobHelperResult or an
' Exception. In the message, copy and exception constructors, a prefix is joined to the user
' message with a colon and a blank line.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Structures
Public Class JobHelperResult

#Region "Properties"

    Public Property CriticalErrorMessage As String
    Public Property UserErrorMessage As String
    Public Property ExtendedErrorMessage As String
    Public Property ReturnResult As Boolean
    Public Property ReturnValue As Integer?
    Public Property Information As String

#End Region

#Region "Derived Properties"

    Public ReadOnly Property IsCriticalError As Boolean
        Get
            ' An empty string counts as no error, the same as Nothing.
            Return Not String.IsNullOrEmpty(CriticalErrorMessage)
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Example: criticalErrorMessage x with prefix Backup gives a UserErrorMessage of Backup:, then
    ''' a blank line, then x; ExtendedErrorMessage copies the user message here.
    ''' </summary>
    Public Sub New(Optional criticalErrorMessage As String = Nothing, Optional information As String = Nothing, Optional returnResult As Boolean = False, Optional returnValue As Integer? = Nothing, Optional customErrorPrefix As String = Nothing)
        Me.CriticalErrorMessage = criticalErrorMessage
        Me.Information = information
        Me.ReturnResult = returnResult
        Me.ReturnValue = returnValue
        If customErrorPrefix IsNot Nothing Then
            UserErrorMessage = $"{customErrorPrefix}:{vbCrLf}{vbCrLf}{criticalErrorMessage}"
        Else
            UserErrorMessage = Me.CriticalErrorMessage
        End If
        ExtendedErrorMessage = UserErrorMessage

    End Sub

    Public Sub New(cacheItem As CacheItem, _
                   Optional isSingleRowDataError As Boolean = False, _
                   Optional isEmptyDataError As Boolean = False, _
                   Optional customErrorPrefix As String = Nothing, _
                   Optional information As String = Nothing)

        ' The single-row flag takes priority over the empty-data flag, and with neither set the
        ' cache item's extended message is used. ExtendedErrorMessage then equals the unprefixed
        ' critical text, unlike in the first constructor.
        If isSingleRowDataError Then
            CriticalErrorMessage = cacheItem.SingleRowDataErrorMessage
            UserErrorMessage = cacheItem.SingleRowUserDataErrorMessage(customErrorPrefix)
        ElseIf isEmptyDataError Then
            CriticalErrorMessage = cacheItem.EmptyDataErrorMessage
            UserErrorMessage = cacheItem.EmptyUserDataErrorMessage(customErrorPrefix)
        Else
            CriticalErrorMessage = cacheItem.ExtendedErrorMessage
            UserErrorMessage = cacheItem.UserErrorMessage(customErrorPrefix)
        End If
        ExtendedErrorMessage = CriticalErrorMessage
        Me.Information = information

    End Sub

    Public Sub New(procResult As ProcResult, _
                   Optional customErrorPrefix As String = Nothing, _
                   Optional customValidationPrefix As String = Nothing, _
                   Optional information As String = Nothing)
        ' The result is critical only when the ProcResult's ErrorMessage is non-empty.
        CriticalErrorMessage = procResult.ErrorMessage
        ExtendedErrorMessage = CriticalErrorMessage
        UserErrorMessage = procResult.UserErrorMessage(customErrorPrefix, customValidationPrefix)
        Me.Information = information
    End Sub

    Public Sub New(jobHelperResult As JobHelperResult, _
                   Optional customErrorPrefix As String = Nothing, _
                   Optional information As String = Nothing)
        ' Prefixing rebuilds the user message from the source's critical message, so any prefix
        ' already on the source's UserErrorMessage is not carried over.
        CriticalErrorMessage = jobHelperResult.CriticalErrorMessage
        Me.Information = jobHelperResult.Information
        ReturnResult = jobHelperResult.ReturnResult
        ReturnValue = jobHelperResult.ReturnValue
        If customErrorPrefix IsNot Nothing Then
            UserErrorMessage = $"{customErrorPrefix}:{vbCrLf}{vbCrLf}{CriticalErrorMessage}"
        Else
            UserErrorMessage = CriticalErrorMessage
        End If
        ExtendedErrorMessage = UserErrorMessage
        ' A supplied information argument overrides the copied value; otherwise the source's
        ' Information is kept.
        Me.Information = If(information, jobHelperResult.Information)
    End Sub

    Public Sub New(ex As Exception, customErrorPrefix As String, Optional information As String = Nothing)
        CriticalErrorMessage = ex.Message
        ' The stack trace is appended after a blank line when present. The prefix is always added,
        ' so a Nothing prefix leaves the user message starting with a colon.
        If ex.StackTrace IsNot Nothing Then CriticalErrorMessage += $"{vbCrLf}{vbCrLf}{ex.StackTrace}"
        UserErrorMessage = $"{customErrorPrefix}:{vbCrLf}{vbCrLf}{CriticalErrorMessage}"
        ExtendedErrorMessage = UserErrorMessage
        Me.Information = information
    End Sub

#End Region

End Class
End Namespace
