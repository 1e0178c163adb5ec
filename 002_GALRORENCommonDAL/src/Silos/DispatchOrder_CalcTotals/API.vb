' Runs a stored procedure that processes one dispatch order, with optional per-user permission
' checks first. Execute builds the two input parameters. When a web user ID is given, it resolves
' the user name and requires full-access role security before touching the database; on the web
' without that ID it stops at once. Messages the server sends during execution are gathered
' through Proc_InfoMessage into _infoMessage and returned on the ProcResult, and related caches
' are expired whatever the outcome.
Imports System.Text
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.DBUser_DALSecurity.Fields
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants

Namespace Silos.DispatchOrder_CalcTotals
Public Class API
#Region "Variable Declarations"
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced by a new builder on each Execute call and attached to that call's result at the
    ''' end.
    ''' </summary>
    Private _infoMessage As StringBuilder
#End Region

#Region "VB Properties"
    Friend Property CacheItemList() As BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName() As String
#End Region

#Region "Translated Properties"
    ''' <summary>
    ''' True only when exactly one cached entry carries the ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "DispatchOrder_CalcTotals"
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' WebUID is never sent to the procedure; it serves only the user lookup and the permission
    ''' check.
    ''' </summary>
    Public Function Execute(Optional ByVal DispatchOrderID As Nullable(Of Integer) = Nothing, Optional ByVal IsUpdated As Boolean = False, Optional ByVal WebUID As Nullable(Of Integer) = Nothing) As ProcResult
        Dim ParamList As New List(Of SqlParameter)
        Dim UserName As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            ParamList.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
            ParamList.Add(ParameterHelper.CreateParameter("IsUpdated", SqlDbType.Bit, ParameterDirection.Input, IsUpdated))

            Dim procResult As New ProcResult With {
                .ProcName = "usp_ProcessDispatchOrder_CalcTotals",
                .RootName = "DispatchOrder_CalcTotals",
                .Parameters = ParamList,
                .ProcType = Enums.ProcType.PROCESS
            }

            ' Web calls must identify the user, so without WebUID this returns before any database
            ' work or hourglass display.
            If APSV.IsWeb AndAlso WebUID Is Nothing Then
                procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return procResult
            ElseIf Not WebUID Is Nothing Then
                Dim result As CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not result.Success Then
                    procResult.Finalise(UserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                End If

                ' Reads the first row, so a successful lookup is expected to return at least one
                ' row.
                UserName = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                result = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, result.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not result.Success Then
                    procResult.Finalise(UserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                ElseIf result.Data.IsEmpty() Then
                    procResult.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return procResult
                End If
            End If

            Dim hourGlassEventRaiser As APSV.ShowDALHourGlassDelegate = APSV.ShowDALHourGlass
            If Not hourGlassEventRaiser Is Nothing Then hourGlassEventRaiser()
            Dim dbConnection As New Connection
            Dim command As New SqlCommand
            Dim t As Long = Date.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)
                command.Connection = dbConnection.Conn
                command.CommandType = CommandType.StoredProcedure
                command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessDispatchOrder_CalcTotals)
                command.CommandText = procResult.ProcName
                command.Parameters.AddRange(ParamList.ToArray())
                ' Informational messages the server raises while the procedure runs reach
                ' Proc_InfoMessage through this handler.
                AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                command.ExecuteNonQuery()
                ' Runs only after the procedure finished without throwing, and only outside the
                ' web.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16439)
                procResult.Finalise(UserName, t, Nothing, Nothing, Nothing, False)
            Catch ex1 As SqlException
                procResult.Finalise(UserName, t, Nothing, Nothing, ex1, False)
            Catch ex2 As Exception
                procResult.Finalise(UserName, t, Nothing, ex2, Nothing, False)
            Finally
                ' Set in Finally so that messages raised before a failure are still returned to
                ' the caller.
                procResult.Information = _infoMessage
                ' Detached so that later messages on that connection object are not appended to
                ' this builder.
                If Not command.Connection Is Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs after failures as well as successes.
                CacheExpiry.ExpireProcessRelatedCache()
                If Not dbConnection Is Nothing Then dbConnection.CloseConn()
                dbConnection.Dispose()
            End Try
            Return procResult

        Finally
            ' Runs on every exit, including the early permission returns where the hourglass was
            ' never shown.
            Dim hourGlassEventRaiser As APSV.HideDALHourGlassDelegate = APSV.HideDALHourGlass
            If Not hourGlassEventRaiser Is Nothing Then hourGlassEventRaiser()
        End Try
    End Function

    ''' <summary>
    ''' Adds one line per server message to the builder of the current call.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
