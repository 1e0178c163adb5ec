' Serves the processed dispatch-order web list for a WebUID from an in-memory cache, and runs the
' stored procedure only when no live cached entry matches. API.Get is the single entry point. It
' checks the WebUID against web mode, resolves a username, purges expired entries and searches the
' cache. On a miss it queries the database, trims the rows to the configured limit and stores the
' result. CacheItem carries the WebUID and turns it into the procedure parameter, and Fields names
' the result columns. The cache list belongs to one API instance and is shared by every call made
' on it.
#Region "Auto-generated classes for Movement_DispatchOrderProcessedWebList"

#Region "API"

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.Movement_DispatchOrderProcessedWebList
    ''' <summary>
    ''' Movement_DispatchOrderProcessedWebList API Class
    ''' </summary>
    Public Class API

#Region "Private variables"

        ''' <summary>
        ''' Used for every database fetch and fixed at construction.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

#End Region


#Region "Public Properties"

        ''' <summary>
        ''' Collection of API type-specific cached data objects
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        ''' <summary>
        ''' Name of API type
        ''' </summary>
        Friend Property CacheName As String = "Movement_DispatchOrderProcessedWebList"

        ''' <summary>
        ''' Indexer function that can be used to test for a cache item's existence
        ''' </summary>
        ''' <param name="id">Cache item ID to that uniquely identifies the cache item to be checked for existence</param>
        ''' <value>Boolean, true indicates that a cache item exists</value>
        ''' <returns>Boolean</returns>
        ''' <remarks>Usage 'True = api.DocType.CacheExists(id)'</remarks>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Matches on CacheItemID, which Get sets from DateTime.Now.Ticks when it fetches
                ' an entry.
                Dim results = From item As CacheItem In Me.CacheItemList
                              Where item.CacheItemID = id
                              Select item
                ' Exactly one match is required, so both an absent id and an id held by two
                ' entries give False.
                Return results.Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Constructor takes parameters necessary for API data access
        ''' </summary>
        ''' <param name="appDbCredentials">Settings for connection to a database server</param>
        Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The Get function first attempts to return, from cache, a data object that was previously retrieved from the database. 
        '''  Otherwise it retrieves the data object from the database, and adds it to cache.
        ''' </summary>
        ''' <returns>CacheItem where Success=true and MasterData contains the data object if successful, else Success=false</returns>
        Public Function [Get](Optional ByVal WebUID As Integer? = Nothing) As CacheItem
            ' Starts as an empty item holding the requested WebUID. A cache hit replaces it with
            ' the cached instance, and a miss fills it and caches it.
            Dim result As New CacheItem(WebUID)
            result.ProcName = "usp_GetMovement_DispatchOrderProcessedWebList"
            result.RootName = "Movement_DispatchOrderProcessedWebList"
            result.RootDisplayName = "Movement_DispatchOrderProcessedWebList"
            Dim Username As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now
            Try

                ' In web mode a missing WebUID returns at once, before the cache is touched. The
                ' True passed to Finalise marks this quick exit.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then

                    ' Web client implementation of GALROREN cache service where WebUId is mandatory

                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True) ' quick exit
                    Return result

                End If

                If WebUID.HasValue Then

                    ' Code required to derive username from webUid:

                    Dim getUsernameResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    ' A failed user lookup returns its extended error message without searching
                    ' the cache or querying the database.
                    If Not getUsernameResult.Success Then
                        result.Finalise(Username, Nothing, getUsernameResult.ExtendedErrorMessage, Nothing, Nothing, False) ' quick exit
                        Return result
                    End If
                    ' The username comes from the first row of the lookup and is passed to every
                    ' later Finalise call.
                    Username = getUsernameResult.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                End If

                ' The following statement removes expired cache items
                For i As Integer = 1 To Me.CacheItemList.Count
                    ' VB evaluates the loop bound once, so each entry present at the start is
                    ' taken once. Live entries are re-added at the back and expired ones are
                    ' dropped. For example, three entries with one expired leave two, and an empty
                    ' list makes zero passes.
                    Dim item As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(item)
                Next

                ' Ordering by latest expiry first means the most recently cached entry wins when
                ' several share a WebUID. Both branches below select only on an exact WebUID
                ' match, so a max-rows entry is skipped unless it matches.
                For Each item In Me.CacheItemList.OrderByDescending(Function(ci As CacheItem) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        ' Return the first item irrespective of parameters - or none
                        If Not GeneralHelpers.ExactMatch(item.WebUID, WebUID) Then
                            Continue For
                        Else
                            ' The cached instance itself is returned, so callers share it with the
                            ' cache.
                            result = item
                            Exit For
                        End If
                    End If
                    If GeneralHelpers.ExactMatch(item.WebUID, WebUID) Then
                        result = item
                        Exit For
                    End If
                Next

                ' Entries enter the cache only after MasterData is set, so Nothing here means
                ' there was no hit.
                If result.MasterData Is Nothing Then

                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_DispatchOrderProcessedWebList)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_DispatchOrderProcessedWebList)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_DispatchOrderProcessedWebList)

                    Dim conn As New DAL.Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adp As New SqlDataAdapter
                    Dim table As New DataTable()
                    Dim start As Long = DateTime.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read. The list stored
                    ' on the item and the one added to the command below are therefore separate,
                    ' and a SqlParameter can belong to only one collection.
                    result.Parameters = result.SQLParameters


                    Try
                        APSV.ShowDALHourGlass?.Invoke()


                        ' A failed open is raised as an exception so that the general Catch
                        ' records it as a failed result.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else

                            cmd = New SqlCommand
                            cmd.Connection = conn.Conn
                            cmd.CommandType = CommandType.StoredProcedure
                            cmd.CommandTimeout = result.QueryTimeout
                            cmd.CommandText = result.ProcName
                            cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                            adp.SelectCommand = cmd
                            table.BeginLoadData()
                            adp.Fill(table)
                            table.EndLoadData()

                            Dim tableRowCount = table.Rows.Count
                            ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and
                            ' only the first 500 rows are kept. If MaxRows has no value the
                            ' comparison gives Nothing, which If treats as False, so no rows are
                            ' trimmed.
                            If tableRowCount > result.MaxRows Then
                                result.IsMaxRows = True
                                table = table.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable()
                            End If
                            result.MasterData = table

                            ' Only this success path adds to the cache, so a failed fetch is never
                            ' cached.
                            Me.CacheItemList.Add(result)
                            result.Finalise(Username, start, Nothing, Nothing, Nothing, False)
                        End If


                    Catch sqlEx As SqlException

                        result.Finalise(Username, start, Nothing, Nothing, sqlEx, False)

                    Catch ex As Exception

                        result.Finalise(Username, start, Nothing, ex, Nothing, False)

                    Finally

                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adp.Dispose()

                    End Try


                    ' Failed fetches return here, so the max-rows handler only sees loaded data.
                    If Not result.Success Then Return result

                End If

                ' This also runs for cache hits, so the handler is notified whenever a trimmed
                ' table is returned.
                If result.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(result)
                End If

                Return result

            Finally

                ' Runs on every exit, including the quick exits taken before the hourglass was
                ' shown.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

    ''' <summary>
    ''' WebUID is both the key that Get matches in the cache and the procedure's only parameter.
    ''' </summary>
    Public Class CacheItem : Inherits DAL.Framework.CacheItem

#Region "Fields"

        Public Property WebUID As Integer?

#End Region

#Region "Properties"
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new list is built on each read, and a null WebUID is passed to CreateParameter
                ' as it is.
                Return New List(Of SqlParameter) From
                    {DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, Me.WebUID)}
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(Me.SQLParameters)
                Return result
            End Get
        End Property

#End Region


#Region "Constructors"

        Public Sub New()
            MyBase.New()

        End Sub
        Public Sub New(ByVal WebUID As Integer?)
            MyBase.New()
            Me.WebUID = WebUID


        End Sub

#End Region

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Column names of the procedure's result set, for reading MasterData rows.
    ''' </summary>
    Public Module Fields

        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public MOVEMENTID As String = "MOVEMENTID"
        Public WEBUID As String = "WEBUID"

    End Module

End Namespace

#End Region

#End Region
