' Runs the dispatch-order import validation procedure for one DispatchOrderID and returns the
' outcome as a ProcResult, without throwing database errors. Execute opens a connection from the
' stored credentials and sends InfoMessage events to _infoMessage through Proc_InfoMessage. Its
' Finally blocks always attach the messages, call CacheExpiry, close the connection and hide the
' hourglass shown before the call.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchOrderImport_Validate

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by Execute and Proc_InfoMessage and renewed on each call, so it carries only the
        ''' current run's messages.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DispatchOrderImport_Validate"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' One match gives True; none, or a duplicated id giving Count 2, gives False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Only errors from connecting or executing are captured in the result; an error while
        ''' building the parameter reaches the caller.
        ''' </summary>
        Public Function Execute(Optional ByVal DispatchOrderID As Integer? = Nothing) As ProcResult
            Dim retVal As ProcResult
            Dim _Parameters As New List(Of SqlParameter)
            ' Never set, so Finalise always receives Nothing as the key.
            Dim cacheKey As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                _Parameters.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))

                retVal = New ProcResult With {
                    .ProcName = "usp_ProcessDispatchOrderImport_Validate",
                    .RootName = "DispatchOrderImport_Validate",
                    .Parameters = _Parameters,
                    .ProcType = ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim dbConnection As New Connection
                Dim sqlCmd As New SqlCommand
                Dim epoch As Long = DateTime.Now.Ticks

                _infoMessage = New StringBuilder
                Try
                    ' OpenConn returns False instead of throwing, so this raises an exception
                    ' carrying ConnectionError for the general Catch.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                    _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If
                    sqlCmd.Connection = dbConnection.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDispatchOrderImport_Validate)
                    sqlCmd.CommandText = retVal.ProcName
                    sqlCmd.Parameters.AddRange(_Parameters.ToArray())

                    ' Hooked up before execution so that messages raised during the procedure are
                    ' gathered.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    sqlCmd.ExecuteNonQuery()

                    retVal.Finalise(cacheKey, epoch, Nothing, Nothing, Nothing, False)
                Catch sex As SqlException
                    ' Caught before Exception so that database errors fill their own Finalise
                    ' slot.
                    retVal.Finalise(cacheKey, epoch, Nothing, Nothing, sex, False)
                Catch ex As Exception
                    retVal.Finalise(cacheKey, epoch, Nothing, ex, Nothing, False)
                Finally
                    retVal.Information = _infoMessage
                    If sqlCmd.Connection IsNot Nothing Then
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' The CacheExpiry in this folder clears nothing, so no caches are emptied
                    ' here.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose()
                End Try
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

            Return retVal
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
