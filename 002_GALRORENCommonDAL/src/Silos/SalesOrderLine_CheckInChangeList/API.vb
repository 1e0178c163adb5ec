Imports Microsoft.Data

Namespace Silos.SalesOrderLine_CheckInChangeList
''' <summary>
''' Fetches check-in change rows and keeps fetched sets in a per-instance cache keyed by search
''' criteria.
''' </summary>
Public Class API
#Region "constructors and destructors"
	Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
#End Region

#Region "variables / class level variables"
	Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
	''' <summary>
	''' BlockingCollection allows Add and TryTake from several threads without extra locking.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_CheckInChangeList"
#End Region

#Region "properties"
	''' <summary>
	''' True only when exactly one entry has the id; two entries sharing an id report False.
	''' </summary>
	Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property
#End Region

#Region "methods"
    ''' <summary>
    ''' Reuses a cached set that covers the criteria or fetches a new one, then returns a filtered
    ''' copy from ApplyLinq, so the cached table is never narrowed in place.
    ''' </summary>
    Public Function [Get](
		Optional ByVal SalesOrderID As Integer? = Nothing,
		Optional ByVal ConsignmentClientID As Integer? = Nothing,
		Optional ByVal CheckedInDateFrom As Date? = Nothing,
		Optional ByVal CheckedInDateTo As Date? = Nothing,
		Optional ByVal IsServiceContractDiff As Boolean = False
	) As CacheItem
        'begin by creating a new cache item using the specified critieria
        Dim newCI As New CacheItem(ConsignmentClientID:=ConsignmentClientID, _
								   CheckedInDateFrom:=CheckedInDateFrom, _
								   CheckedInDateTo:=CheckedInDateTo, _
								   SalesOrderID:=SalesOrderID, _
								   IsServiceContractDiff:=IsServiceContractDiff)
        newCI.ProcName = "usp_GetSalesOrderLine_CheckInChangeList"
        newCI.RootName = "SalesOrderLine_CheckInChangeList"
        newCI.RootDisplayName = "SalesOrderLine_CheckInChangeList"
        Dim dalConnErr As String = Nothing

        ' Stamped on every call, including cache hits.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            'remove expired cache items from the list of cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso Date.Compare(item.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(item)
            Next

            'find a cache item that matches the provided paramters, or use the new cache item
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                ' A capped set holds only the first MaxRows rows, so it serves only identical
                ' criteria; filtering it could miss rows beyond the cap.
                If item.IsMaxRows Then
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) _
                    AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) _
                    AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.CheckedInDateFrom, CheckedInDateFrom) _
                    AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.CheckedInDateTo, CheckedInDateTo) _
                    AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.IsServiceContractDiff, IsServiceContractDiff) Then
                        newCI = item
                        Exit For
                    End If
                Else
                    ' An uncapped set fetched without an order or client covers all of them, since
                    ' ApplyLinq narrows it later; dates are not filtered locally and must match
                    ' exactly.
                    If item.SalesOrderID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                        If item.ConsignmentClientID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.CheckedInDateFrom, CheckedInDateFrom) _
                            AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.CheckedInDateTo, CheckedInDateTo) Then
                                ' A set fetched without the difference flag contains both kinds of
                                ' row and serves either request; a flagged set serves only flagged
                                ' requests.
                                If Not item.IsServiceContractDiff OrElse item.IsServiceContractDiff = IsServiceContractDiff Then
                                    newCI = item
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            'retrieve the master data if required
            If newCI.MasterData Is Nothing Then
                'get the query timeout, default cache expiry minutes and default max rows
                newCI.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row cap are read with the same setting id.
                newCI.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckInChangeList)
                newCI.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckInChangeList)
                newCI.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckInChangeList)

                Dim Conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim sqlDa As New SqlClient.SqlDataAdapter
                Dim sourceDt As New DataTable
                Dim key = Date.Now.Ticks
                newCI.Parameters = newCI.SQLParameters

                Try
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    'open the connection
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

                    'setup the sql command and populate the source data array
                    cmd = New SqlClient.SqlCommand
                    cmd.Connection = Conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = newCI.QueryTimeout
                    cmd.CommandText = newCI.ProcName

                    ' Reads SQLParameters again, so the command gets a list separate from
                    ' Parameters.
                    cmd.Parameters.AddRange(newCI.SQLParameters.ToArray)

                    sqlDa.SelectCommand = cmd

                    'fill the datatable with the result set of the query
                    sourceDt.BeginLoadData()
                    ' BeginLoadData suspends notifications, index upkeep and constraints during
                    ' the fill.
                    sqlDa.Fill(sourceDt)
                    sourceDt.EndLoadData()

                    'determine if the result set contained too many rows, if so, remove the max number of rows from the business list
                    If sourceDt.Rows.Count > newCI.MaxRows Then
                        ' Example: MaxRows 500 and 620 returned rows keeps the first 500 and
                        ' raises the warning below.
                        newCI.IsMaxRows = True
                        ' If MaxRows is 0, Take yields nothing and CopyToDataTable throws, which
                        ' the generic catch records.
                        sourceDt = sourceDt.AsEnumerable.Take(newCI.MaxRows).CopyToDataTable
                    End If

                    ' The entry is added only after a successful fill, so a failed fetch is never
                    ' reused.
                    newCI.MasterData = sourceDt

                    'add the cache item to the cache bag
                    CacheItemList.Add(newCI)

                    'complete the cache item housekeeping
                    newCI.Finalise(dalConnErr, key, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    ' SQL errors and other errors fill different Finalise arguments.
                    newCI.Finalise(dalConnErr, key, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    newCI.Finalise(dalConnErr, key, Nothing, ex, Nothing, False)
                Finally
                    'close the db connection
                    Conn?.CloseConn()
                    Conn.Dispose()
                    sqlDa.Dispose()
                End Try

                'if the dal encountered a problem (or the data retrieval process cancelled due to concurrently retrieval) then return the cache item
                If Not newCI.Success Then Return newCI
            End If

            'dispatch the warning display message if the maximum number of rows has been exceeded
            If newCI.IsMaxRows Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(newCI)

            'apply the linq statement to the base data
            Return newCI.ApplyLinq(SalesOrderID, ConsignmentClientID, IsServiceContractDiff)
		Finally
            ' Runs on every exit, including cache hits and early returns.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
End Function
#End Region

#Region "child routines"

#End Region

End Class
End Namespace
