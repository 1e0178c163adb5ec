' Serves the rows from the usp_Permissions_GetDBUser_DALSecurity stored procedure and keeps loaded
' results in an in-memory list keyed by DBUserID, so repeated requests reuse them until they
' expire. Get first drops expired entries, then looks for a cached item with the same DBUserID.
' Only when none matches does it open a connection, fill a DataTable, cap it at the configured row
' limit and cache it. Timeout, expiry and row limit come from the shared APSV.DataLayer settings.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUser_DALSecurity
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_DALSecurity"

    ''' <summary>
    ''' True only when exactly one cached item has this CacheItemID, so both no match and a
    ''' duplicate ID give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The new item built here is used only when no cached item matches, and its MasterData stays
    ''' Nothing until a load succeeds.
    ''' </summary>
    Public Function [Get](Optional DBUserID As Integer? = Nothing) As CacheItem
        Dim resultItem = New CacheItem(DBUserID) With {
                        .ProcName = "usp_Permissions_GetDBUser_DALSecurity",
                        .RootName = "DBUser_DALSecurity",
                        .RootDisplayName = "DBUser_DALSecurity"}
        Dim profilerTreeParentProcRunId As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            'Step 1. Remove any expired cacheitems
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            'Step 2. Get cacheitem
            For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If existingItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(existingItem.DBUserID, DBUserID) Then Continue For
                    resultItem = existingItem
                    Exit For
                Else
                    If GeneralHelpers.ExactMatch(existingItem.DBUserID, DBUserID) Then
                        resultItem = existingItem
                        Exit For
                    End If
                End If
            Next

            'Step 3. Get data if it has not already been loaded
            If resultItem.MasterData Is Nothing Then
                ' The current tick count becomes the ID that CacheExists looks up.
                resultItem.CacheItemID = Date.Now.Ticks
                resultItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_DALSecurity)
                resultItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_DALSecurity)
                resultItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_DALSecurity)

                Dim dbConnection As New Connection
                Dim sqlCmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim tmrStart As Long = Date.Now.Ticks

                resultItem.Parameters = resultItem.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)

                    sqlCmd = New SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = resultItem.QueryTimeout,
                        .CommandText = resultItem.ProcName}
                    sqlCmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)
                    dataAdapter.SelectCommand = sqlCmd

                    dt.BeginLoadData()
                    dataAdapter.Fill(dt)
                    dt.EndLoadData()

                    ' With MaxRows = 500 and 650 rows returned, the first 500 rows are kept and
                    ' IsMaxRows is set; if MaxRows has no value the comparison is Nothing and no
                    ' rows are dropped.
                    If dt.Rows.Count > resultItem.MaxRows Then
                        resultItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(resultItem.MaxRows.Value).CopyToDataTable
                    End If

                    resultItem.MasterData = dt
                    ' The item is added only after a successful fill, so a failed load is not
                    ' cached and the next call tries again.
                    CacheItemList.Add(resultItem)

                    resultItem.Finalise(profilerTreeParentProcRunId, tmrStart)

                Catch sqlExc As SqlException
                    ' Errors are recorded on the item through Finalise instead of being thrown, so
                    ' callers must check Success.
                    resultItem.Finalise(profilerTreeParentProcRunId, tmrStart, , , sqlExc)
                Catch exc As Exception
                    resultItem.Finalise(profilerTreeParentProcRunId, tmrStart, , exc)
                Finally
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose()
                    dataAdapter.Dispose()
                End Try

                If Not resultItem.Success Then Return resultItem
            End If

            ' This also fires for cached truncated items, because IsMaxRows is stored on the item.
            If resultItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(resultItem)

            Return resultItem

        Finally
            ' This runs on every exit path, including the early return after a failed load.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

#Region "  DBUser_DALSecurityCacheExpiry "
Public Class CacheExpiry

End Class
#End Region

#Region "  DBUser_DALSecurityCacheItem "
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Private _DBUserID As Integer?

    Public Property DBUserID() As Integer?
        Get
            DBUserID = _DBUserID
        End Get
        Set(ByVal value As Integer?)
            _DBUserID = value
        End Set
    End Property

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            ' A new one-parameter list is built on each read, with an Int input named DBUserID
            ' taken from the current key.
            Return New List(Of SqlParameter) From {GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim sqlParams As New List(Of SqlParameter)
            sqlParams.AddRange(SQLParameters)
            Return sqlParams
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(DBUserID As Integer?)
        Me.DBUserID = DBUserID
    End Sub

End Class
#End Region

#Region "  DBUser_DALSecurityFields "

Public Module Fields

    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public DBUSERID As String = "DBUSERID"
    Public HASCHANGELOG As String = "HASCHANGELOG"
    Public USERROLEID As String = "USERROLEID"

End Module
#End Region

End Namespace
