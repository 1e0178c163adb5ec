Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Asset_Destroy

''' <summary>
''' Marks one asset as destroyed, by serial number, consignment client and date, through
''' usp_ProcessAsset_Destroy. _infoMessage is a shared field, so one instance runs only one Execute
''' at a time.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder
    '-------------------------------------------------------------------------------------------
    ' Public Constructors
    '-------------------------------------------------------------------------------------------

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Asset_Destroy"

    ''' <summary>
    ''' True only when exactly one cached item has the id, so both none and duplicates give False.
    ''' Counting enumerates the collection without removing items.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Dim cnt As Integer = (From item In CacheItemList Where item.CacheItemID = id).Count
            Return cnt = 1
        End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    '-------------------------------------------------------------------------------------------
    ' Public Interface
    '-------------------------------------------------------------------------------------------

    Public Function Execute(Optional ByVal AssetSerialNo As String = Nothing, Optional ByVal ConsignmentClientID As Integer? = Nothing, Optional ByVal DestructionDate As Date? = Nothing) As ProcResult
        ' SQL and other errors from opening or running the procedure are recorded on the returned
        ' ProcResult through Finalise. Errors while building parameters still propagate.
        Dim dBParamList As New List(Of SqlClient.SqlParameter)
        Dim tranID As String = Nothing
        '- track time for last activity
        Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        ' This outer Try exists so the hourglass is hidden on every exit, even when parameter
        ' building throws first.
        Try
            '- build parameter list for the procedure
            dBParamList.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
            dBParamList.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
            ' SqlDbType.Date sends only the date part, so any time of day in DestructionDate is
            ' dropped.
            dBParamList.Add(ParameterHelper.CreateParameter("DestructionDate", SqlDbType.Date, ParameterDirection.Input, DestructionDate))

            '- specify the process parameters
            Dim procData As New ProcResult With {.ProcName = "usp_ProcessAsset_Destroy",
                                                 .RootName = "Asset_Destroy",
                                                 .Parameters = dBParamList,
                                                 .ProcType = Enums.ProcType.PROCESS}
            '- we now want to show an hourglass
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            '- create a new db connection object
            Dim dBConn As New Connection
            '- create a new command object
            Dim dBCmd As New SqlClient.SqlCommand
            '- get the time 
            Dim timeCommandExecuted As Long = DateTime.Now.Ticks
            '- new message handler
            _infoMessage = New Text.StringBuilder
            ' The start time was taken before connecting, so the reported timing includes connect
            ' time.
            Try
                '- get the connection from the pool
                If Not dBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    '- open failed, throw an exception to hit the catch
                    Throw New Exception(dBConn.ConnectionError)
                End If

                ' If opening fails, the command's connection stays Nothing and Finally skips
                ' RemoveHandler.
                dBCmd.Connection = dBConn.Conn
                '- set the command type for the sql which is the process name
                dBCmd.CommandType = CommandType.StoredProcedure
                '- adjust the query timeout
                dBCmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessAsset_Destroy)
                '- set the name of the sp
                dBCmd.CommandText = procData.ProcName
                '- add the parameter to the command
                dBCmd.Parameters.AddRange(dBParamList.ToArray)

                '- add the subroutine to handle the print statements
                AddHandler dBCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                '- run it without a reader just to return the status and output params
                dBCmd.ExecuteNonQuery()

                ' This step is reached only after ExecuteNonQuery returns, so a failed run records
                ' no web cache expiry. It uses the same 19359 as the timeout lookup.
                If Common.Helpers.APSV.IsWeb = False Then
                    '- indicate a cache expiry on sidebarcount if we are not running in a GALRORENWeb environment
                    Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(19359)
                End If

                '- indicate a successfull execution
                procData.Finalise(tranID, timeCommandExecuted)
            Catch exSql As SqlClient.SqlException
                '- SQL Error
                procData.Finalise(tranID, timeCommandExecuted, , , exSql)
            Catch ex As Exception
                '- General Error
                procData.Finalise(tranID, timeCommandExecuted, , ex, )
            Finally
                '- place the information captured into procinfor
                procData.Information = _infoMessage
                '- clear the print message handler
                If dBCmd.Connection IsNot Nothing Then
                    ' Detach so later messages on this connection object no longer reach this
                    ' instance.
                    RemoveHandler dBCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                '- clear caching on related items
                CacheExpiry.ExpireProcessRelatedCache()
                '- close the connection
                If (dBConn IsNot Nothing) Then
                    dBConn.CloseConn()
                End If
                ' Dispose runs on every path, after CloseConn.
                dBConn.Dispose()
            End Try

            '- get the procedure result
            Return procData
        Finally
            '- always hide the hourglass
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Each server message is added as one line. The builder is replaced before the handler is
    ''' attached, so each call collects only its own messages.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class

End Namespace
