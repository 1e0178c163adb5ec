' Serves dispatch-order rows for one dispatch load through an in-memory cache placed in front of a
' stored procedure. API.Get first drops expired entries from CacheItemList and then reuses the
' newest entry whose DispatchLoadID matches. Only when nothing matches does it open a connection,
' run the procedure, cap the rows, store the result in the list and finalise it. CacheItem holds
' the load ID and turns it into the procedure's single parameter, and Fields names the result
' columns that callers read.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace Silos.DispatchOrder_ByDispatchLoadID
Public Class API
#Region "Variable Declarations"
    ''' <summary>
    ''' Set once at construction and used for every connection that Get opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region "VB Properties"
    ''' <summary>
    ''' Results cached for this procedure; Get takes entries out and puts them back while it purges
    ''' expired ones.
    ''' </summary>
    Friend Property CacheItemList() As BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String
#End Region

#Region "Translated Properties"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached entry has this ID, so both zero matches and
            ' duplicate IDs give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "DispatchOrder_ByDispatchLoadID"
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Returns either a cached entry or a freshly queried one; callers must check Success, because
    ''' a failed query is returned without being stored.
    ''' </summary>
    Public Function [Get](Optional ByVal DispatchLoadID As Nullable(Of Integer) = Nothing) As CacheItem
        Dim item As New CacheItem(DispatchLoadID)
        item.ProcName = "usp_GetDispatchOrder_ByDispatchLoadID"
        item.RootName = "DispatchOrder_ByDispatchLoadID"
        item.RootDisplayName = "DispatchOrder_ByDispatchLoadID"
        Dim username As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            ' Takes each entry off once and puts back only the unexpired ones, so expired results
            ' are gone before the lookup; the bound is the starting Count, so entries that are put
            ' back are not examined a second time.
            For i As Integer = 1 To CacheItemList.Count
                Dim existingItem As CacheItem = Nothing
                If CacheItemList.TryTake(existingItem) AndAlso existingItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(existingItem)
            Next

            ' Newest expiry first, so when several entries share the ID the most recently cached
            ' one wins; both branches accept only an ExactMatch on the ID, and a truncated entry
            ' is reused just like a full one.
            For Each existingItem In CacheItemList.OrderByDescending(Function(item2 As CacheItem) item2.ExpiryDateTime)
                If existingItem.IsMaxRows Then
                    If existingItem.DispatchLoadID.ExactMatch(DispatchLoadID) Then
                        item = existingItem
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    If existingItem.DispatchLoadID.ExactMatch(DispatchLoadID) Then
                        item = existingItem
                        Exit For
                    End If
                End If
            Next

            ' MasterData is still Nothing only when no cached entry matched, so this branch is the
            ' database path.
            If item.MasterData Is Nothing Then
                ' Clock ticks become the ID that CacheExists looks up.
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrder_ByDispatchLoadID)
                item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrder_ByDispatchLoadID)
                item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrder_ByDispatchLoadID)

                Dim dbConnection As New Connection
                Dim sqlDataAdapter As New SqlDataAdapter
                Dim dataTable As New DataTable
                Dim t As Long = Date.Now.Ticks
                ' Each read of SQLParameters builds new SqlParameter objects, so the list kept on
                ' the item and the one added to the command are separate; a SqlParameter can
                ' belong to only one command's collection.
                item.Parameters = item.SQLParameters
                Try
                    Dim hourGlassEventRaiser As APSV.ShowDALHourGlassDelegate = APSV.ShowDALHourGlass
                    If Not hourGlassEventRaiser Is Nothing Then hourGlassEventRaiser()

                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)

                    Dim dbCommand As New SqlCommand
                    dbCommand.Connection = dbConnection.Conn
                    dbCommand.CommandType = CommandType.StoredProcedure
                    dbCommand.CommandTimeout = item.QueryTimeout
                    dbCommand.CommandText = item.ProcName
                    dbCommand.Parameters.AddRange(item.SQLParameters.ToArray())

                    sqlDataAdapter.SelectCommand = dbCommand

                    dataTable.BeginLoadData()
                    sqlDataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
                    ' IsMaxRows is set so the handler below is told.
                    If dataTable.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        dataTable = dataTable.AsEnumerable().Take(item.MaxRows).CopyToDataTable()
                    End If
                    item.MasterData = dataTable

                    ' Reached only after a successful fill, so failed queries are never cached and
                    ' the next call queries again.
                    CacheItemList.Add(item)

                    item.Finalise(username, t, Nothing, Nothing, Nothing, False)
                Catch ex1 As SqlException
                    item.Finalise(username, t, Nothing, Nothing, ex1, False)
                Catch ex2 As Exception
                    item.Finalise(username, t, Nothing, ex2, Nothing, False)
                Finally
                    ' The connection and the adapter are released whether the query succeeded or
                    ' threw.
                    If Not dbConnection Is Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose()
                    sqlDataAdapter.Dispose()
                End Try
                ' A failed item goes back without max-rows handling.
                If Not item.Success Then Return item
            End If

            ' Also runs on a cache hit of a truncated entry, so the handler fires every time a
            ' capped result is returned.
            If item.IsMaxRows Then
                Dim maxRowsHandler As APSV.HandleDALIsMaxRowsDelegate = APSV.HandleDALIsMaxRows
                If Not maxRowsHandler Is Nothing Then maxRowsHandler(item)
            End If

            Return item

        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            Dim hourGlassEventRaiser As APSV.HideDALHourGlassDelegate = APSV.HideDALHourGlass
            If Not hourGlassEventRaiser Is Nothing Then hourGlassEventRaiser()
        End Try
    End Function
#End Region
End Class

#Region "Class CacheExpiry"
Public Class CacheExpiry
End Class
#End Region

#Region "Class CacheItem"
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Properties"
    Public Property DispatchLoadID As Nullable(Of Integer)
#End Region

#Region "Public Metadata Properties"
    ''' <summary>
    ''' Builds a new list on every read, holding one Int input parameter taken from DispatchLoadID.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                              ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID)
                          }
        End Get
    End Property
    ''' <summary>
    ''' A copy of SQLParameters, which again means freshly built parameter objects.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property
#End Region

#Region "Public Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal DispatchLoadID As Nullable(Of Integer))
        Me.DispatchLoadID = DispatchLoadID
    End Sub

#End Region

End Class
#End Region

#Region "Module Fields"
''' <summary>
''' Column names of the procedure's result set, used to read rows from MasterData.
''' </summary>
Public Module Fields
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public ISALLASSETSDISPATCHED As String = "ISALLASSETSDISPATCHED"
    Public ISSINGLE As String = "ISSINGLE"
    Public DISPATCHLOADID As String = "DISPATCHLOADID"
    Public DISPATCHORDERFULLNAME As String = "DISPATCHORDERFULLNAME"
End Module
#End Region
End Namespace
