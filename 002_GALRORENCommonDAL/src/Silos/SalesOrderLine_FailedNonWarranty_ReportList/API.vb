Imports System.Threading
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_FailedNonWarranty_ReportList
''' <summary>
''' Report cache over one stored procedure; entries are matched by SalesOrderID.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials


    ''' <summary>
    ''' Top-level List of CacheItems
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' Name of this Silo-level Cache
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property CacheName As String = "SalesOrderLine_FailedNonWarranty_ReportList"


    ''' <summary>
    ''' Determines whether a specific CacheItem exists in the List of Cache or not
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only for exactly one item with this ID; none or duplicates give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Standard New Constructor Saves the AppDBCredentials
    ''' </summary>
    ''' <param name="appDbCredentials"></param>
    ''' <remarks></remarks>
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Primary product of the ReadCache is a WriteCache CacheItem.MasterData
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem

        ' Construct the Get Template
        Dim ci As New CacheItem(SalesOrderID)
        ci.ProcName = "usp_GetSalesOrderLine_FailedNonWarranty_ReportList"
        ci.RootName = "SalesOrderLine_FailedNonWarranty_ReportList"
        ci.RootDisplayName = "SalesOrderLine_FailedNonWarranty_ReportList"

        Dim errorMessage As String = Nothing

        'Track Activity Date so APSV can timeout if inactive for a specific period - lastActivityDateTime
        APSV.LastActivityDateTime = Date.Now

        Try
            ' RULE: Delete all Expired CacheItems
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' RULE: Determine the most recent Valid CacheItem
            For Each item In (From i In CacheItemList
                              Order By i.ExpiryDateTime Descending)
                ' Both branches take the first SalesOrderID match, so the latest-expiring match
                ' wins.
                If item.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
                    ci = item
                    Exit For
                Else
                    If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                        ci = item
                        Exit For
                    End If
                End If
            Next


            ' If no valid item was in the Cache. (Expired or New)
            ' Populate the CacheItem from the Database
            If ci.MasterData Is Nothing Then
                ' Cached items always have MasterData, since it is set before Add. Ticks are 100
                ' ns, so loads in one tick share an ID.
                ci.CacheItemID = Date.Now.Ticks
                ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_FailedNonWarranty_ReportList)
                ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_FailedNonWarranty_ReportList)
                ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_FailedNonWarranty_ReportList)

                Dim cnn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                ' Taken before the connection opens, so the timing includes connection setup.
                Dim timeStarted = Date.Now.Ticks

                ' SQLParameters builds new objects per read; one SqlParameter cannot belong to two
                ' collections.
                ci.Parameters = ci.SQLParameters

                Try
                    ' SHOW THE HOUR GLASS
                    APSV.ShowDALHourGlass?.Invoke()

                    ' Open the Connection
                    If cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        ' Caught below and handed to Finalise like any other load failure.
                        Throw New Exception(cnn.ConnectionError)
                    End If

                    ' Create the SQL Command
                    cmd = New SqlCommand
                    cmd.Connection = cnn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = ci.QueryTimeout
                    cmd.CommandText = ci.ProcName
                    cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
                    da.SelectCommand = cmd

                    ' Call the StoredProcedure
                    dt.BeginLoadData()
                    ' Constraints are suspended during the fill; EndLoadData rechecks them and may
                    ' throw.
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Return only the MaxRows number of Rows
                    Dim currentRows As Integer = dt.Rows.Count
                    ' With MaxRows Nothing the test is Nothing and nothing is cut. Example: 1,250
                    ' rows with MaxRows 1,000 keeps the first 1,000.
                    If currentRows > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
                    End If

                    ' Populate the MasterData
                    ci.MasterData = dt

                    ' Add the Item to the Cache
                    CacheItemList.Add(ci)
                    ci.Finalise(errorMessage, timeStarted, Nothing, Nothing, Nothing, False)
                Catch sEx As SqlException
                    ' SqlException and other exceptions fill separate Finalise arguments; neither
                    ' is rethrown here.
                    ci.Finalise(errorMessage, timeStarted, Nothing, Nothing, sEx, False)
                Catch ex As Exception
                    ci.Finalise(errorMessage, timeStarted, Nothing, ex, Nothing, False)
                Finally
                    cnn?.CloseConn()
                    cnn.Dispose()
                    da.Dispose()
                End Try

                ' A failed load returns before the max-rows handler.
                If ci.Success = False Then Return ci
            End If

            If ci.IsMaxRows = True Then
                ' Also fires on cache hits, since IsMaxRows stays set on the cached item.
                APSV.HandleDALIsMaxRows?.Invoke(ci)
            End If

            ' Return the Item from the Cache
            Return ci
        Finally
            ' Runs on every exit, cache hits included, though only a load shows the hour glass.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
