' Fetches the deployment configuration table through a stored procedure and caches it in memory so
' that later calls can reuse it until it expires. Get first handles web callers: without a user ID
' it returns an empty, finalised item at once, and with one it resolves the user's composite name.
' It then drops expired entries from CacheItemList and reuses the entry with the latest expiry. If
' there is no such entry, it queries the database, trims the rows to the configured maximum and
' caches the result. Every outcome, including errors, is carried back inside the returned
' CacheItem through Finalise.
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos.DBUser_DALSecurity
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.Config_Deployment
    Public Class API

        ''' <summary>
        ''' Supplies server, database and login for each database load; it is only used when no
        ''' cached data is available.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared cache for this silo; BlockingCollection lets concurrent callers take and re-add
        ''' items without extra locking.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_Deployment"

        ''' <summary>
        ''' True only when exactly one cached item carries this ID; IDs are tick values assigned
        ''' when an item is loaded.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function [Get](Optional WebUID As Integer? = Nothing) As CacheItem

            Dim CacheItem = New CacheItem With {.ProcName = "usp_System_GetConfig_Deployment", .RootName = "Config_Deployment", .RootDisplayName = "Config_Deployment"}

            Dim CompositeUserName As String = Nothing

            Try

                ' A web caller without WebUID gets an item finalised with no data and the last
                ' flag True, bypassing both the cache and the database.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return CacheItem
                End If

                If WebUID.HasValue Then
                    Dim [Result] = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    ' A failed user lookup returns the lookup's error message; on success the user
                    ' is read from row 0.
                    If Not [Result].Success Then
                        CacheItem.Finalise(CompositeUserName, Nothing, [Result].ExtendedErrorMessage, Nothing, Nothing, False)
                        Return CacheItem
                    End If
                    CompositeUserName = [Result].Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' The loop runs once per item counted at the start; each item is taken and
                ' re-added only if it has not expired, e.g. three items with one expired leave
                ' two.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Only the first item in descending-expiry order is used; if the list is empty,
                ' CacheItem stays the item built above.
                For Each item In (From subitem In CacheItemList Order By subitem.ExpiryDateTime Descending)
                    CacheItem = item
                    Exit For
                Next

                ' A cached item already holds MasterData, so only a cache miss reaches the
                ' database.
                If CacheItem.MasterData Is Nothing Then

                    ' CacheExists matches on this ID.
                    CacheItem.CacheItemID = Date.Now.Ticks
                    CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetConfig_Deployment)
                    CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetConfig_Deployment)
                    CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetConfig_Deployment)

                    Dim Conn As New Connection()
                    Dim Cmd As SqlClient.SqlCommand
                    Dim Da As New SqlClient.SqlDataAdapter
                    Dim Dt As New DataTable
                    Dim ConnCacheItemID As Long = Date.Now.Ticks

                    ' SQLParameters builds a new empty list on every call, so the procedure runs
                    ' with no parameters.
                    CacheItem.Parameters = CacheItem.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
                        Cmd = New SqlClient.SqlCommand With {.Connection = Conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItem.QueryTimeout, .CommandText = CacheItem.ProcName}
                        Cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                        Da.SelectCommand = Cmd

                        ' Suspends notifications and constraint checks while Fill loads the rows,
                        ' then re-enables them.
                        Dt.BeginLoadData()
                        Da.Fill(Dt)
                        Dt.EndLoadData()

                        ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and only the
                        ' first 500 rows are kept.
                        If Dt.Rows.Count > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            Dt = Dt.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
                        End If

                        CacheItem.MasterData = Dt

                        ' Reached only after a successful fill, so failed loads are never cached.
                        CacheItemList.Add(CacheItem)

                        CacheItem.Finalise(CompositeUserName, ConnCacheItemID, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors go in the fifth argument and other errors in the fourth, so
                        ' Finalise can tell them apart.
                        CacheItem.Finalise(CompositeUserName, ConnCacheItemID, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        CacheItem.Finalise(CompositeUserName, ConnCacheItemID, Nothing, ex, Nothing, False)
                    Finally
                        If Conn IsNot Nothing Then Conn.CloseConn()
                        Conn.Dispose()
                        Da.Dispose()
                    End Try

                    ' A failed load returns here and skips the max-rows callback.
                    If Not CacheItem.Success Then Return CacheItem

                End If

                ' This also fires for reused cached items, because IsMaxRows stays set on the
                ' item.
                If CacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(CacheItem)

                Return CacheItem

            Finally
                ' Runs on every exit path, including the early returns before the hourglass was
                ' shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem
        ''' <summary>
        ''' Overloads hides the base member; the list is always empty and newly created.
        ''' </summary>
        Public Overloads ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter)
            End Get
        End Property
        ''' <summary>
        ''' A fresh copy of SQLParameters, so callers can modify it without affecting other calls.
        ''' </summary>
        Public Overloads ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim x As New List(Of SqlClient.SqlParameter)
                x.AddRange(SQLParameters)
                Return x
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Column names of the deployment result table, for use with Field(Of T) lookups.
    ''' </summary>
    Public Module Fields
        Public DATABASEID As String = "DATABASEID"
        Public DEPLOYMENTDATETIME As String = "DEPLOYMENTDATETIME"
        Public ISDEPLOYMENTINPROGRESS As String = "ISDEPLOYMENTINPROGRESS"
        Public ISWEBCACHEEXPIRY As String = "ISWEBCACHEEXPIRY"
        Public ISWEBSITEOFFLINE As String = "ISWEBSITEOFFLINE"
    End Module

End Namespace
