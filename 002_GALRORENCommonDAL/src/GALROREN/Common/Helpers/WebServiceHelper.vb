' Builds the base address of the remote web service from the RemoteServer record and caches it for
' the life of the process. It also calls the service to expire its cache. GetRootURL must produce
' a URL before ExpireAllCache can issue its request. Outcomes travel back as JobHelperResult
' values rather than exceptions. WebServiceResult carries either a response body with its status
' and URI, or a critical error message.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports System.Net
Imports System.Net.Http

Namespace Global.GALROREN.Common.Helpers
  Public Class WebServiceHelper

#Region "Fields"

    ''' <summary>
    ''' Shared cache; once set it is never refreshed, so changes to the RemoteServer record need a
    ''' restart.
    ''' </summary>
    Private Shared _rootURL As String = Nothing

#End Region

#Region "Methods"

    Public Shared Function GetRootURL() As Structures.JobHelperResult
      If _rootURL Is Nothing Then
        Dim result = APSV.DataLayer.RemoteServer.Get(DAL.Constants.Enums.RemoteServer.WebService, Nothing)

        ' Neither failure path stores _rootURL, so the next call queries the database again.
        If Not result.Success Then Return New Structures.JobHelperResult(result, False, False, Nothing, Nothing)
        If Not result.IsSingleRow Then Return New Structures.JobHelperResult(result, True, False, Nothing, Nothing)

        Dim serverName = result.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.SERVERNAME)
        Dim loginPassword = result.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.LOGINPASSWORD)
        Dim isSecure = result.Data.Rows(0).Field(Of Boolean)(DAL.Silos.RemoteServer.Fields.ISSECURE)
        Dim port = result.Data.Rows(0).Field(Of Integer)(DAL.Silos.RemoteServer.Fields.PORT)

        _rootURL = $"http{If(isSecure, "s", "")}://{serverName}{If(port > 0 AndAlso port <> 80, ":" & port.ToString, "")}"

      End If

      Return New Structures.JobHelperResult(Nothing, _rootURL, False, Nothing, Nothing)

    End Function

    Public Shared Function ExpireAllCache() As Structures.JobHelperResult
      Dim errorMessageTemplate = "An error occurred while expiring Web Service Cache"
      Dim rootUrlResult = GetRootURL()
      ' Only a critical error stops here; the template is passed on as the message context.
      If rootUrlResult.IsCriticalError Then Return New Structures.JobHelperResult(rootUrlResult, errorMessageTemplate, Nothing)

      Try
        APSV.ShowProcessHourGlass?.Invoke()
        Using httpClient = New HttpClient
          httpClient.BaseAddress = New Uri(_rootURL)

          ' Blocking on .Result makes the call synchronous, and failures surface wrapped in an
          ' AggregateException, which is why the handler prefers InnerException.
          Dim response = httpClient.GetAsync("/ExpireAllCache").Result
          If Not response.IsSuccessStatusCode Then
            Return New Structures.JobHelperResult(response.ReasonPhrase, Nothing, False, Nothing, errorMessageTemplate)
          End If

        End Using
      Catch ex As Exception
        Return New Structures.JobHelperResult(If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message), Nothing, False, Nothing, errorMessageTemplate)
      Finally
        ' Runs on every exit, including the early Return inside Using, so the busy indicator is
        ' always cleared.
        APSV.HideProcessHourGlass?.Invoke()
      End Try

      ' A success result with no error message.
      Return New Structures.JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)

    End Function

#End Region

#Region "Structures"

    Public Structure WebServiceResult

#Region "Properties"

      Public Property Json As String
      Public Property HttpStatusCode As HttpStatusCode
      Public Property RequestUri As String
      Public Property CriticalErrorMessage As String

      Public ReadOnly Property IsCriticalError As Boolean
        Get
          ' Only the critical-error constructor sets this message, so the response constructor
          ' always yields False.
          Return CriticalErrorMessage IsNot Nothing
        End Get
      End Property

#End Region

#Region "Constructors"

      Public Sub New(json As String, httpStatusCode As HttpStatusCode, requestUri As String)
        Me.Json = json
        Me.HttpStatusCode = httpStatusCode
        Me.RequestUri = requestUri

      End Sub

      Public Sub New(criticalErrorMessage As String)
        Me.CriticalErrorMessage = criticalErrorMessage

      End Sub

#End Region

    End Structure

#End Region

  End Class

End Namespace
