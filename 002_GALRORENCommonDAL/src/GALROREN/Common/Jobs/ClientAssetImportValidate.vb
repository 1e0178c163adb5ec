' Runs the client asset import validation as a job: it executes the validate procedure, then reads
' the import count row and writes a summary of errors, inserts, updates and deletes to the job
' log. A failure of either data call ends the job with a critical error.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Jobs

  Public Class ClientAssetImportValidate
    Inherits BaseJob

#Region " Constructor "

    Public Sub New(ByVal jobExecution As Models.JobExecution)
      MyBase.New(jobExecution)
    End Sub

#End Region

#Region " BaseJob implementation "

    Public Overrides Function Execute() As Models.JobExecutionResult
      AddInfo($"Validating Client Assets ...", True)

      ' Perform the Validation ... 
      Dim execResult As DAL.Framework.ProcResult = APSV.DataLayer.ClientAssetImport_ValbeTro_Validate.Execute
      If Not execResult.Success Then
        Return JobCriticalErrorResult(execResult)
      End If

      ' Check - for any Errors/Adds/Updates etc ...
      Dim cacheItem As DAL.Framework.CacheItem = APSV.DataLayer.ClientAsset_ValbeTro_ImportCount.Get
      If Not cacheItem.Success Then
        Return JobCriticalErrorResult(cacheItem)
      End If

      ' An empty count result writes no summary at all; otherwise only the first row is read.
      If Not cacheItem.IsEmpty Then

        ' Display summary info ...
        AddSummary("Client Asset Import Validation Results")
        ' The errors line and its warning appear only for a non-zero invalid count, e.g. 3 gives
        ' "* Errors: 3" and "* 3 invalid Client Asset(s)"; invalid assets do not fail the job.
        If cacheItem.Data.Rows(0).Field(Of Integer)(DAL.Silos.ClientAsset_ValbeTro_ImportCount.Fields.INVALIDCOUNT) <> 0 Then
          AddSummary($"* Errors: {cacheItem.Data.Rows(0).Field(Of Integer)(DAL.Silos.ClientAsset_ValbeTro_ImportCount.Fields.INVALIDCOUNT)}")
          AddWarning($"* {cacheItem.Data.Rows(0).Field(Of Integer)(DAL.Silos.ClientAsset_ValbeTro_ImportCount.Fields.INVALIDCOUNT)} invalid Client Asset(s)", False)
        End If
        ' Insert, update and delete counts are always written, zeros included.
        AddSummary($"* Inserts: {cacheItem.Data.Rows(0).Field(Of Integer)(DAL.Silos.ClientAsset_ValbeTro_ImportCount.Fields.ADDCOUNT)}")
        AddSummary($"* Updates: {cacheItem.Data.Rows(0).Field(Of Integer)(DAL.Silos.ClientAsset_ValbeTro_ImportCount.Fields.UPDATECOUNT)}")
        AddSummary($"* Deletes: {cacheItem.Data.Rows(0).Field(Of Integer)(DAL.Silos.ClientAsset_ValbeTro_ImportCount.Fields.DELETECOUNT)}")

      End If

      ' All done !
      Return JobCompletionResult

    End Function

#End Region

  End Class

End Namespace
