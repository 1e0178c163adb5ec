' Runs one stored procedure that processes a DBUser admin password reset request and returns the
' outcome as a ProcResult. Execute builds the three input parameters and opens a connection with
' the credentials given at construction. While the command runs, Proc_InfoMessage collects server
' info messages into _infoMessage. Success or failure is recorded through Finalise; afterwards
' process-related cache is expired and the connection closed. The hourglass callbacks bracket the
' whole call.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUser_AdminPasswordResetRequest
Public Class API

#Region "Properties"
#Region "Private Fields"

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

#End Region
#Region "Friend Fields"

    Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "DBUser_AdminPasswordResetRequest"

#End Region
#End Region

    ''' <summary>
    ''' True only when exactly one item in CacheItemList has the given id; no match or duplicate ids
    ''' both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional DBUserID As Integer? = Nothing,
                             Optional IsMissingLogin As Boolean = False,
                             Optional WebUID As Integer? = Nothing) As ProcResult

        Dim ProcParams As List(Of SqlParameter) = New List(Of SqlParameter)()
        Dim FileName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ProcParams.Add(ParameterHelper.CreateParameter("DBUserID", Data.SqlDbType.Int, Data.ParameterDirection.Input, DBUserID))
            ProcParams.Add(ParameterHelper.CreateParameter("IsMissingLogin", Data.SqlDbType.Bit, Data.ParameterDirection.Input, IsMissingLogin))
            ProcParams.Add(ParameterHelper.CreateParameter("WebUID", Data.SqlDbType.Int, Data.ParameterDirection.Input, WebUID))

            Dim ReturnObject As ProcResult = New ProcResult With {
                .ProcName = "usp_Permissions_ProcessDBUser_AdminPasswordResetRequest",
                .RootName = "DBUser_AdminPasswordResetRequest",
                .Parameters = ProcParams,
                .ProcType = Enums.ProcType.PROCESS
            }

            APSV.ShowDALHourGlass?.Invoke()

            Dim oConn As Connection = New Connection()
            Dim oCmd As SqlCommand = New SqlCommand()

            Dim ExecutionStart As Long = DateTime.Now.Ticks

            ' Replaced on each call, so the messages attached to the result come only from this
            ' execution; Proc_InfoMessage appends to whichever builder is current.
            _infoMessage = New StringBuilder
            Try
                ' A failed open is raised as an exception so that the generic Catch below records
                ' the connection error in the result instead of letting it escape.
                If Not (oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then Throw New Exception(oConn.ConnectionError)

                oCmd.Connection = oConn.Conn
                oCmd.CommandType = CommandType.StoredProcedure
                ' The timeout is looked up per procedure from the data layer instead of using the
                ' SqlCommand default.
                oCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_ProcessDBUser_AdminPasswordResetRequest)
                oCmd.CommandText = ReturnObject.ProcName
                oCmd.Parameters.AddRange(ProcParams.ToArray())

                AddHandler oCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                oCmd.ExecuteNonQuery()

                ' The web cache expiry entry is saved only when not running in web mode.
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(22068)
                End If

                ReturnObject.Finalise(FileName, ExecutionStart, Nothing, Nothing, Nothing, False)

            Catch sqlex As SqlException
                ' SQL errors and other errors are passed in different argument positions of
                ' Finalise, so the result can tell the two kinds apart.
                ReturnObject.Finalise(FileName, ExecutionStart, Nothing, Nothing, sqlex, False)
            Catch ex As Exception
                ReturnObject.Finalise(FileName, ExecutionStart, Nothing, ex, Nothing, False)
            Finally
                ReturnObject.Information = _infoMessage
                If oCmd.Connection IsNot Nothing Then
                    RemoveHandler oCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs in Finally, so related cache is expired whether the procedure succeeded or
                ' failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If oConn IsNot Nothing Then
                    oConn.CloseConn()
                End If

                oConn.Dispose()
            End Try

            Return ReturnObject

        Finally
            ' Exceptions raised before the inner Try, such as while building parameters, are not
            ' turned into a ProcResult and propagate to the caller, but this still hides the
            ' hourglass.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
