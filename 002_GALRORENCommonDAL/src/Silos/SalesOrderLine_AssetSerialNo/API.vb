' Runs one stored procedure that processes a sales order line's asset serial number and returns
' the outcome as a ProcResult. Execute builds four parameters, opens a connection from the stored
' credentials and runs the procedure. It then reads SalesOrderLineID back as the return value.
' While the command runs, Proc_InfoMessage is attached to the connection's InfoMessage event and
' collects server messages into _infoMessage. Errors are caught and recorded through Finalise
' rather than thrown. Cleanup always detaches the handler, expires process-related cache, closes
' the connection and hides the hourglass.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNo
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient


Namespace Silos.SalesOrderLine_AssetSerialNo

    Public Class API

        ''' <summary>
        ''' Captured once at construction; every Execute opens its connection with these values.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute, filled by Proc_InfoMessage, then handed to the
        ''' result as Information.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        ''' <summary>
        ''' Created empty in the constructor, and nothing in this class adds to it.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New Concurrent.BlockingCollection(Of Framework.CacheItem)
            CacheName = "SalesOrderLine_AssetSerialNo"
            _appDbCredentials = appDbCredentials
        End Sub


        <System.Runtime.CompilerServices.IndexerName("CacheExists")>
        Default Public Overloads ReadOnly Property Item(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry has this ID; zero matches or duplicate matches
                ' both give False.
                Return CacheItemList.Where(Function(ci) ci.CacheItemID = id).Count = 1
            End Get
        End Property


        ''' <summary>
        ''' Arguments left as Nothing are passed through to CreateParameter unchanged. Database
        ''' errors end up on the returned result, not as exceptions.
        ''' </summary>
        Public Function Execute(Optional ByVal AssetID As Integer? = Nothing, Optional ByVal NewAssetSerialNo As String = Nothing, Optional ByVal SalesOrderLineID As Integer? = Nothing, Optional ByVal IsIgnoreIsInStock As Boolean = False) As ProcResult

            Dim SQLParameters As New List(Of SqlParameter)

            Dim Username As String = Nothing

            ' Stamped before any work, so it is updated even when the call later fails.
            APSV.LastActivityDateTime = Date.Now

            Try

                'SQLParameters
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("NewAssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, NewAssetSerialNo))
                ' InputOutput, so the value the procedure writes back can be read after
                ' ExecuteNonQuery. The lookup below uses "@SalesOrderLineID", so the name this
                ' produces must match it.
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderLineID))
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("IsIgnoreIsInStock", SqlDbType.Bit, ParameterDirection.Input, IsIgnoreIsInStock))

                'MasterDataExtraProps
                Dim MasterData As New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_AssetSerialNo", .RootName = "SalesOrderLine_AssetSerialNo", .Parameters = SQLParameters, .ProcType = Enums.ProcType.PROCESS}

                ' The outer Finally hides it again even if something below throws.
                APSV.ShowDALHourGlass?.Invoke()

                'Connection and Command
                Dim Connection As New Framework.Connection
                Dim SQLCom As New SqlCommand

                ' Start time in ticks, passed to Finalise on every outcome.
                Dim QueryStart As Long = Date.Now.Ticks

                ' A new builder per call, so messages from an earlier call are not carried over.
                _infoMessage = New Text.StringBuilder
                Try

                    ' A failed open becomes a plain Exception carrying the connection's error
                    ' text, so it lands in the general catch below.
                    If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)

                    SQLCom.Connection = Connection.Conn
                    SQLCom.CommandType = CommandType.StoredProcedure
                    SQLCom.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_AssetSerialNo)
                    SQLCom.CommandText = MasterData.ProcName

                    SQLCom.Parameters.AddRange(SQLParameters.ToArray)

                    ' Attached only for this call and removed in Finally, so the connection does
                    ' not keep writing into this instance's builder.
                    AddHandler SQLCom.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    SQLCom.ExecuteNonQuery()

                    ' A DBNull output becomes Nothing; otherwise the boxed integer is unboxed into
                    ' Integer?, so 512 written by the procedure gives ReturnValue 512.
                    If SQLCom.Parameters("@SalesOrderLineID").Value Is DBNull.Value Then
                        MasterData.ReturnValue = Nothing
                    Else
                        MasterData.ReturnValue = DirectCast(SQLCom.Parameters("@SalesOrderLineID").Value, Integer?)
                    End If

                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21941)

                    MasterData.Finalise(Username, QueryStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException

                    ' SqlExceptions go into a different Finalise argument than other exceptions,
                    ' so the result can tell them apart.
                    MasterData.Finalise(Username, QueryStart, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    MasterData.Finalise(Username, QueryStart, Nothing, ex, Nothing, False)

                Finally

                    ' Set on every outcome, so a failed call still returns any messages the server
                    ' sent before failing.
                    MasterData.Information = _infoMessage
                    If Not SQLCom.Connection Is Nothing Then RemoveHandler SQLCom.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Process-related cache is expired after every attempt, successful or not.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Not Connection Is Nothing Then Connection.CloseConn()
                    Connection.Dispose()

                End Try

                ' Returned for success and for caught errors alike; callers inspect the result
                ' rather than catching.
                Return MasterData

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try


        End Function


        ''' <summary>
        ''' Adds each server message as its own line in the builder for the current call.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            Me._infoMessage.AppendLine(e.Message)
        End Sub

    End Class


End Namespace
