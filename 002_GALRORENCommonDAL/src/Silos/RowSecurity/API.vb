Imports GALROREN.Common.Helpers

Namespace Silos.RowSecurity
    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "RowSecurity"

        ''' <summary>Returns True when exactly one cached item has the given ID.</summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#Region "Constructors and Destructors"
        ''' <summary>Constructor requiring the application's database credentials.</summary>
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Methods"

        Public Function [Get](
            Optional ClientID As Integer? = Nothing,
            Optional DBUserID As Integer? = Nothing,
            Optional IsFullAccess As Boolean = False,
            Optional IsNotAccessDenied As Boolean = False) As CacheItem

            'Return a result taking in to account any cache that may already exist.
            Dim result As CacheItem
            'Create a new cache item
            Dim newItem As New CacheItem(ClientID, DBUserID, IsFullAccess, IsNotAccessDenied)
            newItem.ProcName = "usp_Permissions_GetRowSecurity"
            newItem.RootName = "RowSecurity"
            newItem.RootDisplayName = "RowSecurity"

            Dim spName As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try

                'Expire the cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim existingItem As CacheItem = Nothing
                    If CacheItemList.TryTake(existingItem) AndAlso existingItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(existingItem)
                Next

                For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    'Apply the linq on the cache item parameters to find the correct cache item
                    If existingItem.IsMaxRows Then
                        'IsMaxRows exists then all parameters to this proc must match
                        If GeneralHelpers.ExactMatch(existingItem.ClientID, ClientID) AndAlso
                           GeneralHelpers.ExactMatch(existingItem.DBUserID, DBUserID) AndAlso
                           GeneralHelpers.ExactMatch(existingItem.IsFullAccess, IsFullAccess) AndAlso
                           GeneralHelpers.ExactMatch(existingItem.IsNotAccessDenied, IsNotAccessDenied) Then
                            newItem = existingItem
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    'IsMaxRows doesn't exist
                    If existingItem.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(existingItem.ClientID, ClientID) Then
                        If GeneralHelpers.ExactMatch(existingItem.DBUserID, DBUserID) Then
                            If Not existingItem.IsFullAccess OrElse (existingItem.IsFullAccess = IsFullAccess) Then
                                If Not existingItem.IsNotAccessDenied OrElse (existingItem.IsNotAccessDenied = IsNotAccessDenied) Then
                                    newItem = existingItem
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                'If the cache was not populated, fill it by running the proc
                If newItem.MasterData Is Nothing Then

                    newItem.CacheItemID = Date.Now.Ticks
                    newItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetRowSecurity)
                    newItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetRowSecurity)
                    newItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetRowSecurity)

                    Dim conn As New Framework.Connection
                    Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim ProcStopWatchTicks As Long = Date.Now.Ticks

                    newItem.Parameters = newItem.SQLParameters
                    Try
                        ' enable the wait mouse cursor (hour glass)
                        APSV.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else
                            Dim cmd As New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newItem.QueryTimeout, .CommandText = newItem.ProcName}

                            cmd.Parameters.AddRange(newItem.SQLParameters.ToArray)

                            da.SelectCommand = cmd
                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()

                            'Detect when we go over the max rows
                            Dim rowCount As Integer = dt.Rows.Count
                            If rowCount > newItem.MaxRows Then
                                newItem.IsMaxRows = True
                                dt = dt.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable
                            End If

                            'Copy the datatable to the cache item
                            newItem.MasterData = dt

                            'Add the new item to the cache list
                            CacheItemList.Add(newItem)

                            'Run all finalisation tasks and allocate success to property.
                            newItem.Finalise(spName, ProcStopWatchTicks)
                        End If

                    Catch sex As Microsoft.Data.SqlClient.SqlException
                        newItem.Finalise(spName, ProcStopWatchTicks, , , sex)
                    Catch ex As Exception
                        newItem.Finalise(spName, ProcStopWatchTicks, , ex)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    'Stop if false
                    If newItem.Success = False Then
                        Return newItem
                    End If
                End If

                'Handle the IsMaxRows requirement
                If newItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(newItem)
                End If

                ' Outside the fill from proc or cache (any addition from previous step now gets filtered back out) actually return the correct values here
                result = newItem.ApplyLinq(ClientID, IsFullAccess, IsNotAccessDenied)
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

            Return result
        End Function


#End Region


    End Class
End Namespace
