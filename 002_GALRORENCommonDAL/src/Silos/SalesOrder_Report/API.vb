' Serves the SalesOrder_Report stored procedure result through an in-memory cache for each
' instance, keyed on the sales order ID. Get first drops expired entries, then looks for a cached
' CacheItem with the same ID. Only on a miss does it open a connection, run the procedure, cap the
' rows and add the new item to the shared BlockingCollection. The constructor's credentials are
' used for every database call, and the APSV busy-indicator hooks wrap each Get.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrder_Report

    Public Class API

#Region " Declarations "

        Dim _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrder_Report"

        ''' <summary>
        ''' True only when exactly one cached item has this ID, so no match and a duplicate ID both
        ''' give False; IDs are the Ticks of Date.Now taken at load time.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Methods "

        Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem

            Dim r As CacheItem
            r = New CacheItem(SalesOrderID)

            r.ProcName = "usp_GetSalesOrder_Report"
            r.RootName = "SalesOrder_Report"
            r.RootDisplayName = "SalesOrder_Report"

            Dim BatchCommandText As String = Nothing

            Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try

                ' Visits each item once: the bound is the count at entry, TryTake removes from the
                ' front of the default queue-backed collection, and only unexpired items are added
                ' back at the end, so expired entries drop out.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Entries that expire latest are checked first, so the freshest match wins; a
                ' match replaces the empty item built above, and its MasterData is set, so the
                ' load below is skipped.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                            r = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                            r = item
                            Exit For
                        End If
                    End If

                Next

                If r.MasterData Is Nothing Then

                    r.CacheItemID = Date.Now.Ticks
                    r.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_Report)
                    r.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_Report)
                    r.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_Report)

                    Dim BD As Connection = New Connection
                    Dim SCR As SqlCommand
                    Dim SDA As New SqlDataAdapter
                    Dim DT As New DataTable
                    Dim LoadStart As Long = Date.Now.Ticks

                    r.Parameters = r.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        If Not BD.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(BD.ConnectionError)
                        End If

                        SCR = New SqlCommand With {
                            .Connection = BD.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = r.QueryTimeout,
                            .CommandText = r.ProcName()
                        }
                        SCR.Parameters.AddRange(r.SQLParameters.ToArray)
                        SDA.SelectCommand = SCR

                        DT.BeginLoadData()
                        SDA.Fill(DT)
                        DT.EndLoadData()

                        Dim DTCount As Integer = DT.Rows.Count

                        ' Example: with MaxRows 500 and 620 rows returned, the item is flagged
                        ' IsMaxRows and keeps only the first 500 rows; a Nothing MaxRows means no
                        ' cap.
                        If r.MaxRows IsNot Nothing AndAlso DTCount > r.MaxRows Then
                            r.IsMaxRows = True
                            DT = DT.AsEnumerable.Take(r.MaxRows).CopyToDataTable
                        End If

                        r.MasterData = DT

                        ' An exception earlier in this block skips the Add, so a failed load is
                        ' not cached and the next Get queries the database again.
                        CacheItemList.Add(r)

                        r.Finalise(BatchCommandText, LoadStart)

                    Catch sqlex As SqlClient.SqlException
                        ' SQL errors and other exceptions go into different Finalise argument
                        ' positions, so neither reaches the caller.
                        r.Finalise(BatchCommandText, LoadStart, Nothing, Nothing, sqlex, Nothing)
                    Catch ex As Exception
                        r.Finalise(BatchCommandText, LoadStart, Nothing, ex)
                    Finally
                        If BD IsNot Nothing Then
                            BD.CloseConn()
                        End If
                        BD.Dispose()
                        SDA.Dispose()
                    End Try

                    ' A failed load returns here without the max-rows handler; the outer Finally
                    ' still hides the busy indicator.
                    If Not r.Success Then
                        Return r
                    End If

                End If

                ' Cache hits that were truncated when first loaded also trigger the handler,
                ' because IsMaxRows is stored on the item.
                If r.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(r)
                End If

                Return r

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

End Namespace
