' Binds one stored configuration record of report and email text to the edit controls of its
' screen, and writes the record back. RefreshControls suppresses control events and, when the
' configuration is not yet initialised, clears every control and takes the record ID from the
' spawn parameters. It then has LoadScreenData fetch the row into SCREENDATA.CacheItem and copies
' each field into its text box. Each section of the screen has a PreSave function that gathers
' validation messages into one message box, and a Save function that sends all thirty-one values
' through DataLayer.Config_ReportText.Save, not only that section's values. IsDirty is cleared
' after a completed load and after a successful save, and every save attempt copies its
' row-version validation result onto the shared Configuration.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Rules

Imports RalnoRo
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace Config_ReportText.Details
''' <summary>
''' Holds no copy of the field values itself. Every read and write goes through the controls reached
''' from _cfg.Fields, so the controls hold the edited values between a refresh and a save.
''' </summary>
Public Class DataBinder

   ''' <summary>
   ''' Screen configuration, set once in the constructor. It supplies the controls and ConfigID
   ''' through Fields, the initialisation and abort flags and the spawn parameters, and it receives
   ''' HasRowVersionValidation after each save.
   ''' </summary>
   Private ReadOnly _cfg As Configuration

   ''' <summary>
   ''' Within this class it is only ever set to False: in the constructor, at the end of a
   ''' RefreshControls that reaches the populate step, and after a successful save. A failed save,
   ''' or a refresh that throws or aborts, leaves it as it was.
   ''' </summary>
   Public Property IsDirty As Boolean = False

   ''' <summary>
   ''' Stores the configuration without touching the controls or loading data. The controls show the
   ''' stored record only after RefreshControls has run.
   ''' </summary>
   Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
   End Sub

   ''' <summary>
   ''' Fetches the configuration row named by Fields.ConfigID into SCREENDATA.CacheItem, which
   ''' RefreshControls reads straight afterwards. A lookup that fails, or that does not return a
   ''' single row, raises ScreenDataException. With no ConfigID, CacheItem is set to Nothing so that
   ''' no row from an earlier load stays behind.
   ''' </summary>
   Private Sub LoadScreenData()

      With SCREENDATA

         ' ConfigID is read from the live Fields, so RefreshControls has to set it before calling
         ' here. On first load it comes from the spawn parameters.
         Dim cfg As Fields = _cfg.Fields

         ' No ID means there is no stored row to read yet. Main_Save fills ConfigID from the save
         ' result once a row exists.
         If cfg.ConfigID.HasValue = True Then

            ' The returned CacheItem's Success and IsSingleRow flags are checked before it is
            ' stored.
            Dim i As CacheItem = DataLayer.Config.Get(cfg.ConfigID)

            ' The two throws differ only in the second ScreenDataException argument: False for a
            ' failed lookup, True when the lookup succeeded but did not yield a single row.
            ' Because the checks run in this order, a failed lookup is reported as a failure
            ' whatever its row count.
            If i.Success = False Then
               Throw New ScreenDataException(i, False, False)
            ElseIf i.IsSingleRow = False Then
               Throw New ScreenDataException(i, True, False)
            End If

            ' Only a checked item reaches CacheItem. So when ConfigID has a value, the
            ' GetSingleValue calls in RefreshControls work on a successful single-row result.
            .CacheItem = i

         Else

            ' Clearing here drops any row left from a previous load, so it cannot be read as if it
            ' belonged to the current record.
            .CacheItem = Nothing

         End If

      End With

   End Sub

   ''' <summary>
   ''' Brings the controls in line with the stored record. The order matters: suppress events,
   ''' optionally clear and re-seed ConfigID, load the row, check for abort, populate, then
   ''' re-enable events and mark the screen clean. Events are turned back on at the normal end, on
   ''' abort, and when LoadScreenData throws.
   ''' </summary>
   Public Sub RefreshControls()

      With _cfg.Fields

         ' Suppressed while values are assigned in code so that change handlers do not react to
         ' the load. It has to be reset to False on the way out of this method, or events stay
         ' suppressed after it returns.
         WFSV.IsSuppressEvents = True

         ' The controls are wiped only when the configuration is not yet initialised. On later
         ' refreshes, any field not overwritten below keeps whatever its control already holds.
         If _cfg.IsInitialised = False Then

            ' ConfigID is emptied first and set again at the end of this block. The record opened
            ' is then the one in the spawn parameters, not one left from earlier use.
            .ConfigID = Nothing

            .ClientReportCCEmailAddressTextBox.Value = Nothing
            .ReportAddressTextTextBox.Value = Nothing
            .ReportContactTextTextBox.Value = Nothing
            .ReportNonConformanceTextTextBox.Value = Nothing

            .Disposal_SummaryEmailTextTextBox.Value = Nothing
            .Disposal_SummaryIntroTextTextBox.Value = Nothing

            .Triage_ConsignmentClientEmailTextTextBox.Value = Nothing
            .Triage_ConsignmentClientIntroTextTextBox.Value = Nothing
            .Triage_OriginatorClientEmailTextTextBox.Value = Nothing
            .Triage_OriginatorClientIntroTextTextBox.Value = Nothing

            .ForeignAsset_ConsignmentClientEmailTextTextBox.Value = Nothing
            .ForeignAsset_OriginatorClientEmailTextTextBox.Value = Nothing
            .ForeignAssetCCEmailAddressTextBox.Value = Nothing
            .RepatAssetCCEmailAddressTextBox.Value = Nothing

            .Repatriation_ConsignmentClientEmailTextTextBox.Value = Nothing
            .Repatriation_ConsignmentClientIntroTextTextBox.Value = Nothing
            .Repatriation_OwnerNotificationEmailTextTextBox.Value = Nothing
            .Repatriation_UnknownOwnerNotificationEmailTextTextBox.Value = Nothing

            .DestructionCertificateAddressTextTextBox.Value = Nothing
            .DestructionCertificateDocumentControlTextTextBox.Value = Nothing

            .ClientInvoiceApprovalExceededEmailTextTextBox.Value = Nothing
            .ClientInvoiceApprovalWarningEmailTextTextBox.Value = Nothing
            .ClientInvoiceCCEmailAddressTextBox.Value = Nothing
            ' The credit-days box takes a nullable number rather than text. Nothing leaves it
            ' blank, which InvoiceAndStatement_PreSave accepts.
            .ClientInvoiceDefaultCreditDaysTextBox.Value = Nothing
            .ClientInvoiceEmailTextTextBox.Value = Nothing
            .ClientStatementEmailTextTextBox.Value = Nothing

            .InvoiceFooterTextTextBox.Value = Nothing
            .StatementFooterTextTextBox.Value = Nothing

            .AssetEventReportErrorEmailAddressTextBox.Value = Nothing
            .InStockAssetReportErrorEmailAddressTextBox.Value = Nothing
            .ReportErrorEmailTextTextBox.Value = Nothing

            ' Seeds the record ID for LoadScreenData. If the spawn parameters carry no ID,
            ' ConfigID stays empty, LoadScreenData sets CacheItem to Nothing and the cleared
            ' controls stay blank.
            .ConfigID = _cfg.SpawnParameters.ConfigID

         End If

         'Load -> SCREENDATA.CacheItem 
         Try
            ' A throw from here, for a failed lookup or a wrong row count, is passed to the caller
            ' unchanged after the Catch has restored event handling.
            LoadScreenData()
         Catch
            ' Without this reset, an exception would leave WFSV.IsSuppressEvents at True, since
            ' the normal reset at the end of the method is never reached.
            WFSV.IsSuppressEvents = False
            Throw
         End Try

         ' Checked after loading. When the configuration is flagged to abort and close, the
         ' controls are not populated and IsDirty is not reset.
         If _cfg.IsAbortAndClose = True Then

            WFSV.IsSuppressEvents = False
            Exit Sub

         End If

         'Set all the values for the controls here from SCREENDATA.CacheItem

         If .ConfigID.HasValue = True Then .ClientReportCCEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.CLIENTREPORTCCEMAILADDRESS, True)
         ' Every assignment is guarded by ConfigID.HasValue because CacheItem is Nothing when
         ' there is no ID. With no ID the controls keep their current values, which are blank
         ' after the clear above. The field constants come from
         ' GALROREN.Common.DAL.Silos.Config.Fields, not from the screen's Fields, and each control
         ' has to be paired with its matching constant.
         If .ConfigID.HasValue = True Then .ReportAddressTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.REPORTADDRESSTEXT, True)
         If .ConfigID.HasValue = True Then .ReportContactTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.REPORTCONTACTTEXT, True)
         If .ConfigID.HasValue = True Then .ReportNonConformanceTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.REPORTNONCONFORMANCETEXT, True)

         If .ConfigID.HasValue = True Then .Disposal_SummaryEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.DISPOSAL_SUMMARYEMAILTEXT, True)
         If .ConfigID.HasValue = True Then .Disposal_SummaryIntroTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.DISPOSAL_SUMMARYINTROTEXT, True)

         If .ConfigID.HasValue = True Then .Triage_ConsignmentClientEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.TRIAGE_CONSIGNMENTCLIENTEMAILTEXT, True)
         If .ConfigID.HasValue = True Then .Triage_ConsignmentClientIntroTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.TRIAGE_CONSIGNMENTCLIENTINTROTEXT, True)
         If .ConfigID.HasValue = True Then .Triage_OriginatorClientEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.TRIAGE_ORIGINATORCLIENTEMAILTEXT, True)
         If .ConfigID.HasValue = True Then .Triage_OriginatorClientIntroTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.TRIAGE_ORIGINATORCLIENTINTROTEXT, True)

         If .ConfigID.HasValue = True Then .ForeignAsset_ConsignmentClientEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.FOREIGNASSET_CONSIGNMENTCLIENTEMAILTEXT, True)
         If .ConfigID.HasValue = True Then .ForeignAsset_OriginatorClientEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.FOREIGNASSET_ORIGINATORCLIENTEMAILTEXT, True)
         If .ConfigID.HasValue = True Then .ForeignAssetCCEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.FOREIGNASSETCCEMAILADDRESS, True)
         If .ConfigID.HasValue = True Then .RepatAssetCCEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.REPATASSETCCEMAILADDRESS, True)

         If .ConfigID.HasValue = True Then .Repatriation_ConsignmentClientEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.REPATRIATION_CONSIGNMENTCLIENTEMAILTEXT, True)
         If .ConfigID.HasValue = True Then .Repatriation_ConsignmentClientIntroTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.REPATRIATION_CONSIGNMENTCLIENTINTROTEXT, True)
         If .ConfigID.HasValue = True Then .Repatriation_OwnerNotificationEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.REPATRIATION_OWNERNOTIFICATIONEMAILTEXT, True)
         If .ConfigID.HasValue = True Then .Repatriation_UnknownOwnerNotificationEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.REPATRIATION_UNKNOWNOWNERNOTIFICATIONEMAILTEXT, True)

         If .ConfigID.HasValue = True Then .DestructionCertificateAddressTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.DESTRUCTIONCERTIFICATEADDRESSTEXT, True)
         If .ConfigID.HasValue = True Then .DestructionCertificateDocumentControlTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.DESTRUCTIONCERTIFICATEDOCUMENTCONTROLTEXT, True)

         If .ConfigID.HasValue = True Then .ClientInvoiceApprovalExceededEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.CLIENTINVOICEAPPROVALEXCEEDEDEMAILTEXT, True)
         If .ConfigID.HasValue = True Then .ClientInvoiceApprovalWarningEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.CLIENTINVOICEAPPROVALWARNINGEMAILTEXT, True)
         If .ConfigID.HasValue = True Then .ClientInvoiceCCEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.CLIENTINVOICECCEMAILADDRESS, True)
         ' The only non-text field. It is read as Integer? so that it can come back as Nothing and
         ' leave the box blank, matching the Integer? cast in the Save calls.
         If .ConfigID.HasValue = True Then .ClientInvoiceDefaultCreditDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Config.Fields.CLIENTINVOICEDEFAULTCREDITDAYS, True)
         If .ConfigID.HasValue = True Then .ClientInvoiceEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.CLIENTINVOICEEMAILTEXT, True)
         If .ConfigID.HasValue = True Then .ClientStatementEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.CLIENTSTATEMENTEMAILTEXT, True)

         If .ConfigID.HasValue = True Then .InvoiceFooterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.INVOICEFOOTERTEXT, True)
         If .ConfigID.HasValue = True Then .StatementFooterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.STATEMENTFOOTERTEXT, True)

         If .ConfigID.HasValue = True Then .AssetEventReportErrorEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.ASSETEVENTREPORTERROREMAILADDRESS, True)
         If .ConfigID.HasValue = True Then .InStockAssetReportErrorEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.INSTOCKASSETREPORTERROREMAILADDRESS, True)
         If .ConfigID.HasValue = True Then .ReportErrorEmailTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Config.Fields.REPORTERROREMAILTEXT, True)

         ' Re-enabled only after all the controls are set, so the assignments above raise no
         ' handled change events.
         WFSV.IsSuppressEvents = False
         ' The controls now match the stored row, so the screen counts as unchanged.
         IsDirty = False
      End With

   End Sub

   Public Sub SetControlInitialValues()

   End Sub

   ''' <summary>
   ''' Validation hook for the client report section. Messages added to errors are joined with new
   ''' lines into one OK box, and the result is True exactly when no message was collected.
   ''' </summary>
   Public Function Main_PreSave() As Boolean

      With _cfg.Fields

         'Client Report
         Dim errors As New List(Of String)

         ' All messages are shown together in a single box, one per line, rather than stopping at
         ' the first problem.
         If errors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

         End If

         ' True means no message was collected. False means the user has already been shown the
         ' list.
         Return errors.Count = 0

      End With

   End Function

   ''' <summary>
   ''' Validation hook for the disposal section, following the same collect-then-show pattern as
   ''' Main_PreSave.
   ''' </summary>
   Public Function Disposal_PreSave() As Boolean

      With _cfg.Fields

         Dim errors As New List(Of String)

         If errors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

         End If

         Return errors.Count = 0

      End With

   End Function

   ''' <summary>
   ''' Validation hook for the triage section, following the same collect-then-show pattern.
   ''' </summary>
   Public Function Triage_PreSave() As Boolean

      With _cfg.Fields

         Dim errors As New List(Of String)

         If errors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

         End If

         Return errors.Count = 0

      End With

   End Function

   ''' <summary>
   ''' Validation hook for the foreign asset section, following the same collect-then-show pattern.
   ''' </summary>
   Public Function ForeignAsset_PreSave() As Boolean

      With _cfg.Fields

         Dim errors As New List(Of String)

         If errors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

         End If

         Return errors.Count = 0

      End With

   End Function

   ''' <summary>
   ''' Validation hook for the repatriation section, following the same collect-then-show pattern.
   ''' </summary>
   Public Function Repatriation_PreSave() As Boolean

      With _cfg.Fields

         Dim errors As New List(Of String)

         If errors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

         End If

         Return errors.Count = 0

      End With

   End Function

   ''' <summary>
   ''' Validation hook for the destruction certificate section, following the same collect-then-show
   ''' pattern.
   ''' </summary>
   Public Function DestructionCertificate_PreSave() As Boolean

      With _cfg.Fields

         Dim errors As New List(Of String)

         If errors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

         End If

         Return errors.Count = 0

      End With

   End Function

   ''' <summary>
   ''' Validation hook for the invoice and statement section. Its one rule is a lower bound on the
   ''' default credit days.
   ''' </summary>
   Public Function InvoiceAndStatement_PreSave() As Boolean

      With _cfg.Fields

         Dim errors As New List(Of String)

         ' A blank box passes: the IsNot Nothing test runs first, and AndAlso skips the comparison
         ' when there is no value. For example, with a MinValue of 1, a value of 0 adds one
         ' message and the function returns False, while 1 or a blank box adds none and it returns
         ' True.
         If .ClientInvoiceDefaultCreditDaysTextBox.Value IsNot Nothing AndAlso .ClientInvoiceDefaultCreditDaysTextBox.Value < .ClientInvoiceDefaultCreditDaysTextBox.MinValue Then
            ' The message starts with "* " and carries the box's current MinValue, so the minimum
            ' shown follows the control's setting rather than a fixed number.
            errors.Add($"* Default Credit Days is less than the minimum value ({ .ClientInvoiceDefaultCreditDaysTextBox.MinValue})")
         End If

         If errors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

         End If

         Return errors.Count = 0

      End With

   End Function

   ''' <summary>
   ''' Validation hook for the error email address section, following the same collect-then-show
   ''' pattern.
   ''' </summary>
   Public Function ByBoxErrorEmailAddresses_PreSave() As Boolean

      With _cfg.Fields

         Dim errors As New List(Of String)

         If errors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

         End If

         Return errors.Count = 0

      End With

   End Function

   ''' <summary>
   ''' Saves from the client report section. Like every section save, it sends all thirty-one screen
   ''' values in one call, so saving one section also writes whatever the other sections currently
   ''' hold. Unlike the other section saves, on success it copies ReturnValue into ConfigID, so a
   ''' following load or save uses the saved row's ID.
   ''' </summary>
   Public Function Main_Save() As Boolean

      With _cfg.Fields

         ' Arguments are positional and follow Save's parameter order, which differs from the
         ' grouping on screen. A new or moved field has to be placed to match that order. Every
         ' value passes through CStr except the credit days, which are cast to Integer?.
         Dim _result As ProcResult = DataLayer.Config_ReportText.Save(.ConfigID,
                                                                      CStr(.Disposal_SummaryEmailTextTextBox.Value), CStr(.Disposal_SummaryIntroTextTextBox.Value),
                                                                      CStr(.ForeignAsset_ConsignmentClientEmailTextTextBox.Value),
                                                                      CStr(.ForeignAsset_OriginatorClientEmailTextTextBox.Value),
                                                                      CStr(.Repatriation_ConsignmentClientEmailTextTextBox.Value), CStr(.Repatriation_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_ConsignmentClientEmailTextTextBox.Value), CStr(.Triage_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_OriginatorClientEmailTextTextBox.Value), CStr(.Triage_OriginatorClientIntroTextTextBox.Value),
                                                                      CStr(.ReportAddressTextTextBox.Value), CStr(.ReportContactTextTextBox.Value), CStr(.ReportNonConformanceTextTextBox.Value),
                                                                      CStr(.Repatriation_OwnerNotificationEmailTextTextBox.Value), CStr(.Repatriation_UnknownOwnerNotificationEmailTextTextBox.Value),
                                                                      CStr(.ClientReportCCEmailAddressTextBox.Value), CStr(.DestructionCertificateAddressTextTextBox.Value),
                                                                      CStr(.DestructionCertificateDocumentControlTextTextBox.Value), CStr(.ForeignAssetCCEmailAddressTextBox.Value), CStr(.RepatAssetCCEmailAddressTextBox.Value),
                                                                      CStr(.InvoiceFooterTextTextBox.Value), CStr(.StatementFooterTextTextBox.Value), CStr(.InStockAssetReportErrorEmailAddressTextBox.Value),
                                                                      CStr(.ReportErrorEmailTextTextBox.Value), CStr(.ClientInvoiceCCEmailAddressTextBox.Value), CStr(.ClientInvoiceApprovalExceededEmailTextTextBox.Value),
                                                                      CStr(.ClientInvoiceApprovalWarningEmailTextTextBox.Value), CStr(.ClientInvoiceEmailTextTextBox.Value), CType(.ClientInvoiceDefaultCreditDaysTextBox.Value, Integer?),
                                                                      CStr(.ClientStatementEmailTextTextBox.Value), CStr(.AssetEventReportErrorEmailAddressTextBox.Value))

         ' IsDirty is cleared only on success. After a failure the screen keeps its changed state,
         ' so the edits are not treated as saved.
         If _result.Success Then

            ' Storing the returned ID means the next save and the next refresh carry this ID
            ' rather than none.
            .ConfigID = _result.ReturnValue
            'Saved, so clean
            IsDirty = False

         Else
            ' Only failures flagged IsNotValidation are logged through
            ' MainForm.LogScreenProcResultError. Validation failures are shown to the user but not
            ' logged.
            If _result.IsNotValidation Then
               MainForm.LogScreenProcResultError(_result)
            End If

            ' The user sees a message for every failure, whether or not it was logged.
            MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)

         End If

         ' Copied whether or not the save succeeded, so the configuration reflects the latest save
         ' attempt.
         _cfg.HasRowVersionValidation = _result.HasRowVersionValidation

         ' The caller gets the save outcome directly; any error message has already been shown.
         Return _result.Success

      End With

   End Function

   ''' <summary>
   ''' Saves from the disposal section with the same full-record call as Main_Save. On success it
   ''' clears IsDirty but leaves ConfigID as it was.
   ''' </summary>
   Public Function Disposal_Save() As Boolean

      With _cfg.Fields

         ' Same positional argument list as Main_Save. Any change to Save's parameters has to be
         ' repeated in each of the section saves, in the same order.
         Dim _result As ProcResult = DataLayer.Config_ReportText.Save(.ConfigID,
                                                                      CStr(.Disposal_SummaryEmailTextTextBox.Value), CStr(.Disposal_SummaryIntroTextTextBox.Value),
                                                                      CStr(.ForeignAsset_ConsignmentClientEmailTextTextBox.Value),
                                                                      CStr(.ForeignAsset_OriginatorClientEmailTextTextBox.Value),
                                                                      CStr(.Repatriation_ConsignmentClientEmailTextTextBox.Value), CStr(.Repatriation_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_ConsignmentClientEmailTextTextBox.Value), CStr(.Triage_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_OriginatorClientEmailTextTextBox.Value), CStr(.Triage_OriginatorClientIntroTextTextBox.Value),
                                                                      CStr(.ReportAddressTextTextBox.Value), CStr(.ReportContactTextTextBox.Value), CStr(.ReportNonConformanceTextTextBox.Value),
                                                                      CStr(.Repatriation_OwnerNotificationEmailTextTextBox.Value), CStr(.Repatriation_UnknownOwnerNotificationEmailTextTextBox.Value),
                                                                      CStr(.ClientReportCCEmailAddressTextBox.Value), CStr(.DestructionCertificateAddressTextTextBox.Value),
                                                                      CStr(.DestructionCertificateDocumentControlTextTextBox.Value), CStr(.ForeignAssetCCEmailAddressTextBox.Value), CStr(.RepatAssetCCEmailAddressTextBox.Value),
                                                                      CStr(.InvoiceFooterTextTextBox.Value), CStr(.StatementFooterTextTextBox.Value), CStr(.InStockAssetReportErrorEmailAddressTextBox.Value),
                                                                      CStr(.ReportErrorEmailTextTextBox.Value), CStr(.ClientInvoiceCCEmailAddressTextBox.Value), CStr(.ClientInvoiceApprovalExceededEmailTextTextBox.Value),
                                                                      CStr(.ClientInvoiceApprovalWarningEmailTextTextBox.Value), CStr(.ClientInvoiceEmailTextTextBox.Value), CType(.ClientInvoiceDefaultCreditDaysTextBox.Value, Integer?),
                                                                      CStr(.ClientStatementEmailTextTextBox.Value), CStr(.AssetEventReportErrorEmailAddressTextBox.Value))

         ' Success only clears IsDirty. The returned ID is not copied into ConfigID here.
         If _result.Success Then

            'Saved, so clean
            IsDirty = False

         Else
            ' Non-validation failures are logged before the message is shown; validation failures
            ' only produce the message.
            If _result.IsNotValidation Then
               MainForm.LogScreenProcResultError(_result)
            End If

            MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)

         End If

         ' Set after both outcomes, overwriting the result of any earlier save attempt.
         _cfg.HasRowVersionValidation = _result.HasRowVersionValidation

         Return _result.Success

      End With

   End Function

   ''' <summary>
   ''' Saves from the triage section. It writes every field on the screen, not just the triage
   ''' texts, and leaves ConfigID as it was.
   ''' </summary>
   Public Function Triage_Save() As Boolean

      With _cfg.Fields

         ' The full thirty-one-value call shared by every section save; the triage texts sit at
         ' positions six to nine after ConfigID.
         Dim _result As ProcResult = DataLayer.Config_ReportText.Save(.ConfigID,
                                                                      CStr(.Disposal_SummaryEmailTextTextBox.Value), CStr(.Disposal_SummaryIntroTextTextBox.Value),
                                                                      CStr(.ForeignAsset_ConsignmentClientEmailTextTextBox.Value),
                                                                      CStr(.ForeignAsset_OriginatorClientEmailTextTextBox.Value),
                                                                      CStr(.Repatriation_ConsignmentClientEmailTextTextBox.Value), CStr(.Repatriation_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_ConsignmentClientEmailTextTextBox.Value), CStr(.Triage_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_OriginatorClientEmailTextTextBox.Value), CStr(.Triage_OriginatorClientIntroTextTextBox.Value),
                                                                      CStr(.ReportAddressTextTextBox.Value), CStr(.ReportContactTextTextBox.Value), CStr(.ReportNonConformanceTextTextBox.Value),
                                                                      CStr(.Repatriation_OwnerNotificationEmailTextTextBox.Value), CStr(.Repatriation_UnknownOwnerNotificationEmailTextTextBox.Value),
                                                                      CStr(.ClientReportCCEmailAddressTextBox.Value), CStr(.DestructionCertificateAddressTextTextBox.Value),
                                                                      CStr(.DestructionCertificateDocumentControlTextTextBox.Value), CStr(.ForeignAssetCCEmailAddressTextBox.Value), CStr(.RepatAssetCCEmailAddressTextBox.Value),
                                                                      CStr(.InvoiceFooterTextTextBox.Value), CStr(.StatementFooterTextTextBox.Value), CStr(.InStockAssetReportErrorEmailAddressTextBox.Value),
                                                                      CStr(.ReportErrorEmailTextTextBox.Value), CStr(.ClientInvoiceCCEmailAddressTextBox.Value), CStr(.ClientInvoiceApprovalExceededEmailTextTextBox.Value),
                                                                      CStr(.ClientInvoiceApprovalWarningEmailTextTextBox.Value), CStr(.ClientInvoiceEmailTextTextBox.Value), CType(.ClientInvoiceDefaultCreditDaysTextBox.Value, Integer?),
                                                                      CStr(.ClientStatementEmailTextTextBox.Value), CStr(.AssetEventReportErrorEmailAddressTextBox.Value))

         ' IsDirty becomes False only when the data layer reports success.
         If _result.Success Then

            'Saved, so clean
            IsDirty = False

         Else
            ' Logging depends on IsNotValidation, so expected validation rejections stay out of
            ' the log.
            If _result.IsNotValidation Then
               MainForm.LogScreenProcResultError(_result)
            End If

            MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)

         End If

         ' Passed to the configuration on failure as well as on success.
         _cfg.HasRowVersionValidation = _result.HasRowVersionValidation

         Return _result.Success

      End With

   End Function

   ''' <summary>
   ''' Saves from the foreign asset section through the shared full-record call. Apart from the
   ''' section name, it is the same as Disposal_Save.
   ''' </summary>
   Public Function ForeignAsset_Save() As Boolean

      With _cfg.Fields

         ' The foreign asset email texts are the third and fourth values after ConfigID, and the
         ' foreign asset CC address comes much later, after the destruction certificate texts.
         Dim _result As ProcResult = DataLayer.Config_ReportText.Save(.ConfigID,
                                                                      CStr(.Disposal_SummaryEmailTextTextBox.Value), CStr(.Disposal_SummaryIntroTextTextBox.Value),
                                                                      CStr(.ForeignAsset_ConsignmentClientEmailTextTextBox.Value),
                                                                      CStr(.ForeignAsset_OriginatorClientEmailTextTextBox.Value),
                                                                      CStr(.Repatriation_ConsignmentClientEmailTextTextBox.Value), CStr(.Repatriation_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_ConsignmentClientEmailTextTextBox.Value), CStr(.Triage_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_OriginatorClientEmailTextTextBox.Value), CStr(.Triage_OriginatorClientIntroTextTextBox.Value),
                                                                      CStr(.ReportAddressTextTextBox.Value), CStr(.ReportContactTextTextBox.Value), CStr(.ReportNonConformanceTextTextBox.Value),
                                                                      CStr(.Repatriation_OwnerNotificationEmailTextTextBox.Value), CStr(.Repatriation_UnknownOwnerNotificationEmailTextTextBox.Value),
                                                                      CStr(.ClientReportCCEmailAddressTextBox.Value), CStr(.DestructionCertificateAddressTextTextBox.Value),
                                                                      CStr(.DestructionCertificateDocumentControlTextTextBox.Value), CStr(.ForeignAssetCCEmailAddressTextBox.Value), CStr(.RepatAssetCCEmailAddressTextBox.Value),
                                                                      CStr(.InvoiceFooterTextTextBox.Value), CStr(.StatementFooterTextTextBox.Value), CStr(.InStockAssetReportErrorEmailAddressTextBox.Value),
                                                                      CStr(.ReportErrorEmailTextTextBox.Value), CStr(.ClientInvoiceCCEmailAddressTextBox.Value), CStr(.ClientInvoiceApprovalExceededEmailTextTextBox.Value),
                                                                      CStr(.ClientInvoiceApprovalWarningEmailTextTextBox.Value), CStr(.ClientInvoiceEmailTextTextBox.Value), CType(.ClientInvoiceDefaultCreditDaysTextBox.Value, Integer?),
                                                                      CStr(.ClientStatementEmailTextTextBox.Value), CStr(.AssetEventReportErrorEmailAddressTextBox.Value))

         ' Clears IsDirty on success; ConfigID is left untouched.
         If _result.Success Then

            'Saved, so clean
            IsDirty = False

         Else
            If _result.IsNotValidation Then
               MainForm.LogScreenProcResultError(_result)
            End If

            ' Shown for every failure, with UserErrorMessage given Nothing for both of its
            ' arguments.
            MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)

         End If

         ' Row-version outcome copied for both results.
         _cfg.HasRowVersionValidation = _result.HasRowVersionValidation

         Return _result.Success

      End With

   End Function

   ''' <summary>
   ''' Saves from the repatriation section through the shared full-record call; on success it clears
   ''' IsDirty without touching ConfigID.
   ''' </summary>
   Public Function Repatriation_Save() As Boolean

      With _cfg.Fields

         ' The repatriation texts are split across the argument list: the client email and intro
         ' come early, and the owner and unknown-owner notifications follow the report texts.
         Dim _result As ProcResult = DataLayer.Config_ReportText.Save(.ConfigID,
                                                                      CStr(.Disposal_SummaryEmailTextTextBox.Value), CStr(.Disposal_SummaryIntroTextTextBox.Value),
                                                                      CStr(.ForeignAsset_ConsignmentClientEmailTextTextBox.Value),
                                                                      CStr(.ForeignAsset_OriginatorClientEmailTextTextBox.Value),
                                                                      CStr(.Repatriation_ConsignmentClientEmailTextTextBox.Value), CStr(.Repatriation_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_ConsignmentClientEmailTextTextBox.Value), CStr(.Triage_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_OriginatorClientEmailTextTextBox.Value), CStr(.Triage_OriginatorClientIntroTextTextBox.Value),
                                                                      CStr(.ReportAddressTextTextBox.Value), CStr(.ReportContactTextTextBox.Value), CStr(.ReportNonConformanceTextTextBox.Value),
                                                                      CStr(.Repatriation_OwnerNotificationEmailTextTextBox.Value), CStr(.Repatriation_UnknownOwnerNotificationEmailTextTextBox.Value),
                                                                      CStr(.ClientReportCCEmailAddressTextBox.Value), CStr(.DestructionCertificateAddressTextTextBox.Value),
                                                                      CStr(.DestructionCertificateDocumentControlTextTextBox.Value), CStr(.ForeignAssetCCEmailAddressTextBox.Value), CStr(.RepatAssetCCEmailAddressTextBox.Value),
                                                                      CStr(.InvoiceFooterTextTextBox.Value), CStr(.StatementFooterTextTextBox.Value), CStr(.InStockAssetReportErrorEmailAddressTextBox.Value),
                                                                      CStr(.ReportErrorEmailTextTextBox.Value), CStr(.ClientInvoiceCCEmailAddressTextBox.Value), CStr(.ClientInvoiceApprovalExceededEmailTextTextBox.Value),
                                                                      CStr(.ClientInvoiceApprovalWarningEmailTextTextBox.Value), CStr(.ClientInvoiceEmailTextTextBox.Value), CType(.ClientInvoiceDefaultCreditDaysTextBox.Value, Integer?),
                                                                      CStr(.ClientStatementEmailTextTextBox.Value), CStr(.AssetEventReportErrorEmailAddressTextBox.Value))

         ' On failure IsDirty keeps its value, so the screen still counts as changed.
         If _result.Success Then

            'Saved, so clean
            IsDirty = False

         Else
            If _result.IsNotValidation Then
               MainForm.LogScreenProcResultError(_result)
            End If

            MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)

         End If

         ' Copied whether or not the save succeeded.
         _cfg.HasRowVersionValidation = _result.HasRowVersionValidation

         Return _result.Success

      End With

   End Function

   ''' <summary>
   ''' Saves from the destruction certificate section through the shared full-record call; ConfigID
   ''' is not updated from the result.
   ''' </summary>
   Public Function DestructionCertificate_Save() As Boolean

      With _cfg.Fields

         ' The destruction certificate address and document control texts are passed next to each
         ' other, after the client report CC address.
         Dim _result As ProcResult = DataLayer.Config_ReportText.Save(.ConfigID,
                                                                      CStr(.Disposal_SummaryEmailTextTextBox.Value), CStr(.Disposal_SummaryIntroTextTextBox.Value),
                                                                      CStr(.ForeignAsset_ConsignmentClientEmailTextTextBox.Value),
                                                                      CStr(.ForeignAsset_OriginatorClientEmailTextTextBox.Value),
                                                                      CStr(.Repatriation_ConsignmentClientEmailTextTextBox.Value), CStr(.Repatriation_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_ConsignmentClientEmailTextTextBox.Value), CStr(.Triage_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_OriginatorClientEmailTextTextBox.Value), CStr(.Triage_OriginatorClientIntroTextTextBox.Value),
                                                                      CStr(.ReportAddressTextTextBox.Value), CStr(.ReportContactTextTextBox.Value), CStr(.ReportNonConformanceTextTextBox.Value),
                                                                      CStr(.Repatriation_OwnerNotificationEmailTextTextBox.Value), CStr(.Repatriation_UnknownOwnerNotificationEmailTextTextBox.Value),
                                                                      CStr(.ClientReportCCEmailAddressTextBox.Value), CStr(.DestructionCertificateAddressTextTextBox.Value),
                                                                      CStr(.DestructionCertificateDocumentControlTextTextBox.Value), CStr(.ForeignAssetCCEmailAddressTextBox.Value), CStr(.RepatAssetCCEmailAddressTextBox.Value),
                                                                      CStr(.InvoiceFooterTextTextBox.Value), CStr(.StatementFooterTextTextBox.Value), CStr(.InStockAssetReportErrorEmailAddressTextBox.Value),
                                                                      CStr(.ReportErrorEmailTextTextBox.Value), CStr(.ClientInvoiceCCEmailAddressTextBox.Value), CStr(.ClientInvoiceApprovalExceededEmailTextTextBox.Value),
                                                                      CStr(.ClientInvoiceApprovalWarningEmailTextTextBox.Value), CStr(.ClientInvoiceEmailTextTextBox.Value), CType(.ClientInvoiceDefaultCreditDaysTextBox.Value, Integer?),
                                                                      CStr(.ClientStatementEmailTextTextBox.Value), CStr(.AssetEventReportErrorEmailAddressTextBox.Value))

         ' IsDirty is cleared only when the save succeeds.
         If _result.Success Then

            'Saved, so clean
            IsDirty = False

         Else
            If _result.IsNotValidation Then
               MainForm.LogScreenProcResultError(_result)
            End If

            MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)

         End If

         ' Copied onto the configuration after every attempt.
         _cfg.HasRowVersionValidation = _result.HasRowVersionValidation

         Return _result.Success

      End With

   End Function

   ''' <summary>
   ''' Saves from the invoice and statement section through the shared full-record call.
   ''' InvoiceAndStatement_PreSave is the only PreSave here that holds a rule, and it covers the
   ''' credit days passed below.
   ''' </summary>
   Public Function InvoiceAndStatement_Save() As Boolean

      With _cfg.Fields

         ' The credit days are cast to Integer? rather than run through CStr, so a blank box is
         ' passed as Nothing and a number as a number.
         Dim _result As ProcResult = DataLayer.Config_ReportText.Save(.ConfigID,
                                                                      CStr(.Disposal_SummaryEmailTextTextBox.Value), CStr(.Disposal_SummaryIntroTextTextBox.Value),
                                                                      CStr(.ForeignAsset_ConsignmentClientEmailTextTextBox.Value),
                                                                      CStr(.ForeignAsset_OriginatorClientEmailTextTextBox.Value),
                                                                      CStr(.Repatriation_ConsignmentClientEmailTextTextBox.Value), CStr(.Repatriation_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_ConsignmentClientEmailTextTextBox.Value), CStr(.Triage_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_OriginatorClientEmailTextTextBox.Value), CStr(.Triage_OriginatorClientIntroTextTextBox.Value),
                                                                      CStr(.ReportAddressTextTextBox.Value), CStr(.ReportContactTextTextBox.Value), CStr(.ReportNonConformanceTextTextBox.Value),
                                                                      CStr(.Repatriation_OwnerNotificationEmailTextTextBox.Value), CStr(.Repatriation_UnknownOwnerNotificationEmailTextTextBox.Value),
                                                                      CStr(.ClientReportCCEmailAddressTextBox.Value), CStr(.DestructionCertificateAddressTextTextBox.Value),
                                                                      CStr(.DestructionCertificateDocumentControlTextTextBox.Value), CStr(.ForeignAssetCCEmailAddressTextBox.Value), CStr(.RepatAssetCCEmailAddressTextBox.Value),
                                                                      CStr(.InvoiceFooterTextTextBox.Value), CStr(.StatementFooterTextTextBox.Value), CStr(.InStockAssetReportErrorEmailAddressTextBox.Value),
                                                                      CStr(.ReportErrorEmailTextTextBox.Value), CStr(.ClientInvoiceCCEmailAddressTextBox.Value), CStr(.ClientInvoiceApprovalExceededEmailTextTextBox.Value),
                                                                      CStr(.ClientInvoiceApprovalWarningEmailTextTextBox.Value), CStr(.ClientInvoiceEmailTextTextBox.Value), CType(.ClientInvoiceDefaultCreditDaysTextBox.Value, Integer?),
                                                                      CStr(.ClientStatementEmailTextTextBox.Value), CStr(.AssetEventReportErrorEmailAddressTextBox.Value))

         ' On success IsDirty is cleared; ConfigID keeps its previous value.
         If _result.Success Then

            'Saved, so clean
            IsDirty = False

         Else
            If _result.IsNotValidation Then
               MainForm.LogScreenProcResultError(_result)
            End If

            MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)

         End If

         ' Set for both outcomes, like the other saves.
         _cfg.HasRowVersionValidation = _result.HasRowVersionValidation

         Return _result.Success

      End With

   End Function

   ''' <summary>
   ''' Saves from the error email address section through the shared full-record call; ConfigID is
   ''' not updated from the result.
   ''' </summary>
   Public Function ByBoxErrorEmailAddresses_Save() As Boolean

      With _cfg.Fields

         ' The asset event error address is the last argument, while the in-stock error address
         ' and the report error text sit among the footer and invoice values.
         Dim _result As ProcResult = DataLayer.Config_ReportText.Save(.ConfigID,
                                                                      CStr(.Disposal_SummaryEmailTextTextBox.Value), CStr(.Disposal_SummaryIntroTextTextBox.Value),
                                                                      CStr(.ForeignAsset_ConsignmentClientEmailTextTextBox.Value),
                                                                      CStr(.ForeignAsset_OriginatorClientEmailTextTextBox.Value),
                                                                      CStr(.Repatriation_ConsignmentClientEmailTextTextBox.Value), CStr(.Repatriation_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_ConsignmentClientEmailTextTextBox.Value), CStr(.Triage_ConsignmentClientIntroTextTextBox.Value),
                                                                      CStr(.Triage_OriginatorClientEmailTextTextBox.Value), CStr(.Triage_OriginatorClientIntroTextTextBox.Value),
                                                                      CStr(.ReportAddressTextTextBox.Value), CStr(.ReportContactTextTextBox.Value), CStr(.ReportNonConformanceTextTextBox.Value),
                                                                      CStr(.Repatriation_OwnerNotificationEmailTextTextBox.Value), CStr(.Repatriation_UnknownOwnerNotificationEmailTextTextBox.Value),
                                                                      CStr(.ClientReportCCEmailAddressTextBox.Value), CStr(.DestructionCertificateAddressTextTextBox.Value),
                                                                      CStr(.DestructionCertificateDocumentControlTextTextBox.Value), CStr(.ForeignAssetCCEmailAddressTextBox.Value), CStr(.RepatAssetCCEmailAddressTextBox.Value),
                                                                      CStr(.InvoiceFooterTextTextBox.Value), CStr(.StatementFooterTextTextBox.Value), CStr(.InStockAssetReportErrorEmailAddressTextBox.Value),
                                                                      CStr(.ReportErrorEmailTextTextBox.Value), CStr(.ClientInvoiceCCEmailAddressTextBox.Value), CStr(.ClientInvoiceApprovalExceededEmailTextTextBox.Value),
                                                                      CStr(.ClientInvoiceApprovalWarningEmailTextTextBox.Value), CStr(.ClientInvoiceEmailTextTextBox.Value), CType(.ClientInvoiceDefaultCreditDaysTextBox.Value, Integer?),
                                                                      CStr(.ClientStatementEmailTextTextBox.Value), CStr(.AssetEventReportErrorEmailAddressTextBox.Value))

         ' Success clears IsDirty; a failure leaves it as it was.
         If _result.Success Then

            'Saved, so clean
            IsDirty = False

         Else
            If _result.IsNotValidation Then
               MainForm.LogScreenProcResultError(_result)
            End If

            MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)

         End If

         ' Copied after every attempt, whatever the outcome.
         _cfg.HasRowVersionValidation = _result.HasRowVersionValidation

         ' Returns the data layer's success flag unchanged.
         Return _result.Success

      End With

   End Function

End Class
End Namespace
