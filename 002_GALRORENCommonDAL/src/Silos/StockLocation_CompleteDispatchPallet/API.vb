' Runs one stored procedure that completes a dispatch pallet for a stock location and returns the
' outcome as a ProcResult. Execute builds the single input parameter and opens a connection with
' the stored credentials. It runs the procedure as a non-query while Proc_InfoMessage collects
' server info messages into a shared StringBuilder, which the result then carries. Success, SQL
' failures and other failures all finish the result through Finalise. The finally blocks then
' expire process-related cache, close the connection and hide the busy indicator.
Imports System.Collections.Concurrent
Imports System.Text
Imports System.Threading
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_CompleteDispatchPallet

    Public Class API

#Region " Class Variables "

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocation_CompleteDispatchPallet"

#End Region

#Region " Properties "

        'Flag to indicate whether a certain ID exists in the cache
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has the ID, so no match and duplicate
                ' matches both give False; each call scans the whole collection.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Private Variables "

        ''' <summary>
        ''' Recreated at the start of each database call and filled by Proc_InfoMessage while the
        ''' handler is attached; the result takes it in the inner Finally.
        ''' </summary>
        Private _infoMessage As StringBuilder

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Makes a call to the usp_ProcessStockLocation_CompleteDispatchPallet proc
        ''' </summary>
        Public Function Execute(Optional ByVal DispatchPalletStockLocationID As Int32? = Nothing) As ProcResult

            Dim pList = New Generic.List(Of SqlParameter)
            Dim appErrors As String = Nothing

            ' The activity timestamp is updated before any work, so it changes even when the call
            ' later fails.
            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' The parameter is always added; when no ID is supplied its value is Nothing.
                pList.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchPalletStockLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchPalletStockLocationID))

                Dim pResult As New ProcResult
                pResult.ProcName = "usp_ProcessStockLocation_CompleteDispatchPallet"
                pResult.RootName = "StockLocation_CompleteDispatchPallet"
                pResult.Parameters = pList
                pResult.ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS

                APSV.ShowDALHourGlass?.Invoke()

                Dim Conn As New Connection
                Dim Cmd As New SqlCommand
                Dim queryStart As Long = DateTime.Now.Ticks

                _infoMessage = New StringBuilder
                Try
                    'Try and opens connection; will throw an exception if it fails
                    If Not Conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) Then
                        ' A failed open becomes an ordinary Exception carrying the connection
                        ' error, which the general Catch turns into a finalised result instead of
                        ' letting it escape.
                        Throw (New Exception(Conn.ConnectionError))
                    End If

                    'Run SP
                    Cmd.Connection = Conn.Conn
                    Cmd.CommandType = CommandType.StoredProcedure
                    Cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessStockLocation_CompleteDispatchPallet) 'Check AppSetting table for an applicable timeout override
                    Cmd.CommandText = pResult.ProcName
                    Cmd.Parameters.AddRange(pList.ToArray)

                    ' Attached before execution so messages raised during the call are captured,
                    ' and removed again in the inner Finally.
                    AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    'Call the SP
                    Cmd.ExecuteNonQuery()

                    'Update Web cache
                    If Not APSV.IsWeb Then
                        ' Only non-web runs record a web cache expiry, and only after the
                        ' procedure completed without throwing.
                        APSV.DataLayer.DBWebCacheExpiry.Save(20624)
                    End If

                    'Save result and show any errors against on the form.
                    pResult.Finalise(appErrors, queryStart)

                Catch ex As SqlException
                    ' SQL errors go through the named sqlException argument; all other exceptions
                    ' go through the fourth argument.
                    pResult.Finalise(appErrors, queryStart, sqlException:=ex)
                Catch ex As Exception
                    pResult.Finalise(appErrors, queryStart, Nothing, ex)
                Finally
                    pResult.Information = _infoMessage
                    If Cmd.Connection IsNot Nothing Then
                        RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Process-related cache is expired whether the procedure succeeded or failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Conn IsNot Nothing Then
                        Conn.CloseConn()
                    End If
                    Conn.Dispose()
                End Try

                Return pResult

            Finally
                ' The outer Finally hides the busy indicator even when the call throws before the
                ' inner Try is reached, matching the show call made inside the outer Try.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

End Namespace
