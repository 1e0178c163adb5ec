' Runs the stored procedure usp_ProcessStocktake_CalcTotals for a stocktake and returns a
' ProcResult that describes the outcome. Execute builds the StocktakeID and IsSystem parameters.
' In web mode it returns early when no WebUID is given, and when a WebUID is given it checks that
' user's role through DBUserRoleSecurity_IsFullAccess before touching the database. While the
' procedure runs, Proc_InfoMessage appends SQL info messages to _infoMessage, which is then copied
' into the result. Afterwards process-related caches are expired on every path that reaches the
' procedure call, and outside web mode a web cache expiry record is also saved.
Imports System.Text
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.Stocktake_CalcTotals
Public Class API
    ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "Stocktake_CalcTotals"

    ''' <summary>
    ''' True only when exactly one cached item has the given ID: zero matches or two duplicates both
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function Execute(
                           Optional ByVal StocktakeID As Integer? = Nothing,
                           Optional ByVal IsSystem As Boolean = False,
                           Optional ByVal WebUID As Integer? = Nothing
                           ) As Framework.ProcResult
        'Set up parameters
        Dim params As New List(Of SqlParameter)
        ' Stays Nothing unless a WebUID resolves to a user, so calls without a WebUID are
        ' finalised with no user name.
        Dim strCurrentUser As String = Nothing

        'Update last usage
        APSV.LastActivityDateTime = Date.Now

        ' The outer Try makes HideDALHourGlass run on every return, including the early ones
        ' before ShowDALHourGlass is called.
        Try
            'Set up parameters
            params.Add(Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
            params.Add(Helpers.ParameterHelper.CreateParameter("IsSystem", SqlDbType.Bit, ParameterDirection.Input, IsSystem))

            'Create ProcResult object
            Dim result As New Framework.ProcResult With {
                .ProcName = "usp_ProcessStocktake_CalcTotals",
                .RootName = "Stocktake_CalcTotals",
                .Parameters = params,
                .ProcType = Constants.Enums.ProcType.PROCESS}

            'exit early if necessary
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                ' In web mode without a WebUID, the result is finalised without opening a
                ' connection; this call differs from the others only in its last argument being
                ' True.
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            'Check Web Security
            If WebUID.HasValue Then
                'Passed in User Name for Logs
                Dim res As DAL.Framework.CacheItem

                ' A failed user lookup returns the lookup's own error message.
                res = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not res.Success Then
                    result.Finalise(strCurrentUser, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If

                ' Reads the first row only; the role ID for the check below comes from that same
                ' row.
                strCurrentUser = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                'Passed in User Role ID
                res = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523,
                                                                         res.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not res.Success Then
                    result.Finalise(strCurrentUser, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                ' A successful but empty result means the user's role lacks access, so the call is
                ' refused before the procedure runs.
                If GeneralHelpers.IsEmpty(res.Data) Then
                    result.Finalise(strCurrentUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return result
                End If
            End If
            APSV.ShowDALHourGlass?.Invoke()

            'Execute stored procedure and log info/errors
            Dim dbConn As New Framework.Connection
            Dim cmd As New SqlCommand
            ' Ticks are taken before the connection opens, so the timing passed to Finalise
            ' includes connect time.
            Dim loadStartTime As Long = DateTime.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                ' A failed open is turned into an exception, so it is finalised by the general
                ' Catch with the connection's error text.
                If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(dbConn.ConnectionError)
                End If
                cmd.Connection = dbConn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStocktake_CalcTotals)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(params.ToArray)
                ' The handler is attached before execution so that messages raised during the
                ' procedure reach _infoMessage.
                AddHandler cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                cmd.ExecuteNonQuery()

                'Cache Expire
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(21304)
                End If

                'Return proc results
                result.Finalise(strCurrentUser, loadStartTime, Nothing, Nothing, Nothing, False)
            Catch ex1 As SqlException
                ' SQL errors and other exceptions are passed to Finalise in different argument
                ' positions.
                result.Finalise(strCurrentUser, loadStartTime, Nothing, Nothing, ex1, False)
            Catch ex As Exception
                result.Finalise(strCurrentUser, loadStartTime, Nothing, ex, Nothing, False)
            Finally
                ' Collected messages are attached even when the call failed.
                result.Information = _infoMessage
                ' When OpenConn failed, cmd.Connection was never set, so there is no handler to
                ' remove.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Process-related caches are expired whether or not the procedure succeeded.
                CacheExpiry.ExpireProcessRelatedCache()
                If dbConn IsNot Nothing Then dbConn.CloseConn()
                dbConn.Dispose()
            End Try

            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
    ''' <summary>
    ''' Each info message is appended on its own line to the builder created for the current Execute
    ''' call.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace
