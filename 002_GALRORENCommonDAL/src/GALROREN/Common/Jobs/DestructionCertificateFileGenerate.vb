' Produces two PDF files for each destruction certificate returned by the status filter and
' attaches both to the certificate. For each row it renders the certificate report and the
' assets-destroyed report, saves each to the system temp folder under its safe document name, and
' uploads each as a CertificateFile for the row's consignment client. Only after both uploads
' succeed are the two file reference IDs saved against the certificate. Any failure ends the whole
' job with a critical error, so later certificates are not processed.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Jobs

    Public Class DestructionCertificateFileGenerate
        Inherits BaseJob

#Region " Public Constructors "
        ''' <summary>
        ''' Initializes a new instance of a DestructionCertificateFileGenerate class.
        ''' </summary>
        Public Sub New(ByVal jobExecution As Models.JobExecution)
            MyBase.New(jobExecution)
        End Sub
#End Region

        Public Overrides Function Execute() As GALROREN.Common.Jobs.Models.JobExecutionResult

            AddInfo("Generating Destruction Certificate Files ...", True)

            'We only want non-voided & completed Destruction Certificate Files
            Dim Certificates As CacheItem = DataLayer.DestructionCertificate_List.Get(DestructionCertificateStatusID:=2)
            If Not Certificates.Success Then Return JobCriticalErrorResult(Certificates)

            For Each CertificateRow As DataRow In Certificates.Data.Rows

                Dim CertificateID As Integer = CertificateRow.Field(Of Integer)(DestructionCertificate_List.Fields.DESTRUCTIONCERTIFICATEID)
                Dim ClientID As Integer? = CertificateRow.Field(Of Integer?)(DestructionCertificate_List.Fields.CONSIGNMENTCLIENTID)

                'Generate Destruction Certificate
                Dim LabelReportHelper As RalnoRo.Reporting.Helpers.ReportHelper = New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.DestructionCertificate.Custom.Report(CertificateID))
                ' The same safe name is used for the temp file and as the display name passed to
                ' the upload.
                Dim LabelFileName As String = LabelReportHelper.SafeDocumentName(Nothing)
                Dim LabelExtension As String = ".pdf"
                ' GetTempPath returns a path that ends with a directory separator, so a plain
                ' Concat yields a full file path.
                Dim LabelPathAndFilename As String = String.Concat(System.IO.Path.GetTempPath, LabelFileName, LabelExtension)

                If Not LabelReportHelper.SaveAsPDF(fileFullName:=LabelPathAndFilename) Then Return JobCriticalErrorResult(LabelReportHelper.ErrorMessage)

                'Upload The Destruction Certificate
                Dim FuhResult As FileUploadHelperResult = FileUploadHelper.UploadFile(LabelPathAndFilename, DAL.Constants.Enums.FileSubType.CertificateFile, ClientID, LabelFileName, LabelExtension, True)
                If FuhResult.IsCriticalError Then Return JobCriticalErrorResult(FuhResult)

                ' The ID is copied here because FuhResult is reused for the second upload below.
                Dim CertificateFileID As Integer? = FuhResult.FileRefID

                'Generate Assets Destroyed Report
                Dim AssetsDestroyedReportHelper As RalnoRo.Reporting.Helpers.ReportHelper = New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.AssetsDestroyed.Custom.Report(CertificateID))
                Dim AssetsDestroyedFileName As String = AssetsDestroyedReportHelper.SafeDocumentName(Nothing)
                Dim AssetsDestroyedExtension As String = ".pdf"
                Dim AssetsDestroyedPathAndFilename As String = String.Concat(System.IO.Path.GetTempPath, AssetsDestroyedFileName, AssetsDestroyedExtension)

                If Not AssetsDestroyedReportHelper.SaveAsPDF(fileFullName:=AssetsDestroyedPathAndFilename) Then Return JobCriticalErrorResult(AssetsDestroyedReportHelper.ErrorMessage)

                'Upload The Assets Destroyed Report
                FuhResult = FileUploadHelper.UploadFile(AssetsDestroyedPathAndFilename, DAL.Constants.Enums.FileSubType.CertificateFile, ClientID, AssetsDestroyedFileName, AssetsDestroyedExtension, True)
                If FuhResult.IsCriticalError Then Return JobCriticalErrorResult(FuhResult)

                Dim AssetsDestroyedFileID As Integer? = FuhResult.FileRefID

                ' Arguments go in the order assets-destroyed file ID, certificate file ID,
                ' certificate ID. The save runs only after both uploads have returned without a
                ' critical error.
                Dim result As ProcResult = DataLayer.DestructionCertificate_FileRef.Save(AssetsDestroyedFileID, CertificateFileID, CertificateID)
                If Not result.Success Then Return JobCriticalErrorResult(result)

            Next

            ' Reached only when every certificate row has been rendered, uploaded and saved
            ' without a critical error.
            Return Me.JobCompletionResult

        End Function

    End Class

End Namespace
