' Saves one service contract's check-in settings through the usp_SaveServiceContract_CheckIn
' stored procedure and returns a ProcResult holding the saved key or the captured error. Save
' builds the parameter list and opens a connection with the credentials the constructor stored. It
' then runs the procedure, reads the key back, expires related caches and closes the connection
' whatever the outcome. Exceptions raised inside the inner Try are not rethrown; Finalise records
' them on the ProcResult, so callers must inspect it rather than wait for a throw. The hourglass
' callbacks bracket the whole call.
#Region " Imports "

Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants.Enums

#End Region

Namespace Silos.ServiceContract_CheckIn
Partial Public Class API

#Region " Write Functions "

   ''' <summary>
   ''' ServiceContractID travels as InputOutput, so ReturnValue is the value the procedure writes
   ''' back, not the one passed in; the nullable type lets callers pass Nothing.
   ''' </summary>
   Public Function Save(ByVal ServiceContractID As Int32?, ByVal IsAssetModelReq As Boolean, ByVal IsBadgeClientReq As Boolean, ByVal IsLabelClientReq As Boolean, ByVal IsManufacturerSerialNoReq As Boolean, ByVal IsModuleSerialNoReq As Boolean, ByVal IsAutoDestructionApprovedOnCheckIn As Boolean, ByVal IsCheckInPhotoReq As Boolean, ByVal IsManufacturerReq As Boolean, ByVal IsManufactureYearReq As Boolean, ByVal IsDestructionApprovalDuringProcessing As Boolean, ByVal IsAutoDestructionApprovedOnRepatAllOwnerExpired As Boolean, ByVal IsCannibaliseParts As Boolean, ByVal IsInServiceTesting As Boolean, ByVal IsRHD As Boolean, ByVal IsSIMRecoveryAtDestruction As Boolean, ByVal IsUseCase4 As Boolean) As ProcResult

      Dim parameterList As New List(Of SqlParameter)
      Dim uniqueName As String = Nothing

      'Set the LastActivityDateTime so that the time-out control will not activate
      APSV.LastActivityDateTime = DateTime.Now
      ' This outer Try exists so the hourglass is hidden in its Finally even when a step before
      ' the inner handler throws.
      Try

         'Setup up the Parameters Collection
         parameterList.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceContractID))
         ' Each flag is sent as a Bit input. The key is read back afterwards as
         ' "@ServiceContractID", so CreateParameter must produce that prefixed name.
         parameterList.Add(ParameterHelper.CreateParameter("IsAssetModelReq", SqlDbType.Bit, ParameterDirection.Input, IsAssetModelReq))
         parameterList.Add(ParameterHelper.CreateParameter("IsBadgeClientReq", SqlDbType.Bit, ParameterDirection.Input, IsBadgeClientReq))
         parameterList.Add(ParameterHelper.CreateParameter("IsLabelClientReq", SqlDbType.Bit, ParameterDirection.Input, IsLabelClientReq))
         parameterList.Add(ParameterHelper.CreateParameter("IsManufacturerSerialNoReq", SqlDbType.Bit, ParameterDirection.Input, IsManufacturerSerialNoReq))
         parameterList.Add(ParameterHelper.CreateParameter("IsModuleSerialNoReq", SqlDbType.Bit, ParameterDirection.Input, IsModuleSerialNoReq))
         parameterList.Add(ParameterHelper.CreateParameter("IsAutoDestructionApprovedOnCheckIn", SqlDbType.Bit, ParameterDirection.Input, IsAutoDestructionApprovedOnCheckIn))
         parameterList.Add(ParameterHelper.CreateParameter("IsCheckInPhotoReq", SqlDbType.Bit, ParameterDirection.Input, IsCheckInPhotoReq))
         parameterList.Add(ParameterHelper.CreateParameter("IsManufacturerReq", SqlDbType.Bit, ParameterDirection.Input, IsManufacturerReq))
         parameterList.Add(ParameterHelper.CreateParameter("IsManufactureYearReq", SqlDbType.Bit, ParameterDirection.Input, IsManufactureYearReq))
         parameterList.Add(ParameterHelper.CreateParameter("IsDestructionApprovalDuringProcessing", SqlDbType.Bit, ParameterDirection.Input, IsDestructionApprovalDuringProcessing))
         parameterList.Add(ParameterHelper.CreateParameter("IsAutoDestructionApprovedOnRepatAllOwnerExpired", SqlDbType.Bit, ParameterDirection.Input, IsAutoDestructionApprovedOnRepatAllOwnerExpired))
         parameterList.Add(ParameterHelper.CreateParameter("IsCannibaliseParts", SqlDbType.Bit, ParameterDirection.Input, IsCannibaliseParts))
         parameterList.Add(ParameterHelper.CreateParameter("IsInServiceTesting", SqlDbType.Bit, ParameterDirection.Input, IsInServiceTesting))
         parameterList.Add(ParameterHelper.CreateParameter("IsRHD", SqlDbType.Bit, ParameterDirection.Input, IsRHD))
         parameterList.Add(ParameterHelper.CreateParameter("IsSIMRecoveryAtDestruction", SqlDbType.Bit, ParameterDirection.Input, IsSIMRecoveryAtDestruction))
         parameterList.Add(ParameterHelper.CreateParameter("IsUseCase4", SqlDbType.Bit, ParameterDirection.Input, IsUseCase4))

         'Setup a new ProcResult Object - this will hold a return value and either an enumerable list or a dataset
         Dim pr As New ProcResult() With {
             .ProcName = "usp_SaveServiceContract_CheckIn",
             .RootName = "ServiceContract_CheckIn",
             .Parameters = parameterList,
             .ProcType = ProcType.SAVE
         }

         ' The null-conditional Invoke means that when no hourglass callback is registered,
         ' nothing is shown and no error is raised.
         APSV.ShowDALHourGlass?.Invoke()

         Dim conn As New GALROREN.Common.DAL.Framework.Connection

         Dim sqlComm As SqlCommand
         ' Ticks are captured before the connection opens, so the time Finalise logs covers
         ' connecting as well as execution.
         Dim startTimeTicks As Long = DateTime.Now.Ticks

         Try

            ' A failed open becomes a general Exception carrying the connection's error text. The
            ' generic Catch below records it on the ProcResult instead of letting it escape.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
               Throw New Exception(conn.ConnectionError)
            End If

            'Setup a new SqlCommand object with CommandOBject properties and add parameters
            sqlComm = New SqlCommand() With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveServiceContract_CheckIn),
                .CommandText = pr.ProcName
            }

            sqlComm.Parameters.AddRange(parameterList.ToArray)

            'Excute non query - this will typically be a stored procedure that does not return an enumerable list
            sqlComm.ExecuteNonQuery()

            'We are expecting a return value for Save Functions of the Primary Key

            If sqlComm.Parameters("@ServiceContractID").Value Is DBNull.Value Then
               ' A DBNull key counts as a failure and ReturnValue stays unset. This Throw lands in
               ' the generic Catch, so the caller sees it only through the ProcResult.
               Throw New Exception("No value was returned for ServiceContractID")
            Else
               ' DirectCast unboxes the boxed Int32 straight into Integer?. A value of any other
               ' type would throw InvalidCastException, which the generic Catch also records.
               pr.ReturnValue = DirectCast(sqlComm.Parameters("@ServiceContractID").Value, Integer?)
            End If

            ' The DBWebCacheExpiry entry is saved only when not running under web hosting; web
            ' callers skip this step.
            If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(17836)

            'Finalise the process. This will set the procresult return status to complete, stop the process timer and log the query time internally.
            pr.Finalise(uniqueName, startTimeTicks, Nothing, Nothing, Nothing, False)
         Catch ex As SqlException

            ' SqlException goes in the fifth argument and other exceptions in the fourth, which
            ' keeps database errors distinguishable on the ProcResult.
            pr.Finalise(uniqueName, startTimeTicks, Nothing, Nothing, ex, False)

         Catch ex As Exception

            pr.Finalise(uniqueName, startTimeTicks, Nothing, ex, Nothing, False)

         Finally

            'Sometimes the Cache has to be cleared (expired) when a write transaction is performed.
            CacheExpiry.ExpireSaveRelatedCache()

            ' Cache expiry and connection close sit in Finally, so they run after success and
            ' after any caught failure alike.
            If conn IsNot Nothing Then
               'Close the connection
               conn.CloseConn()
            End If
            conn.Dispose()

         End Try

         Return pr
      Finally
         APSV.HideDALHourGlass?.Invoke()
      End Try
   End Function

#End Region

End Class
End Namespace
