' Wraps two stored procedures for sales order line service contract IDs: a cached read and a
' process call. Get turns its filter arguments into a CacheItem and resolves a user name when a
' web user ID is given. It then drops expired entries from CacheItemList and reuses the matching
' entry with the latest expiry, or else runs the read procedure and adds the result to the list.
' Execute binds its arguments as input parameters, runs the process procedure, collects server
' info messages into _infoMessage through Proc_InfoMessage, and expires process-related cache
' afterwards. Both methods stamp APSV.LastActivityDateTime, bracket their work with the APSV
' hourglass callbacks, and report outcomes through Finalise on the object they return.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.ComponentModel

Namespace Silos.SalesOrderLine_ServiceContractID
Public Class API

#Region " Properties "

    ''' <summary>
    ''' Connection details used to open a new connection on every Get cache miss and every Execute;
    ''' set once in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Holds the server info messages for the Execute call in progress; each Execute replaces it
    ''' with a new builder and hands it to its result.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    ''' <summary>
    ''' Cached read results shared by all Get calls on this instance. A BlockingCollection created
    ''' without a backing collection uses a ConcurrentQueue, so TryTake removes the oldest entry and
    ''' Add appends at the end, which the expiry sweep in Get relies on.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ServiceContractID"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has the ID; no match and duplicate matches
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Constructor "

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Read-Only Methods "

    ''' <summary>
    ''' Returns cached or newly queried rows for the given filters. Errors are reported through
    ''' Finalise on the returned CacheItem rather than thrown, so callers check Success, and
    ''' IsMaxRows flags a truncated result.
    ''' </summary>
    Public Overloads Function [Get](
                                      Optional AssetModelID As Integer? = Nothing,
                                      Optional AssetSerialNo As String = Nothing,
                                      Optional AssetTypeID As Integer? = Nothing,
                                      Optional ManufacturerID As Integer? = Nothing,
                                      Optional SalesOrderLineID As Integer? = Nothing,
                                      Optional ManufactureYear As Integer? = Nothing,
                                      Optional SalesOrderID As Integer? = Nothing,
                                      Optional AssetMatchTypeID As Integer? = Nothing,
                                      Optional SuggestedOwnerClientID As Integer? = Nothing,
                                      Optional WebUID As Integer? = Nothing) As CacheItem

        Dim method As New CacheItem(AssetModelID, AssetSerialNo, AssetTypeID, ManufacturerID, SalesOrderLineID, ManufactureYear, SalesOrderID, AssetMatchTypeID, SuggestedOwnerClientID, WebUID) With {
            .ProcName = "usp_GetSalesOrderLine_ServiceContractID",
            .RootName = "SalesOrderLine_ServiceContractID",
            .RootDisplayName = "SalesOrderLine_ServiceContractID"
        }

        Dim userName As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try
            ' Web callers must supply WebUID; without it the item is finalised with the last flag
            ' set and returned without any query. Non-web callers may omit WebUID and continue
            ' with no user name.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                method.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return method
            ElseIf WebUID.HasValue Then
                Dim DALresult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not DALresult.Success Then
                    method.Finalise(userName, Nothing, DALresult.ExtendedErrorMessage)
                    Return method
                Else
                    ' The user name comes from the first row of the security lookup and is later
                    ' passed to Finalise.
                    userName = DALresult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' Rotates the queue once. Each item is taken from the front and added back at the end
            ' only if it has not expired, so expired entries drop out and the rest keep their
            ' order. The bound is read when the loop starts, so the loop runs once for each item
            ' present at that point.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Searching in descending expiry order means the longest-lived entry wins when several
            ' match. An entry is reused only when all ten filter values match. Both branches run
            ' the same checks, except that the non-truncated branch compares AssetSerialNo with
            ' the VB = operator, which treats Nothing and an empty string as equal.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                If item.IsMaxRows Then
                    If Not item.AssetModelID.ExactMatch(AssetModelID) Then Continue For
                    If Not item.AssetSerialNo.ExactMatch(AssetSerialNo) Then Continue For
                    If Not item.AssetTypeID.ExactMatch(AssetTypeID) Then Continue For
                    If Not item.ManufacturerID.ExactMatch(ManufacturerID) Then Continue For
                    If Not item.SalesOrderLineID.ExactMatch(SalesOrderLineID) Then Continue For
                    If Not item.ManufactureYear.ExactMatch(ManufactureYear) Then Continue For
                    If Not item.SalesOrderID.ExactMatch(SalesOrderID) Then Continue For
                    If Not item.AssetMatchTypeID.ExactMatch(AssetMatchTypeID) Then Continue For
                    If Not item.SuggestedOwnerClientID.ExactMatch(SuggestedOwnerClientID) Then Continue For
                    If Not item.WebUID.ExactMatch(WebUID) Then Continue For
                    ' Replacing method discards the newly built item. The cached entry already has
                    ' MasterData, so the query block below is skipped.
                    method = item
                    Exit For
                Else
                    If item.AssetModelID.ExactMatch(AssetModelID) AndAlso
                        item.AssetSerialNo = AssetSerialNo AndAlso
                        item.AssetTypeID.ExactMatch(AssetTypeID) AndAlso
                        item.ManufacturerID.ExactMatch(ManufacturerID) AndAlso
                        item.SalesOrderLineID.ExactMatch(SalesOrderLineID) AndAlso
                        item.ManufactureYear.ExactMatch(ManufactureYear) AndAlso
                        item.SalesOrderID.ExactMatch(SalesOrderID) AndAlso
                        item.AssetMatchTypeID.ExactMatch(AssetMatchTypeID) AndAlso
                        item.SuggestedOwnerClientID.ExactMatch(SuggestedOwnerClientID) AndAlso
                        item.WebUID.ExactMatch(WebUID) Then

                        method = item
                        Exit For
                    End If
                End If
            Next

            ' Entries join the cache only after their data is set, so MasterData is Nothing only
            ' when no cached entry matched.
            If method.MasterData Is Nothing Then

                ' The current tick count becomes the ID that CacheExists looks up.
                method.CacheItemID = Date.Now.Ticks
                ' The timeout, cache lifetime and row cap come from per-procedure settings in the
                ' data layer.
                method.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ServiceContractID)
                method.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ServiceContractID)
                method.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ServiceContractID)

                Dim methodConn As New Connection
                Dim methodCmd As SqlCommand
                Dim methodDA As New SqlDataAdapter
                Dim methodDT As New DataTable
                Dim procStartTime As Long = Date.Now.Ticks
                method.Parameters = method.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception, so the catch blocks below
                    ' finalise the item with the connection error.
                    If Not methodConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(methodConn.ConnectionError)

                    methodCmd = New SqlCommand With {
                        .Connection = methodConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = method.QueryTimeout,
                        .CommandText = method.ProcName
                    }

                    methodCmd.Parameters.AddRange(method.SQLParameters.ToArray)
                    methodDA.SelectCommand = methodCmd

                    methodDT.BeginLoadData()
                    methodDA.Fill(methodDT)
                    methodDT.EndLoadData()

                    ' MaxRows is nullable; when it has no value, the lifted comparison yields
                    ' Nothing and no truncation happens. Example: with MaxRows 500 and 620 rows
                    ' returned, the first 500 rows are kept and IsMaxRows is set.
                    If (methodDT.Rows.Count > method.MaxRows) Then
                        method.IsMaxRows = True
                        methodDT = methodDT.AsEnumerable.Take(method.MaxRows.Value).CopyToDataTable
                    End If

                    method.MasterData = methodDT

                    ' An item is cached only after the open and fill succeed, so a failed query
                    ' leaves nothing in the list.
                    CacheItemList.Add(method)
                    method.Finalise(userName, procStartTime)

                Catch sqlex As SqlException
                    method.Finalise(userName, procStartTime, sqlException:=sqlex)
                Catch ex As Exception
                    method.Finalise(userName, procStartTime, exception:=ex)
                Finally
                    ' Runs on success and on failure, so the connection and adapter are released
                    ' either way.
                    methodConn?.CloseConn()
                    methodConn.Dispose()
                    methodDA.Dispose()
                End Try

                ' A failed query returns here, before the max-rows handler runs.
                If Not method.Success Then Return method

            End If

            ' Runs for cache hits as well as new queries, so a reused truncated result still
            ' notifies the host.
            If method.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(method)
            End If

            Return method

        Finally
            ' Runs on every exit, including the early returns made before ShowDALHourGlass was
            ' invoked.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

#Region " Process Methods "

    ''' <summary>
    ''' Runs the process procedure with every argument bound as an input parameter. Arguments left
    ''' out are still added to the parameter list with a Nothing value.
    ''' </summary>
    Public Function Execute(Optional ServiceContractID As Integer? = Nothing,
            Optional AssetModelID As Integer? = Nothing,
            Optional AssetSerialNo As String = Nothing,
            Optional AssetTypeID As Integer? = Nothing,
            Optional CheckedInDateFrom As Date? = Nothing,
            Optional CheckedInDateTo As Date? = Nothing,
            Optional ConsignmentClientID As Integer? = Nothing,
            Optional ManufacturerID As Integer? = Nothing,
            Optional ManufactureYearFrom As Integer? = Nothing,
            Optional ManufactureYearTo As Integer? = Nothing,
            Optional StockCageStockLocationName As String = Nothing,
            Optional BadgeClientID As Integer? = Nothing,
            Optional LabelClientID As Integer? = Nothing,
            Optional SalesOrderLineID As Integer? = Nothing
) As ProcResult

        Dim procParams As New List(Of SqlParameter)
        Dim userName As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try

            procParams.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
            procParams.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
            procParams.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
            procParams.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
            procParams.Add(ParameterHelper.CreateParameter("CheckedInDateFrom", SqlDbType.Date, ParameterDirection.Input, CheckedInDateFrom))
            procParams.Add(ParameterHelper.CreateParameter("CheckedInDateTo", SqlDbType.Date, ParameterDirection.Input, CheckedInDateTo))
            procParams.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
            procParams.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
            procParams.Add(ParameterHelper.CreateParameter("ManufactureYearFrom", SqlDbType.Int, ParameterDirection.Input, ManufactureYearFrom))
            procParams.Add(ParameterHelper.CreateParameter("ManufactureYearTo", SqlDbType.Int, ParameterDirection.Input, ManufactureYearTo))
            procParams.Add(ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
            procParams.Add(ParameterHelper.CreateParameter("BadgeClientID", SqlDbType.Int, ParameterDirection.Input, BadgeClientID))
            procParams.Add(ParameterHelper.CreateParameter("LabelClientID", SqlDbType.Int, ParameterDirection.Input, LabelClientID))
            procParams.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

            ' The result is built before connecting, so every failure path below can finalise it.
            Dim Result As New ProcResult With {
                .ProcName = "usp_ProcessSalesOrderLine_ServiceContractID",
                .RootName = "SalesOrderLine_ServiceContractID",
                .Parameters = procParams,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }

            APSV.ShowDALHourGlass?.Invoke()

            Dim methodConn As New Connection
            Dim methodCmd As New SqlCommand
            Dim procStartTime As Long = Date.Now.Ticks

            ' Reset for each call. Earlier results still reference their own builders through
            ' Information, so their messages are kept.
            _infoMessage = New Text.StringBuilder
            Try

                If Not methodConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(methodConn.ConnectionError)

                methodCmd.Connection = methodConn.Conn
                methodCmd.CommandType = CommandType.StoredProcedure
                methodCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_ServiceContractID)
                methodCmd.CommandText = Result.ProcName

                methodCmd.Parameters.AddRange(procParams.ToArray)

                ' Attached before execution so that messages the procedure raises through PRINT or
                ' at low severity are collected into _infoMessage.
                AddHandler methodCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                methodCmd.ExecuteNonQuery()

                ' After a successful run, only non-web callers record the web cache expiry entry.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(19528)
                Result.Finalise(userName, procStartTime)

            Catch sqlex As SqlException
                Result.Finalise(userName, procStartTime, sqlException:=sqlex)
            Catch ex As Exception
                Result.Finalise(userName, procStartTime, exception:=ex)
            Finally
                ' Set in Finally, so messages gathered before a failure are still returned. The
                ' handler is removed only when a connection was assigned, and a failed open skips
                ' that assignment.
                Result.Information = _infoMessage
                If Not methodCmd.Connection Is Nothing Then RemoveHandler methodCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Process-related cache is expired whether or not the procedure succeeded.
                CacheExpiry.ExpireProcessRelatedCache()
                methodConn?.CloseConn()
                methodConn.Dispose()
            End Try

            Return Result

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Appends each server message on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
