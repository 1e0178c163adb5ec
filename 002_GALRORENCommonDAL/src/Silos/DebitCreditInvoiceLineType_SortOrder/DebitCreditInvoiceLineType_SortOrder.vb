' Saves the sort order of one debit/credit invoice line type through a stored procedure and hands
' back the outcome as a ProcResult rather than an exception. API.Save builds the parameters, opens
' a Framework.Connection from the credentials given to the constructor, runs the procedure, and
' takes the line type ID from the in/out parameter as the return value. Whether the save succeeds
' or fails, its Finally block has CacheExpiry empty the cache lists of eight related silos and
' then closes the connection. The global hourglass delegates wrap the whole call.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DebitCreditInvoiceLineType_SortOrder

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Cache "

        ''' <summary>
        ''' Declared Friend so that CacheExpiry classes in this assembly can empty it, as the one
        ''' below does for other silos.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "DebitCreditInvoiceLineType_SortOrder"
        ''' <summary>
        ''' True only when exactly one cached item carries the id, so no match and an id stored
        ''' twice both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
            ' No Setter required.
        End Property

#End Region

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Errors from opening the connection or running the procedure are caught and folded into
        ''' the result. A failure while building the parameters has no Catch and reaches the caller.
        ''' </summary>
        Public Function Save(DebitCreditInvoiceLineTypeID As Integer?, SortOrder As Integer?) As ProcResult

            Dim parameters As New List(Of SqlClient.SqlParameter)

            Dim ErrorMessage As String = Nothing
            Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("DebitCreditInvoiceLineTypeID", SqlDbType.Int, ParameterDirection.InputOutput, DebitCreditInvoiceLineTypeID))
                parameters.Add(ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))

                Dim result As New ProcResult With {
                    .ProcName = "usp_SaveDebitCreditInvoiceLineType_SortOrder",
                    .RootName = "DebitCreditInvoiceLineType_SortOrder",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.SAVE}

                ' Show the hour glass.
                Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' Swap right on up to the database.
                Dim dbConn As New Framework.Connection()
                Dim cmd As SqlClient.SqlCommand

                ' Taken before the connection opens, so the span up to Finalise covers connecting
                ' as well as the run.
                Dim startTicks As Long = Date.Now.Ticks

                Try

                    ' Open connection.
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' Turns a failed open into an exception, so it follows the general catch
                        ' path with the connection's error text as its message.
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = dbConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDebitCreditInvoiceLineType_SortOrder),
                        .CommandText = result.ProcName}

                    ' Add the parameters.
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Now run the query.
                    cmd.ExecuteNonQuery()
                    ' Now sort out database returned parameters.
                    If cmd.Parameters("@DebitCreditInvoiceLineTypeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DebitCreditInvoiceLineTypeID")
                    ' Only reached when the procedure sent a value back, because a DBNull has
                    ' already thrown into the general catch.
                    result.ReturnValue = cmd.Parameters("@DebitCreditInvoiceLineTypeID").Value

                    result.Finalise(ErrorMessage, startTicks)

                Catch sqL_Err As SqlClient.SqlException
                    ' ErrorMessage is still Nothing here, as it is in the other two Finalise
                    ' calls; the three calls differ only in which exception is passed.
                    result.Finalise(ErrorMessage, startTicks, sqlException:=sqL_Err)
                Catch ex As Exception
                    result.Finalise(ErrorMessage, startTicks, exception:=ex)
                Finally
                    ' Regardless of results - 
                    ' expire the cache instances for those
                    ' registered to be expired by this CRUD activity.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If dbConn IsNot Nothing Then dbConn.CloseConn()
                    dbConn.Dispose()
                End Try

                Return result

            Finally
                ' Hide the hour glass.
                Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Called from Save's Finally, so these eight cache lists are emptied even when the save
        ''' fails.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType_List.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheItemList)
        End Sub

    End Class

End Namespace
