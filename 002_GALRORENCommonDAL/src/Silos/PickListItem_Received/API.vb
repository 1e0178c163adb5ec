' Records a pick list item as received by running usp_ProcessPickListItem_Received with a stock
' location name, item id, unexpected flag and pick list id. The item id goes in both ways, and
' whatever value the procedure leaves there becomes the ProcResult ReturnValue. Execute opens a
' connection from the stored credentials and collects server info messages through
' Proc_InfoMessage while the command runs. On success it also saves a web cache expiry entry when
' the process is not running as web. Errors are recorded in the returned ProcResult. Related
' caches are cleared and the connection is closed in Finally, whatever the outcome.
Option Strict Off

Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants

Namespace Silos.PickListItem_Received
Public Class API

#Region "Cache"

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PickListItem_Received"
    ''' <summary>
    ''' This is True only when exactly one entry has the id; zero entries or duplicate entries both
    ''' give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "Private declarations"

    Private _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Execute replaces this with a new builder on each call, and Proc_InfoMessage appends to the
    ''' current one.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

#End Region

#Region "Constructors"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Default Instance methods"

    ''' <summary>
    ''' Failures after the connection attempt starts are not thrown but stored in the returned
    ''' ProcResult. On success, ReturnValue carries the item id read back from the procedure.
    ''' </summary>
    Public Function Execute(Optional ByVal ItemStockLocationName As String = Nothing, Optional ByVal PickListItemID As Integer? = Nothing, Optional ByVal IsUnexpected As Boolean = False, Optional ByVal PickListID As Integer? = Nothing) As ProcResult
        ' Parameters
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim tableName As String = Nothing

        Common.Helpers.APSV.LastActivityDateTime = Now
        Try

            parameters.Add(Helpers.ParameterHelper.CreateParameter("ItemStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ItemStockLocationName))
            ' The parameter is InputOutput, so the caller can pass an id or Nothing and then read
            ' back whatever value the procedure sets.
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PickListItemID", SqlDbType.Int, ParameterDirection.InputOutput, PickListItemID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("IsUnexpected", SqlDbType.Bit, ParameterDirection.Input, IsUnexpected))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PickListID", SqlDbType.Int, ParameterDirection.Input, PickListID))

            ' Execution
            Dim ignoreException As Boolean = False
            Dim ignoreDuplicates As Boolean = False

            Dim result As New Framework.ProcResult
            result.ProcName = "usp_ProcessPickListItem_Received"
            result.RootName = "PickListItem_Received"
            result.Parameters = parameters
            result.ProcType = Enums.ProcType.PROCESS

            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New GALROREN.Common.DAL.Framework.Connection
            Dim cmd As New SqlClient.SqlCommand

            Dim startTime As Long = DateTime.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try

                ' OpenConn returns False instead of throwing, so its error text is thrown here and
                ' caught by the general Catch.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure

                cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessPickListItem_Received)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)

                ' Attached before execution so messages raised during the call are collected, and
                ' detached in Finally.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Afterwards, the @PickListItemID output is read by that name: DBNull gives a
                ' Nothing ReturnValue and any other value is converted to Integer?.
                cmd.ExecuteNonQuery()

                ' Get output parameters
                If cmd.Parameters("@PickListItemID").Value Is DBNull.Value Then result.ReturnValue = Nothing Else result.ReturnValue = CType(cmd.Parameters("@PickListItemID").Value, Integer?)

                ' Only non-web processes save this entry, always passing the fixed value 20500. If
                ' Save throws, the general Catch records the error and Finalise is not called with
                ' a success.
                If Not Common.Helpers.APSV.IsWeb Then
                    Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20500)
                End If

                result.Finalise(tableName, startTime)

            Catch sqlEx As SqlClient.SqlException
                ' SQL errors go to Finalise in their own argument with ignoreDuplicates, while
                ' other errors go in the general argument with False.
                result.Finalise(tableName, startTime, Nothing, Nothing, sqlEx, ignoreDuplicates)

            Catch ex As Exception
                result.Finalise(tableName, startTime, Nothing, ex, Nothing, False)

            Finally

                result.Information = _infoMessage

                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' This runs in Finally, so related caches are cleared on both success and failure.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            Return result
        
        Finally

            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        
        End Try

    End Function

#End Region

#Region "Private helper methods"

    ''' <summary>
    ''' Appends each server message on its own line to the builder that the current Execute call
    ''' created.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
