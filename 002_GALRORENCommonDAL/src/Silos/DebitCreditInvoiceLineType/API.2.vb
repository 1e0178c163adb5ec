Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DebitCreditInvoiceLineType

	Partial Public Class API

    ''' <summary>
    ''' Inserts or updates through usp_SaveDebitCreditInvoiceLineType. The ID the procedure writes
    ''' back is returned in ReturnValue.
    ''' </summary>
    Public Function Save(DebitCreditInvoiceLineTypeID As Nullable(Of Integer), InvoiceTypeID As Nullable(Of Integer), IsNCRRefReq As Boolean, LineTypeName As String, NominalCodeID As Nullable(Of Integer)) As Framework.ProcResult
      Dim Params As New List(Of SqlClient.SqlParameter)
      Dim caller As String = Nothing

      Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        ' InputOutput lets the procedure write the saved row's ID back into this same parameter,
        ' which is read after the call.
        Params.Add(Helpers.ParameterHelper.CreateParameter("DebitCreditInvoiceLineTypeID", SqlDbType.Int, ParameterDirection.InputOutput, DebitCreditInvoiceLineTypeID))
        Params.Add(Helpers.ParameterHelper.CreateParameter("InvoiceTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceTypeID))
        Params.Add(Helpers.ParameterHelper.CreateParameter("IsNCRRefReq", SqlDbType.Bit, ParameterDirection.Input, IsNCRRefReq))
        Params.Add(Helpers.ParameterHelper.CreateParameter("LineTypeName", SqlDbType.VarChar, ParameterDirection.Input, LineTypeName))
        Params.Add(Helpers.ParameterHelper.CreateParameter("NominalCodeID", SqlDbType.Int, ParameterDirection.Input, NominalCodeID))

        Dim Result As New Framework.ProcResult With {
          .ProcName = "usp_SaveDebitCreditInvoiceLineType",
          .RootName = "DebitCreditInvoiceLineType",
          .Parameters = Params,
          .ProcType = Constants.Enums.ProcType.SAVE
        }

        Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim Conn As New Framework.Connection
        Dim SqlCommand As SqlClient.SqlCommand
        Dim StartTicks As Long = Date.Now.Ticks

        Try
          If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(Conn.ConnectionError)
          End If

          SqlCommand = New SqlClient.SqlCommand With {
            .Connection = Conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = Helpers.APSV.DataLayer.GetQueryTimeout(22172),
            .CommandText = Result.ProcName
          }
          SqlCommand.Parameters.AddRange(Params.ToArray)

          'Execute the query
          SqlCommand.ExecuteNonQuery()

          'Get the return value
          If SqlCommand.Parameters("@DebitCreditInvoiceLineTypeID").Value Is DBNull.Value Then
            ' A missing ID counts as a failed save and is reported through Finalise like any other
            ' exception.
            Throw New Exception("No value was returned for DebitCreditInvoiceLineTypeID")
          Else
            Result.ReturnValue = DirectCast(SqlCommand.Parameters("@DebitCreditInvoiceLineTypeID").Value, Integer?)
          End If

          Result.Finalise(caller, StartTicks, Nothing, Nothing, Nothing, False)
        Catch ex As SqlClient.SqlException
          Result.Finalise(caller, StartTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          Result.Finalise(caller, StartTicks, Nothing, ex, Nothing, False)
        Finally
          'Expire any related cache items
          CacheExpiry.ExpireSaveRelatedCache()

          ' Caches are cleared before the connection closes. Both steps run whether the save
          ' succeeded or not, so the next Get rereads from the database.
          If Conn IsNot Nothing Then Conn.CloseConn()
          Conn.Dispose()
        End Try

        ' Errors are not rethrown, so callers must check this result.
        Return Result
      Finally
        Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Deletes by ID. No output is read, so ReturnValue is not set by this method.
    ''' </summary>
    Public Function Delete(DebitCreditInvoiceLineTypeID As Nullable(Of Integer)) As Framework.ProcResult
      Dim Params As New List(Of SqlClient.SqlParameter)
      Dim caller As String = Nothing

      Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        ' Input only, because the delete procedure sends nothing back.
        Params.Add(Helpers.ParameterHelper.CreateParameter("DebitCreditInvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, DebitCreditInvoiceLineTypeID))

        Dim Result As New Framework.ProcResult With {
          .ProcName = "usp_DeleteDebitCreditInvoiceLineType",
          .RootName = "DebitCreditInvoiceLineType",
          .Parameters = Params,
          .ProcType = Constants.Enums.ProcType.DELETE
        }

        Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim Conn As New Framework.Connection
        Dim StartTicks As Long = Date.Now.Ticks

        Try
          If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(Conn.ConnectionError)
          End If

          Dim SqlCommand As New SqlClient.SqlCommand With {
            .Connection = Conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = Helpers.APSV.DataLayer.GetQueryTimeout(22166),
            .CommandText = Result.ProcName
          }
          SqlCommand.Parameters.AddRange(Params.ToArray)

          'Execute the query
          SqlCommand.ExecuteNonQuery()

          Result.Finalise(caller, StartTicks, Nothing, Nothing, Nothing, False)
        Catch ex As SqlClient.SqlException
          Result.Finalise(caller, StartTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          Result.Finalise(caller, StartTicks, Nothing, ex, Nothing, False)
        Finally
          'Expire any related cache items
          CacheExpiry.ExpireDeleteRelatedCache()

          ' Related caches have already been cleared above, even if the delete failed.
          If Conn IsNot Nothing Then Conn.CloseConn()
          Conn.Dispose()
        End Try

        Return Result
      Finally
        Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

End Namespace
