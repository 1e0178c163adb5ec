' Serves repatriated-asset decision rows per client from an in-memory cache, and queries the
' stored procedure only when no live cached entry fits. Each Get call first drops expired entries
' from the shared CacheItemList. It then looks for a surviving entry with the same ClientID, and
' otherwise fills a new CacheItem from the database and adds it to that list. The CacheItem holds
' both the lookup key and the SQL parameters built from it, so the key that is matched and the
' parameters that are sent come from one place. Fields holds the column names for reading the
' returned rows.
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.RepatAssetDecision

Public Class API
    
    ''' <summary>
    ''' Connection details for every load; each cache miss in Get opens its own connection with
    ''' them.
    ''' </summary>
    Private ReadOnly _appDbCredentials As  GALROREN.Common.DAL.Framework.AppDBCredentials
    
    ''' <summary>
    ''' Holds every cached result of this instance; entries leave it only through the expiry sweep
    ''' at the start of Get.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RepatAssetDecision"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry carries the ID; no match and several matches
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property    
        
    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    
    Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem
            Dim FoundCacheItem As CacheItem = New CacheItem(ClientID)
            FoundCacheItem.ProcName = "usp_GetRepatAssetDecision"
            FoundCacheItem.RootName = "RepatAssetDecision"
            FoundCacheItem.RootDisplayName = "RepatAssetDecision"
            'get existing item
            Dim ErrorMsg As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                'remove expired items
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once, so each entry present at the start is taken
                    ' once: TryTake removes from the front of the default queue and survivors are
                    ' added back at the end. For example, three entries with one expired leave
                    ' two. An empty list skips the loop.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next
                'check for max rows
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime) 
                    ' Truncated or not, an entry is taken only when its ClientID matches; because
                    ' the list is ordered by ExpiryDateTime descending, the entry that expires
                    ' last wins when several match.
                    If item.IsMaxRows Then 
                        If GeneralHelpers.ExactMatch(item.ClientID,ClientID)  Then
                            FoundCacheItem = item
                            Exit For
                        End If 
                    Else
                        If GeneralHelpers.ExactMatch(item.ClientID,ClientID)  Then
                            FoundCacheItem = item
                            Exit For
                        End If
                    End If
                Next
                'load cache of needed
                If FoundCacheItem.MasterData Is Nothing Then
                    ' Reached on a miss, when FoundCacheItem is still the fresh item built at the
                    ' top of Get. Its ID is the current tick count, which CacheExists later
                    ' searches for, and its timeout, expiry minutes and row cap come from
                    ' per-procedure settings.
                    FoundCacheItem.CacheItemID = DateTime.Now.Ticks
                    FoundCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetRepatAssetDecision)
                    FoundCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetRepatAssetDecision)
                    FoundCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetRepatAssetDecision)
                    Dim dbConn As New GALROREN.Common.DAL.Framework.Connection()
                    Dim cmd As SqlCommand
                    Dim adapter As SqlDataAdapter = New SqlDataAdapter()
                    Dim table As New DataTable()
                    Dim startTime As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new list on each read, so Parameters and the command
                    ' get separate SqlParameter objects; one SqlParameter cannot belong to two
                    ' command collections.
                    FoundCacheItem.Parameters = FoundCacheItem.SQLParameters
                    Try
                        ' Shown here and hidden in the outer Finally, so the hourglass is cleared
                        ' on every exit, including cache hits and early failure returns.
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception that carries the connection error, so
                        ' it reaches the general catch and Finalise like any other failure.
                        If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(dbConn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {
                            .Connection = dbConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = FoundCacheItem.QueryTimeout,
                            .CommandText = FoundCacheItem.ProcName
                            }
                        cmd.Parameters.AddRange(FoundCacheItem.SQLParameters().ToArray)
                        adapter.SelectCommand = cmd
                        table.BeginLoadData()
                        adapter.Fill(table)
                        table.EndLoadData()
                        ' A null MaxRows makes this comparison Nothing, which If treats as False,
                        ' so no cap applies. Example: with MaxRows 500 and 620 rows returned,
                        ' IsMaxRows is set and the first 500 rows are kept.
                        If table.Rows.Count > FoundCacheItem.MaxRows Then 
                            FoundCacheItem.IsMaxRows = True
                            table = table.AsEnumerable().Take(FoundCacheItem.MaxRows.Value).CopyToDataTable()
                        End If
                        FoundCacheItem.MasterData = table
                        ' Only a load that gets this far is cached; an earlier exception leaves
                        ' the list unchanged, so the next call runs the query again.
                        CacheItemList.Add(FoundCacheItem)
                        FoundCacheItem.Finalise(ErrorMsg,startTime,Nothing,Nothing,Nothing,False)
                    Catch ex As SqlException
                        ' SQL errors and other errors go to different Finalise arguments; Success
                        ' afterwards decides whether Get returns early.
                        FoundCacheItem.Finalise(ErrorMsg,startTime,Nothing,Nothing,ex,False)
                    Catch ex As Exception
                        FoundCacheItem.Finalise(ErrorMsg,startTime,Nothing,ex,Nothing,False)
                    Finally
                        dbConn.CloseConn()
                        dbConn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed load returns here without raising the max-rows handler, and the
                    ' outer Finally still hides the hourglass.
                    If Not FoundCacheItem.Success Then Return FoundCacheItem
                End If 
                ' Raised each time a truncated entry is returned, cache hits included, and not
                ' only when it is first loaded.
                If FoundCacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(FoundCacheItem)
                End If
                Return FoundCacheItem 
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
    End Function

End Class

Public Class CacheExpiry

End Class
    
Public Class CacheItem
    Inherits  GALROREN.Common.DAL.Framework.CacheItem
    Public Property ClientID As Integer? = Nothing
    ''' <summary>
    ''' Built anew from the current ClientID on each read, which is the single parameter the
    ''' procedure receives.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            Return parameters
        End Get
    End Property
    ''' <summary>
    ''' A new list filled from a fresh SQLParameters call, so callers can change it without
    ''' affecting the other lists.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters())       
            Return parameters
        End Get
    End Property
    
    Public Sub New()
        MyBase.New
    End Sub    
        
    ''' <summary>
    ''' Sets the key that Get compares with cached entries and sends as the procedure parameter.
    ''' </summary>
    Public Sub New(ClientID As Integer?)
        MyBase.New
        Me.ClientID = ClientID
        
    End Sub    
    

End Class

''' <summary>
''' Column names expected in the procedure's result rows, for reading MasterData.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public ISTRANSFER As String = "ISTRANSFER"
    Public REPATASSETDECISIONID As String = "REPATASSETDECISIONID"
    Public REPATASSETDECISIONNAME As String = "REPATASSETDECISIONNAME"
End Module
End Namespace
