' Extends the job result type with a check that sorts failed e-mail sends into permanent failures
' by matching the critical error text against fixed mail server phrases. Every constructor passes
' its arguments unchanged to the matching JobHelperResult constructor, so the error and
' information fields are built exactly as the base type builds them.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Structures


Namespace Global.GALROREN.Common.Helpers
Public Class EmailHelperResult

    Inherits JobHelperResult

    ''' <summary>
    ''' True when CriticalErrorMessage, tested through ContainsIgnoringCase, holds any of the four
    ''' phrases below, such as an unrouteable address or a blacklisted recipient; any other text
    ''' gives False. To treat another server reply as permanent, add an ElseIf branch before the
    ''' Else.
    ''' </summary>
    Public ReadOnly Property IsPermanentError As Boolean

        Get

            If ContainsIgnoringCase(CriticalErrorMessage, "Unrouteable address") Then
                Return True

            ElseIf ContainsIgnoringCase(CriticalErrorMessage, "No such domain at this location") Then
                Return True

            ElseIf ContainsIgnoringCase(CriticalErrorMessage, "single label domains not accepted") Then
                Return True

            ElseIf ContainsIgnoringCase(CriticalErrorMessage, "This recipient has been blacklisted") Then
                Return True

            Else
                Return False

            End If

        End Get

    End Property

#Region " Contructors "

    ''' <summary>
    ''' In Visual Basic a Boolean parameter defaulting to Nothing means False, so returnResult is
    ''' False unless given.
    ''' </summary>
    Public Sub New(Optional criticalErrorMessage As String = Nothing, Optional information As String = Nothing, Optional returnResult As Boolean = Nothing, Optional returnValue As Integer? = Nothing, Optional customErrorPrefix As String = Nothing)

        MyBase.New(criticalErrorMessage, information, returnResult, returnValue, customErrorPrefix)

    End Sub

    Public Sub New(cacheItem As DAL.Framework.CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional customErrorPrefix As String = Nothing)

        MyBase.New(cacheItem, isSingleRowDataError, isEmptyDataError, customErrorPrefix)

    End Sub


    Public Sub New(procResult As DAL.Framework.ProcResult, Optional customErrorPrefix As String = Nothing, Optional customValidationPrefix As String = Nothing)

        MyBase.New(procResult, customErrorPrefix, customValidationPrefix)

    End Sub

    Public Sub New(jobHelperResult As JobHelperResult, customErrorPrefix As String)

        MyBase.New(jobHelperResult, customErrorPrefix)

    End Sub

#End Region

End Class
End Namespace
