' Fetches an error log summary from the usp_System_GetErrorLog_Summary stored procedure and keeps
' the result in an in-memory cache held by each API instance. API.Get first drops expired
' CacheItem entries from CacheItemList and then reuses the remaining entry with the latest expiry.
' If no entry remains, it opens a connection, fills a DataTable, caps it at MaxRows, stores it in
' the list and finalises timing and error details. The procedure takes no parameters, so any live
' cached entry can serve every call.
Imports Microsoft.Data

Namespace Silos.ErrorLog_Summary

    ''' <summary>
    ''' Column names of the result table, for reading MasterData rows by name.
    ''' </summary>
    Public Module Fields
        Public ERRORCOUNT As String = "ERRORCOUNT"
        Public ERRORDATE As String = "ERRORDATE"
        Public ERRORTYPEID As String = "ERRORTYPEID"
        Public ERRORTYPENAME As String = "ERRORTYPENAME"
        Public ISERROR As String = "ISERROR"
    End Module

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Always empty, because the procedure is called with no parameters, so cached entries
        ''' never differ by parameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim ParameterList As New List(Of SqlClient.SqlParameter)
                Return ParameterList
            End Get
        End Property

        ''' <summary>
        ''' A new list copied from SQLParameters, so a caller can change it without affecting the
        ''' command's parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim ParameterList As New List(Of SqlClient.SqlParameter)
                ParameterList.AddRange(SQLParameters)
                Return ParameterList
            End Get
        End Property

    End Class

    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Cache shared by every call on this API instance; the sweep in Get takes entries out and
        ''' puts them back through this thread-safe collection.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ErrorLog_Summary"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Default indexer, so api(id) is True only when exactly one cached entry carries that
        ''' CacheItemID, the Ticks value stamped when it was queried.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get]() As CacheItem

            Dim ob As New CacheItem

            ob.ProcName = "usp_System_GetErrorLog_Summary"

            ob.RootName = "ErrorLog_Summary"
            ob.RootDisplayName = "ErrorLog_Summary"

            Dim RowCountString As String = Nothing

            ' Stamped on every call, whether the result comes from the cache or the database.
            Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                ' The loop runs once for each entry present at the start. Each TryTake removes one
                ' entry, and the entry is added back only if its ExpiryDateTime is still in the
                ' future, so after one pass only live entries remain.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' With no parameters to match, the first entry in this order is enough. When the
                ' list is empty, ob stays the new item with no MasterData.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime) 'latest cache item retrieved - so we can get most recent set of parameters 
                    ob = item
                    Exit For
                Next

                ' Only the new item can reach here without MasterData, because every entry is
                ' given its table before it is added to the list.
                If ob.MasterData Is Nothing Then
                    Dim dt As New DataTable
                    ' The Ticks value of the query start becomes the ID that CacheExists looks up.
                    ob.CacheItemID = DateTime.Now.Ticks
                    ob.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetErrorLog_Summary)
                    ob.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetErrorLog_Summary)
                    ob.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetErrorLog_Summary)
                    Dim Conn As New DAL.Framework.Connection
                    Dim Cmd As SqlClient.SqlCommand
                    Dim Adap As New SqlClient.SqlDataAdapter
                    Dim t As Long = DateTime.Now.Ticks
                    ob.Parameters = ob.SQLParameters

                    Try

                        Common.Helpers.APSV.ShowDALHourGlass?.Invoke

                        If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(Conn.ConnectionError)
                        End If

                        Cmd = New SqlClient.SqlCommand
                        Cmd.Connection = Conn.Conn
                        Cmd.CommandType = CommandType.StoredProcedure
                        Cmd.CommandTimeout = ob.QueryTimeout
                        Cmd.CommandText = ob.ProcName
                        Cmd.Parameters.AddRange(ob.SQLParameters.ToArray)

                        Adap.SelectCommand = Cmd
                        dt.BeginLoadData()
                        Adap.Fill(dt)
                        dt.EndLoadData()

                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept.
                        Dim RowCount As Integer = dt.Rows.Count
                        If RowCount > ob.MaxRows Then
                            ob.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(ob.MaxRows).CopyToDataTable
                        End If

                        ob.MasterData = dt
                        ' Added before Finalise, so if the open or the fill throws, this line is
                        ' skipped and the item never enters the cache.
                        CacheItemList.Add(ob)

                        ob.Finalise(RowCountString, t)

                    Catch ex1 As SqlClient.SqlException
                        ob.Finalise(RowCountString, t, , , ex1)
                    Catch ex As Exception
                        ob.Finalise(RowCountString, t, , ex)
                    Finally
                        ' Closing and disposing run on success and failure alike, so no connection
                        ' outlives the call.
                        If Conn IsNot Nothing Then
                            Conn.CloseConn()
                        End If
                        Conn.Dispose()
                        Adap.Dispose()
                    End Try

                    If ob.Success = False Then 'if there's an error with the query, don't cache it to avoid multiple queries firing
                        Return ob
                    End If

                End If

                ' Runs for cache hits too, so a reused truncated result raises the handler again
                ' on every call.
                If ob.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(ob)

                Return ob
            Finally

                ' Runs on every exit, including cache hits and the early return after a failed
                ' query, so the hourglass may be hidden without having been shown.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke

            End Try

        End Function

    End Class

End Namespace
