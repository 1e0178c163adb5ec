' Runs the stored procedure usp_ProcessSalesOrderLine_CheckIn with check-in details for a sales
' order line and returns a ProcResult that holds the output SalesOrderLineID, the timing, any
' error, and the server's informational messages. Execute first builds the parameter list. When a
' WebUID is given, it checks the web user's role security, and it stops early if there is no user
' or access is denied. It then opens a connection and runs the procedure. While the procedure
' runs, Proc_InfoMessage appends the server messages to the shared _infoMessage buffer, which
' Execute resets on each database call and attaches to the result afterwards.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_CheckIn
Public Class API

    ''' <summary>
    ''' Used only to open the connection inside Execute.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Replaced with a new builder just before each database call, so result.Information holds only
    ''' that call's messages.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "SalesOrderLine_CheckIn"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; zero matches or duplicate IDs both give
    ''' False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return 1 = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Every argument is optional, and null nullable values are passed straight to CreateParameter.
    ''' SalesOrderLineID is sent as InputOutput, so the value the procedure writes back becomes
    ''' result.ReturnValue, or Nothing if it comes back as DBNull.
    ''' </summary>
    Public Function Execute(Optional AssetID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ModuleSerialNo As String = Nothing, Optional SalesOrderLineID As Integer? = Nothing, Optional ManufacturerID As Integer? = Nothing, Optional ManufactureYear As Integer? = Nothing, Optional BadgeClientID As Integer? = Nothing, Optional LabelClientID As Integer? = Nothing, Optional NoOfCaps As Integer? = Nothing, Optional ManufacturerSerialNo As String = Nothing, Optional DeliveryPalletStockLocationID As Integer? = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional StockLayerStockLocationName As String = Nothing, Optional FileRefID As Integer? = Nothing, Optional IsCheckInPhotoReq As Boolean = False, Optional ServiceContractID As Integer? = Nothing, Optional AssetCheckInID As Integer? = Nothing, Optional WebUID As Integer? = Nothing, Optional DuplicateText As String = Nothing, Optional CleanAtCheckInYNAnswerID As Integer? = Nothing, Optional RepairAtCheckInYNAnswerID As Integer? = Nothing, Optional ReverseRepairParentAssetInstanceID As Integer? = Nothing, Optional ReverseRepairYNAnswerID As Integer? = Nothing, Optional SIMIMEINo As String = Nothing, Optional SIMRecoveredYNAnswerID As Integer? = Nothing) As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim userName As String = Nothing
        ' Recorded before any check, so calls that return early still count as activity.
        APSV.LastActivityDateTime = Date.Now

        ' The outer Finally calls HideDALHourGlass on every exit, including the security early
        ' returns that happen before ShowDALHourGlass is invoked.
        Try
            params.Add(ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID))
            params.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            params.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
            params.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
            params.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
            params.Add(ParameterHelper.CreateParameter("ModuleSerialNo", SqlDbType.VarChar, ParameterDirection.Input, ModuleSerialNo))
            ' InputOutput lets a caller pass an existing line ID in and still read the ID the
            ' procedure sets.
            params.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderLineID))
            params.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
            params.Add(ParameterHelper.CreateParameter("ManufactureYear", SqlDbType.Int, ParameterDirection.Input, ManufactureYear))
            params.Add(ParameterHelper.CreateParameter("BadgeClientID", SqlDbType.Int, ParameterDirection.Input, BadgeClientID))
            params.Add(ParameterHelper.CreateParameter("LabelClientID", SqlDbType.Int, ParameterDirection.Input, LabelClientID))
            params.Add(ParameterHelper.CreateParameter("NoOfCaps", SqlDbType.Int, ParameterDirection.Input, NoOfCaps))
            params.Add(ParameterHelper.CreateParameter("ManufacturerSerialNo", SqlDbType.VarChar, ParameterDirection.Input, ManufacturerSerialNo))
            params.Add(ParameterHelper.CreateParameter("DeliveryPalletStockLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryPalletStockLocationID))
            params.Add(ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
            params.Add(ParameterHelper.CreateParameter("StockLayerStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLayerStockLocationName))
            params.Add(ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
            ' The Boolean is not nullable and defaults to False, so a bit value is always sent.
            params.Add(ParameterHelper.CreateParameter("IsCheckInPhotoReq", SqlDbType.Bit, ParameterDirection.Input, IsCheckInPhotoReq))
            params.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
            params.Add(ParameterHelper.CreateParameter("AssetCheckInID", SqlDbType.Int, ParameterDirection.Input, AssetCheckInID))
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            params.Add(ParameterHelper.CreateParameter("DuplicateText", SqlDbType.VarChar, ParameterDirection.Input, DuplicateText))
            params.Add(ParameterHelper.CreateParameter("CleanAtCheckInYNAnswerID", SqlDbType.Int, ParameterDirection.Input, CleanAtCheckInYNAnswerID))
            params.Add(ParameterHelper.CreateParameter("RepairAtCheckInYNAnswerID", SqlDbType.Int, ParameterDirection.Input, RepairAtCheckInYNAnswerID))
            params.Add(ParameterHelper.CreateParameter("ReverseRepairParentAssetInstanceID", SqlDbType.Int, ParameterDirection.Input, ReverseRepairParentAssetInstanceID))
            params.Add(ParameterHelper.CreateParameter("ReverseRepairYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ReverseRepairYNAnswerID))
            params.Add(ParameterHelper.CreateParameter("SIMIMEINo", SqlDbType.VarChar, ParameterDirection.Input, SIMIMEINo))
            params.Add(ParameterHelper.CreateParameter("SIMRecoveredYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SIMRecoveredYNAnswerID))

            Dim result As New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_CheckIn", .RootName = "SalesOrderLine_CheckIn", .Parameters = params, .ProcType = Constants.Enums.ProcType.PROCESS}
            ' In web mode a call without WebUID is finalised with no user, no timing and no error,
            ' with the last flag True, and it never reaches the database.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If
            If WebUID.HasValue Then
                ' Fetches the web user's security row. A failed lookup returns its
                ' ExtendedErrorMessage without running the procedure.
                Dim securityCacheItem As CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not securityCacheItem.Success Then
                    result.Finalise(userName, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                ' Reads row 0, which relies on a successful lookup returning at least one row. The
                ' user name is then passed to every later Finalise call.
                userName = securityCacheItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' Queries full-access security for the fixed value 523 and the user's role ID. A
                ' failed query returns its error, and an empty result is treated as permission
                ' denied below.
                securityCacheItem = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, securityCacheItem.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If Not securityCacheItem.Success Then
                    result.Finalise(userName, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                If GeneralHelpers.IsEmpty(securityCacheItem.Data) Then
                    result.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If
            End If

            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection
            Dim comm As New SqlCommand
            ' Ticks are taken before the connection opens, so the timing passed to Finalise
            ' includes connect time.
            Dim startTicks As Long = DateTime.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try
                ' A failed open becomes a general Exception carrying ConnectionError, so the
                ' generalEx handler below reports it.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                comm.Connection = conn.Conn
                comm.CommandType = CommandType.StoredProcedure
                ' The timeout comes from the data layer's per-procedure setting rather than the
                ' command default.
                comm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_CheckIn)
                comm.CommandText = result.ProcName
                comm.Parameters.AddRange(params.ToArray)
                ' The handler must be attached before ExecuteNonQuery, otherwise messages raised
                ' during execution are lost.
                AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                comm.ExecuteNonQuery()
                ' A NULL output parameter comes back as DBNull, which DirectCast to Integer?
                ' cannot convert, so it is mapped to Nothing explicitly.
                If comm.Parameters("@SalesOrderLineID").Value Is DBNull.Value Then
                    result.ReturnValue = Nothing
                Else
                    result.ReturnValue = DirectCast(comm.Parameters("@SalesOrderLineID").Value, Integer?)
                End If
                ' The web-cache expiry with the fixed value 16337 is saved only when not running
                ' in web mode, and only after the procedure succeeds.
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(16337)
                End If
                result.Finalise(userName, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlException
                ' SqlException is caught before Exception so SQL errors reach the SQL-specific
                ' Finalise argument; reversing the order would send them to the general one.
                result.Finalise(userName, startTicks, Nothing, Nothing, sqlEx, False)
            Catch generalEx As Exception
                result.Finalise(userName, startTicks, Nothing, generalEx, Nothing, False)
            Finally
                ' Attached whether the call succeeded or failed, so server messages are available
                ' for diagnosing errors too.
                result.Information = _infoMessage
                If comm.Connection IsNot Nothing Then
                    ' Detaching keeps the handler from staying on the connection after this call.
                    RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Process-related cache is expired after every attempted execution, successful or
                ' not.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
                comm.Dispose()
            End Try
            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Appends each server message as its own line to the buffer created for the current call.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
