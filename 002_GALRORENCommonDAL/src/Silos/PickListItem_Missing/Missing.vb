' Marks a pick list item as missing, or undoes that, by running the
' usp_ProcessPickListItem_Missing stored procedure. Execute opens a connection from the
' credentials given to the constructor. While the command runs, Proc_InfoMessage gathers the
' server's info messages. Failures are handed to a ProcResult along with the timing and those
' messages, and the result is returned rather than thrown. After every attempt, CacheExpiry
' empties four pick list data layer caches, so later reads go back to the database.
Option Strict Off

Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.PickListItem_Missing
Public Class API

#Region "Cache"

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PickListItem_Missing"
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
    ''' Execute sets this to a new builder each time it starts, and Proc_InfoMessage appends to
    ''' whichever builder is current.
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
    ''' Errors raised while opening or running the command are caught and stored in the returned
    ''' ProcResult, so the caller should inspect the result rather than wait for an exception.
    ''' </summary>
    Public Function Execute(Optional ByVal PickListItemID As Integer? = Nothing, Optional ByVal Undo As Boolean = False) As ProcResult
        ' Parameters
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim tableName As String = Nothing

        Common.Helpers.APSV.LastActivityDateTime = Now
        Try

            parameters.Add(Helpers.ParameterHelper.CreateParameter("PickListItemID", SqlDbType.Int, ParameterDirection.Input, PickListItemID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))



            ' Execution
            Dim ignoreException As Boolean = False
            Dim ignoreDuplicates As Boolean = False

            Dim result As New Framework.ProcResult
            result.ProcName = "usp_ProcessPickListItem_Missing"
            result.RootName = "PickListItem_Missing"
            result.Parameters = parameters
            result.ProcType = Enums.ProcType.PROCESS

            ' The outer Finally hides the hourglass again, even when building the parameters or
            ' the inner block fails.
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New GALROREN.Common.DAL.Framework.Connection
            Dim cmd As New SqlClient.SqlCommand

            Dim startTime As Long = DateTime.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try

                ' OpenConn reports failure by returning False, so its error text is thrown here
                ' and recorded by the general Catch below.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure

                cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessPickListItem_Missing)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)

                ' The handler is attached before the command runs so that messages raised during
                ' execution are captured. Finally detaches it so the connection no longer calls
                ' this instance.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                ' No output parameters or return values

                result.Finalise(tableName, startTime)

            Catch sqlEx As SqlClient.SqlException
                ' SQL errors go to Finalise in their own argument together with ignoreDuplicates,
                ' while other errors go in the general argument with False.
                result.Finalise(tableName, startTime, Nothing, Nothing, sqlEx, ignoreDuplicates)

            Catch ex As Exception
                result.Finalise(tableName, startTime, Nothing, ex, Nothing, False)

            Finally

                result.Information = _infoMessage

                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' This runs in Finally, so the related caches are cleared whether the procedure
                ' succeeded or failed.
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

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class

Public Class CacheExpiry

    ''' <summary>
    ''' Empties the cache lists of the PickList, PickList_List, PickListItem and PickListItem_List
    ''' data layers held by APSV.DataLayer.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.PickListItem.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
    End Sub

End Class

End Namespace
