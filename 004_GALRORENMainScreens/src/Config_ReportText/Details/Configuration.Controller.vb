' Connects the controls of a report text configuration screen to handlers on that screen's
' business logic object, and does nothing else. Both the controls and the logic come from one
' shared Configuration object, and the controller keeps no reference to it after construction. The
' constructor subscribes one tab-change handler, a separate save handler for each tab's save
' button, one cancel handler shared by every cancel button, and one change handler per editable
' text box. Fields and BusinessLogic must both be set on the Configuration before a Controller is
' created.
Namespace Config_ReportText.Details
''' <summary>
''' Holds no state; the event subscriptions made in the constructor outlive it.
''' </summary>
Public Class Controller
	
	''' <summary>
	''' If config, config.Fields, config.BusinessLogic or any control named below is Nothing, this
	''' throws NullReferenceException and leaves the earlier handlers attached. A second Controller
	''' over the same config attaches every handler again, so each event would then run its handler
	''' twice.
	''' </summary>
	Sub New(ByVal config As Configuration)
		With config
			' Each AddressOf binds to the BusinessLogic instance present at this moment, so later
			' replacing config.BusinessLogic does not redirect these events.
			AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
			' Each of the eight save buttons gets its own handler, so every tab can be saved
			' separately.
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.DisposalSaveButton.Click, AddressOf .BusinessLogic.DisposalSaveButton_Click
			AddHandler .Fields.TriageSaveButton.Click, AddressOf .BusinessLogic.TriageSaveButton_Click
			AddHandler .Fields.ForeignAssetSaveButton.Click, AddressOf .BusinessLogic.ForeignAssetSaveButton_Click
			AddHandler .Fields.RepatriationSaveButton.Click, AddressOf .BusinessLogic.RepatriationSaveButton_Click
			AddHandler .Fields.DestructionCertificateSaveButton.Click, AddressOf .BusinessLogic.DestructionCertificateSaveButton_Click
			AddHandler .Fields.InvoiceAndStatementSaveButton.Click, AddressOf .BusinessLogic.InvoiceAndStatementSaveButton_Click
			AddHandler .Fields.ByBoxErrorEmailAddressesSaveButton.Click, AddressOf .BusinessLogic.ByBoxErrorEmailAddressesSaveButton_Click

			' All eight cancel buttons, one per tab, share a single handler, which therefore
			' cannot tell from the subscription alone which tab raised the click.
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.DisposalCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.TriageCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.ForeignAssetCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.RepatriationCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.DestructionCertificateCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.InvoiceAndStatementCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.ByBoxErrorEmailAddressesCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


			' Each text box below gets its own TextChanged handler, and controls are grouped by
			' tab in the same order as the save buttons above.
			AddHandler .Fields.ClientReportCCEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.ClientReportCCEmailAddressTextBox_TextChanged
			AddHandler .Fields.ReportAddressTextTextBox.TextChanged, AddressOf .BusinessLogic.ReportAddressTextTextBox_TextChanged
			AddHandler .Fields.ReportContactTextTextBox.TextChanged, AddressOf .BusinessLogic.ReportContactTextTextBox_TextChanged
			AddHandler .Fields.ReportNonConformanceTextTextBox.TextChanged, AddressOf .BusinessLogic.ReportNonConformanceTextTextBox_TextChanged

			' Disposal tab texts.
			AddHandler .Fields.Disposal_SummaryEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.Disposal_SummaryEmailTextTextBox_TextChanged
			AddHandler .Fields.Disposal_SummaryIntroTextTextBox.TextChanged, AddressOf .BusinessLogic.Disposal_SummaryIntroTextTextBox_TextChanged

			' Triage has separate consignment-client and originator-client pairs, each with an
			' email text and an intro text.
			AddHandler .Fields.Triage_ConsignmentClientEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.Triage_ConsignmentClientEmailTextTextBox_TextChanged
			AddHandler .Fields.Triage_ConsignmentClientIntroTextTextBox.TextChanged, AddressOf .BusinessLogic.Triage_ConsignmentClientIntroTextTextBox_TextChanged
			AddHandler .Fields.Triage_OriginatorClientEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.Triage_OriginatorClientEmailTextTextBox_TextChanged
			AddHandler .Fields.Triage_OriginatorClientIntroTextTextBox.TextChanged, AddressOf .BusinessLogic.Triage_OriginatorClientIntroTextTextBox_TextChanged

			' The foreign asset tab has email texts for both client kinds but no intro texts, plus
			' its own CC address box.
			AddHandler .Fields.ForeignAsset_ConsignmentClientEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.ForeignAsset_ConsignmentClientEmailTextTextBox_TextChanged
			AddHandler .Fields.ForeignAsset_OriginatorClientEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.ForeignAsset_OriginatorClientEmailTextTextBox_TextChanged
			AddHandler .Fields.ForeignAssetCCEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.ForeignAssetCCEmailAddressTextBox_TextChanged

			' The repatriation group has five boxes, including separate notification texts for
			' known and unknown owners.
			AddHandler .Fields.RepatAssetCCEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.RepatAssetCCEmailAddressTextBox_TextChanged
			AddHandler .Fields.Repatriation_ConsignmentClientEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.Repatriation_ConsignmentClientEmailTextTextBox_TextChanged
			AddHandler .Fields.Repatriation_ConsignmentClientIntroTextTextBox.TextChanged, AddressOf .BusinessLogic.Repatriation_ConsignmentClientIntroTextTextBox_TextChanged
			AddHandler .Fields.Repatriation_OwnerNotificationEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.Repatriation_OwnerNotificationEmailTextTextBox_TextChanged
			AddHandler .Fields.Repatriation_UnknownOwnerNotificationEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.Repatriation_UnknownOwnerNotificationEmailTextTextBox_TextChanged

			' Destruction certificate texts.
			AddHandler .Fields.DestructionCertificateAddressTextTextBox.TextChanged, AddressOf .BusinessLogic.DestructionCertificateAddressTextTextBox_TextChanged
			AddHandler .Fields.DestructionCertificateDocumentControlTextTextBox.TextChanged, AddressOf .BusinessLogic.DestructionCertificateDocumentControlTextTextBox_TextChanged

			' The invoice and statement tab holds eight boxes, the largest group.
			AddHandler .Fields.ClientInvoiceApprovalExceededEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.ClientInvoiceApprovalExceededEmailTextTextBox_TextChanged
			AddHandler .Fields.ClientInvoiceApprovalWarningEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.ClientInvoiceApprovalWarningEmailTextTextBox_TextChanged
			AddHandler .Fields.ClientInvoiceCCEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.ClientInvoiceCCEmailAddressTextBox_TextChanged
			' Credit days is wired the same way as the free-text boxes, through TextChanged.
			AddHandler .Fields.ClientInvoiceDefaultCreditDaysTextBox.TextChanged, AddressOf .BusinessLogic.ClientInvoiceDefaultCreditDaysTextBox_TextChanged
			AddHandler .Fields.ClientInvoiceEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.ClientInvoiceEmailTextTextBox_TextChanged
			AddHandler .Fields.ClientStatementEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.ClientStatementEmailTextTextBox_TextChanged
			AddHandler .Fields.InvoiceFooterTextTextBox.TextChanged, AddressOf .BusinessLogic.InvoiceFooterTextTextBox_TextChanged
			AddHandler .Fields.StatementFooterTextTextBox.TextChanged, AddressOf .BusinessLogic.StatementFooterTextTextBox_TextChanged

			' These two error address boxes and the text on the next line have no tab of their own
			' among those listed; their save button is ByBoxErrorEmailAddressesSaveButton.
			AddHandler .Fields.AssetEventReportErrorEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.AssetEventReportErrorEmailAddressTextBox_TextChanged
			AddHandler .Fields.InStockAssetReportErrorEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.InStockAssetReportErrorEmailAddressTextBox_TextChanged

			' The last subscription; any new text box added to the screen needs its own line here,
			' or edits to it raise no handler.
			AddHandler .Fields.ReportErrorEmailTextTextBox.TextChanged, AddressOf .BusinessLogic.ReportErrorEmailTextTextBox_TextChanged

		End With
	End Sub
End Class
End Namespace
