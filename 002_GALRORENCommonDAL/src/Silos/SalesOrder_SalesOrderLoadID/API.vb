' Stores a SalesOrderLoadID against a sales order by running usp_SaveSalesOrder_SalesOrderLoadID
' and returning a ProcResult. Save builds the parameters, opens a connection with the
' constructor's credentials, executes the procedure and reads the sales order ID back from its
' in-out parameter. Errors are folded into the result through Finalise instead of being thrown.
' Related cache expiry runs afterwards whether the save worked or not.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrder_SalesOrderLoadID

    Public Class API

#Region " Declarations "

        Dim _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrder_SalesOrderLoadID"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; Save never adds anything to
        ''' CacheItemList.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Methods "

        Public Function Save(SalesOrderID As Integer?, SalesOrderLoadID As Integer?) As ProcResult

            Dim Parameters As New List(Of SqlClient.SqlParameter)
            Dim BatchCommandText As String = Nothing
            Dim r As ProcResult

            Common.Helpers.APSV.LastActivityDateTime = Date.Now

            ' Exceptions thrown before r is built, such as during parameter creation, are not
            ' caught and propagate; the outer Finally still hides the busy indicator.
            Try

                ' SalesOrderID is in-out so the procedure can hand back the ID it saved, which is
                ' read after execution.
                Parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))
                Parameters.Add(ParameterHelper.CreateParameter("SalesOrderLoadID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLoadID))

                r = New ProcResult With {
                    .ProcName = "usp_SaveSalesOrder_SalesOrderLoadID",
                    .RootName = "SalesOrder_SalesOrderLoadID",
                    .Parameters = Parameters,
                    .ProcType = ProcType.SAVE
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim BD As Connection = New Connection
                Dim SCR As SqlCommand
                Dim LoadStart As Long = Date.Now.Ticks

                Try

                    If Not BD.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(BD.ConnectionError)
                    End If

                    SCR = New SqlCommand With {
                        .Connection = BD.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSalesOrder_SalesOrderLoadID),
                        .CommandText = r.ProcName
                    }
                    SCR.Parameters.AddRange(Parameters.ToArray)
                    SCR.ExecuteNonQuery()

                    ' A DBNull return is turned into an exception, which the general Catch below
                    ' records in the result instead of letting it reach the caller.
                    If SCR.Parameters("@SalesOrderID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for SalesOrderID")
                    Else
                        r.ReturnValue = SCR.Parameters("@SalesOrderID").Value
                    End If

                    ' Outside web mode a fixed code is also recorded through DBWebCacheExpiry.
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(20487)
                    End If

                    r.Finalise(BatchCommandText, LoadStart)

                Catch sqlex As SqlClient.SqlException
                    r.Finalise(BatchCommandText, LoadStart, Nothing, Nothing, sqlex, Nothing)
                Catch ex As Exception
                    r.Finalise(BatchCommandText, LoadStart, Nothing, ex)
                Finally
                    ' Runs in Finally, so related cache is expired after success and failure
                    ' alike, before the connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If BD IsNot Nothing Then
                        BD.CloseConn()
                    End If
                    BD.Dispose()
                End Try

                Return r

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

End Namespace
