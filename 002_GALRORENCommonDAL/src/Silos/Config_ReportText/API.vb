' Saves the report and email text settings through usp_SaveConfig_ReportText and returns a
' ProcResult. Save turns each argument into a SqlParameter in a fixed order, runs the procedure,
' and reads the ConfigID the procedure hands back into ReturnValue. Errors are not thrown to the
' caller; they are recorded on the result through Finalise. Whatever the outcome,
' CacheExpiry.ExpireSaveRelatedCache runs, the connection is closed and disposed, and the busy
' indicator is hidden. The class also has the same cache list and CacheExists members as the other
' silo APIs, although Save does not touch them.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Config_ReportText
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Config_ReportText"

        ''' <summary>
        ''' True only when exactly one item in CacheItemList has this id; zero matches or duplicates
        ''' give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Every argument goes to the procedure as it is passed, with Nothing passed through to
        ''' CreateParameter. ConfigID can be Nothing, and the saved row's id is read back from the
        ''' same parameter.
        ''' </summary>
        Public Function Save(ConfigID As Int32?, Disposal_SummaryEmailText As String, Disposal_SummaryIntroText As String, ForeignAsset_ConsignmentClientEmailText As String, ForeignAsset_OriginatorClientEmailText As String, Repatriation_ConsignmentClientEmailText As String, Repatriation_ConsignmentClientIntroText As String, Triage_ConsignmentClientEmailText As String, Triage_ConsignmentClientIntroText As String, Triage_OriginatorClientEmailText As String, Triage_OriginatorClientIntroText As String, ReportAddressText As String, ReportContactText As String, ReportNonConformanceText As String, Repatriation_OwnerNotificationEmailText As String, Repatriation_UnknownOwnerNotificationEmailText As String, ClientReportCCEmailAddress As String, DestructionCertificateAddressText As String, DestructionCertificateDocumentControlText As String, ForeignAssetCCEmailAddress As String, RepatAssetCCEmailAddress As String, InvoiceFooterText As String, StatementFooterText As String, InStockAssetReportErrorEmailAddress As String, ReportErrorEmailText As String, ClientInvoiceCCEmailAddress As String, ClientInvoiceApprovalExceededEmailText As String, ClientInvoiceApprovalWarningEmailText As String, ClientInvoiceEmailText As String, ClientInvoiceDefaultCreditDays As Int32?, ClientStatementEmailText As String, AssetEventReportErrorEmailAddress As String) As ProcResult
            Dim paramList As New List(Of SqlParameter)

            Dim ExportID As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try

                ' InputOutput lets the procedure write the resulting id back into this parameter
                ' after ExecuteNonQuery.
                paramList.Add(ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.InputOutput, ConfigID))
                ' The remaining text values are sent as VarChar inputs under names that match the
                ' argument names.
                paramList.Add(ParameterHelper.CreateParameter("Disposal_SummaryEmailText", SqlDbType.VarChar, ParameterDirection.Input, Disposal_SummaryEmailText))
                paramList.Add(ParameterHelper.CreateParameter("Disposal_SummaryIntroText", SqlDbType.VarChar, ParameterDirection.Input, Disposal_SummaryIntroText))
                paramList.Add(ParameterHelper.CreateParameter("ForeignAsset_ConsignmentClientEmailText", SqlDbType.VarChar, ParameterDirection.Input, ForeignAsset_ConsignmentClientEmailText))
                paramList.Add(ParameterHelper.CreateParameter("ForeignAsset_OriginatorClientEmailText", SqlDbType.VarChar, ParameterDirection.Input, ForeignAsset_OriginatorClientEmailText))
                paramList.Add(ParameterHelper.CreateParameter("Repatriation_ConsignmentClientEmailText", SqlDbType.VarChar, ParameterDirection.Input, Repatriation_ConsignmentClientEmailText))
                paramList.Add(ParameterHelper.CreateParameter("Repatriation_ConsignmentClientIntroText", SqlDbType.VarChar, ParameterDirection.Input, Repatriation_ConsignmentClientIntroText))
                paramList.Add(ParameterHelper.CreateParameter("Triage_ConsignmentClientEmailText", SqlDbType.VarChar, ParameterDirection.Input, Triage_ConsignmentClientEmailText))
                paramList.Add(ParameterHelper.CreateParameter("Triage_ConsignmentClientIntroText", SqlDbType.VarChar, ParameterDirection.Input, Triage_ConsignmentClientIntroText))
                paramList.Add(ParameterHelper.CreateParameter("Triage_OriginatorClientEmailText", SqlDbType.VarChar, ParameterDirection.Input, Triage_OriginatorClientEmailText))
                paramList.Add(ParameterHelper.CreateParameter("Triage_OriginatorClientIntroText", SqlDbType.VarChar, ParameterDirection.Input, Triage_OriginatorClientIntroText))
                paramList.Add(ParameterHelper.CreateParameter("ReportAddressText", SqlDbType.VarChar, ParameterDirection.Input, ReportAddressText))
                paramList.Add(ParameterHelper.CreateParameter("ReportContactText", SqlDbType.VarChar, ParameterDirection.Input, ReportContactText))
                paramList.Add(ParameterHelper.CreateParameter("ReportNonConformanceText", SqlDbType.VarChar, ParameterDirection.Input, ReportNonConformanceText))
                paramList.Add(ParameterHelper.CreateParameter("Repatriation_OwnerNotificationEmailText", SqlDbType.VarChar, ParameterDirection.Input, Repatriation_OwnerNotificationEmailText))
                paramList.Add(ParameterHelper.CreateParameter("Repatriation_UnknownOwnerNotificationEmailText", SqlDbType.VarChar, ParameterDirection.Input, Repatriation_UnknownOwnerNotificationEmailText))
                paramList.Add(ParameterHelper.CreateParameter("ClientReportCCEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, ClientReportCCEmailAddress))
                paramList.Add(ParameterHelper.CreateParameter("DestructionCertificateAddressText", SqlDbType.VarChar, ParameterDirection.Input, DestructionCertificateAddressText))
                paramList.Add(ParameterHelper.CreateParameter("DestructionCertificateDocumentControlText", SqlDbType.VarChar, ParameterDirection.Input, DestructionCertificateDocumentControlText))
                paramList.Add(ParameterHelper.CreateParameter("ForeignAssetCCEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, ForeignAssetCCEmailAddress))
                paramList.Add(ParameterHelper.CreateParameter("RepatAssetCCEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, RepatAssetCCEmailAddress))
                paramList.Add(ParameterHelper.CreateParameter("InvoiceFooterText", SqlDbType.VarChar, ParameterDirection.Input, InvoiceFooterText))
                paramList.Add(ParameterHelper.CreateParameter("StatementFooterText", SqlDbType.VarChar, ParameterDirection.Input, StatementFooterText))
                paramList.Add(ParameterHelper.CreateParameter("InStockAssetReportErrorEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, InStockAssetReportErrorEmailAddress))
                paramList.Add(ParameterHelper.CreateParameter("ReportErrorEmailText", SqlDbType.VarChar, ParameterDirection.Input, ReportErrorEmailText))
                paramList.Add(ParameterHelper.CreateParameter("ClientInvoiceCCEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, ClientInvoiceCCEmailAddress))
                paramList.Add(ParameterHelper.CreateParameter("ClientInvoiceApprovalExceededEmailText", SqlDbType.VarChar, ParameterDirection.Input, ClientInvoiceApprovalExceededEmailText))
                paramList.Add(ParameterHelper.CreateParameter("ClientInvoiceApprovalWarningEmailText", SqlDbType.VarChar, ParameterDirection.Input, ClientInvoiceApprovalWarningEmailText))
                paramList.Add(ParameterHelper.CreateParameter("ClientInvoiceEmailText", SqlDbType.VarChar, ParameterDirection.Input, ClientInvoiceEmailText))
                ' This is the only input besides ConfigID that is sent as Int.
                paramList.Add(ParameterHelper.CreateParameter("ClientInvoiceDefaultCreditDays", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceDefaultCreditDays))
                paramList.Add(ParameterHelper.CreateParameter("ClientStatementEmailText", SqlDbType.VarChar, ParameterDirection.Input, ClientStatementEmailText))
                paramList.Add(ParameterHelper.CreateParameter("AssetEventReportErrorEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, AssetEventReportErrorEmailAddress))

                Const procName As String = "usp_SaveConfig_ReportText"
                ' The result is created before the connection opens, so the Catch blocks below
                ' always have an object to finalise.
                Dim result As New ProcResult With {
                    .ProcName = procName,
                    .RootName = "Config_ReportText",
                    .Parameters = paramList,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' The indicator is shown here, but its hiding is left to the outer Finally, so it
                ' is hidden even if a later step throws.
                APSV.ShowDALHourGlass?.Invoke()

                Dim con As New Connection
                Dim Started As Long = Date.Now.Ticks
                Try
                    ' A failed open is turned into an exception carrying the connection's error
                    ' text, so it reaches the general Catch and is recorded on the result.
                    If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(con.ConnectionError)
                    Dim cmd As New SqlCommand With {
                        .Connection = con.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveConfig_ReportText),
                        .CommandText = procName
                    }
                    ' The same SqlParameter objects from paramList are attached to the command, so
                    ' ConfigID's output value is visible both here and through result.Parameters.
                    cmd.Parameters.AddRange(paramList.ToArray)

                    ' No rows are read; the only value taken back is the ConfigID output
                    ' parameter.
                    cmd.ExecuteNonQuery()

                    ' A DBNull id counts as a failure. The exception thrown here is caught by the
                    ' general Catch below and ends up on the result rather than with the caller.
                    If cmd.Parameters("@ConfigID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ConfigID")
                    ' Stores the saved id as a nullable Int32 in ReturnValue.
                    result.ReturnValue = CType(cmd.Parameters("@ConfigID").Value, Int32?)

                    ' Only callers that are not the web host record this expiry through the data
                    ' layer, and this happens only after the procedure has succeeded.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16422)
                    ' Finalise is called once on each path: here on success, or in one of the two
                    ' Catch blocks. The SqlException and the general exception go into different
                    ' argument positions.
                    result.Finalise(ExportID, Started, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL Server errors go into their own Finalise slot, so they stay separate
                    ' from other failures.
                    result.Finalise(ExportID, Started, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(ExportID, Started, Nothing, ex, Nothing, False)

                Finally
                    ' Runs on success and on failure, so the related cache is expired even when
                    ' the save did not go through.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If con IsNot Nothing Then con.CloseConn()
                    con.Dispose()

                End Try
                ' The result is returned after the inner Finally has closed the connection, and
                ' its outcome is already set by Finalise.
                Return result

            Finally
                ' This matches the ShowDALHourGlass call above and also runs if building the
                ' parameters throws before the indicator was shown.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

End Namespace
