' Sends GET requests to a web site whose address is built from a remote-server record in the
' database, and reports the outcome as a JobHelperResult. GetResult calls GetBaseAddress before
' every request, so the record is re-read each time and the cached address in the shared field is
' refreshed. Errors come back as a message in the result rather than as exceptions. ExpireAllCache
' is a fixed call to the base/ExpireAllCache route.
Imports GALROREN.Common.DAL
Imports System.Net.Http

Namespace Global.GALROREN.Common.Helpers

    Public Class WebHelper

#Region "Private Variables"

        ''' <summary>
        ''' Stays Nothing until GetBaseAddress succeeds once; a failed lookup leaves any earlier
        ''' value in place.
        ''' </summary>
        Private Shared _baseAddress As String

#End Region

#Region "Public Properties"

        Public Shared ReadOnly Property BaseAddress As String
            Get
                ' A failed lookup's error result is discarded here, so the getter can return
                ' Nothing.
                If _baseAddress Is Nothing Then
                    GetBaseAddress()
                End If
                Return _baseAddress
            End Get
        End Property

#End Region

#Region "Public Procedures"

        Public Shared Function ExpireAllCache() As Structures.JobHelperResult
            Return GetResult("base", "ExpireAllCache")
        End Function

        Public Shared Function GetResult(controller As String, action As String) As Structures.JobHelperResult
            Dim result = GetBaseAddress()

            If result.IsCriticalError Then
                Return result
            End If

            Try
                Using client = New HttpClient()
                    client.BaseAddress = New Uri(_baseAddress)

                    ' Result blocks the calling thread until the response arrives; a failed
                    ' request surfaces as an exception caught below.
                    Dim response As HttpResponseMessage = client.GetAsync($"{controller}/{action}").Result

                    If Not response.IsSuccessStatusCode Then
                        ' Non-success statuses report the reason phrase, not the numeric status
                        ' code.
                        Return New Structures.JobHelperResult(response.ReasonPhrase, Nothing, False, Nothing, Nothing)
                    End If
                End Using

            Catch ex As Exception
                Return New Structures.JobHelperResult(ex.Message, Nothing, False, Nothing, Nothing)
            End Try

            ' A Nothing error message is what marks success.
            Return New Structures.JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)
        End Function

#End Region

#Region "Private Procedures"

        Private Shared Function GetBaseAddress() As Structures.JobHelperResult

            Try
                Dim cache = RENNONOR.DataLayer.RemoteServer.Get(DAL.Constants.Enums.RemoteServer.WebSite, Nothing)
                If Not cache.Success Then
                    ' Data-layer failures pass on its extended error message.
                    Return New Structures.JobHelperResult(cache.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
                End If

                If Not cache.IsSingleRow Then
                    Return New Structures.JobHelperResult("The Web Remote Server record could not be found", Nothing, False, Nothing, Nothing)
                End If

                Dim serverName = cache.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.SERVERNAME)
                Dim isSecure = cache.Data.Rows(0).Field(Of Boolean)(DAL.Silos.RemoteServer.Fields.ISSECURE)
                Dim port = cache.Data.Rows(0).Field(Of Int32)(DAL.Silos.RemoteServer.Fields.PORT)

                _baseAddress = $"http{If(isSecure, "s", "")}://{serverName}{If(port > 0 AndAlso port <> 80, $":{port}", "")}"

            Catch ex As Exception
                Return New Structures.JobHelperResult(ex.Message, Nothing, False, Nothing, Nothing)
            End Try

            Return New Structures.JobHelperResult(criticalErrorMessage:=Nothing, Nothing, False, Nothing, Nothing)
        End Function

#End Region

    End Class

End Namespace
