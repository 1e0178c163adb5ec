' Builds every control for the Client Report Text configuration screen in one constructor and
' exposes each through a public property, so other code can lay them out and bind them. The
' controls are the three header labels, eight tabs with a Save/Cancel button pair each, and a
' caption label plus text box for each editable setting. Each tab, Save button, label and text box
' is tied to the "Data Admin" security group, and some tabs are hidden depending on the running
' application instance. The configuration passed in is stored first and used only at the very end,
' when the tab strip is assembled from the finished tabs and given its keyboard handling. Until
' the constructor returns, the control properties hold Nothing, so nothing should read them
' earlier.
#Region " IMPORTS "
Option Strict On
Option Explicit On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
#End Region

Namespace Config_ReportText.Details
		''' <summary>
		''' Holds control instances only. It sets no data values and handles no events; what it
		''' decides is captions, length limits, multi-line mode and permission settings, all at
		''' construction time.
		''' </summary>
		Public Class Fields
				Implements IFields

#Region " LabelS "
        ''' <summary>
        ''' The title gets a fixed caption in the constructor. The subtitle gets only font and
        ''' colour, so its text is left for other code to supply.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
        ''' <summary>
        ''' Right-aligned with AutoSize off, so its width must come from whatever places it rather
        ''' than from the caption length.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
#End Region

#Region " SCREEN SETTINGS "
        ''' <summary>
        ''' A nullable Integer that starts at 4109 and can be changed by callers; this class does
        ''' not read it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4109
        ''' <summary>
        ''' Assigned only in the constructor and read only when the tab strip's key handlers are set
        ''' up, which is why the assignment comes before everything else there.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "TABS "

		''' <summary>
		''' Built last in the constructor from the eight tab properties below; it is Nothing until
		''' then.
		''' </summary>
		Public Property Tabs As Layout.Tabs.TabStrip
		''' <summary>
		''' Every tab gets the "Data Admin" security group. In addition, Disposal, Triage,
		''' ForeignAsset, DestructionCertificate and InvoiceAndStatement are hidden when the
		''' instance is UK_DRMS, and ByBoxErrorEmailAddresses is hidden when it is US_DRMS. Main and
		''' Repatriation carry no instance check.
		''' </summary>
		Public Property MainTab As Layout.Tabs.Tab
		Public Property DisposalTab As Layout.Tabs.Tab
		Public Property TriageTab As Layout.Tabs.Tab
		Public Property ForeignAssetTab As Layout.Tabs.Tab
		Public Property RepatriationTab As Layout.Tabs.Tab
		Public Property DestructionCertificateTab As Layout.Tabs.Tab
		Public Property InvoiceAndStatementTab As Layout.Tabs.Tab
		Public Property ByBoxErrorEmailAddressesTab As Layout.Tabs.Tab
#End Region

#Region " GRID "

#End Region

#Region " BUTTONS "

		''' <summary>
		''' One Save/Cancel pair per tab, sixteen buttons in all. Each Save button is a data action
		''' restricted to "Data Admin" and is left without a Name. Each Cancel button is given the
		''' same Name "CancelButton" and no security group. All of them are 29 high and excluded
		''' from the default tab stop.
		''' </summary>
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button
		Public Property DisposalSaveButton As Button
		Public Property DisposalCancelButton As Button
		Public Property TriageSaveButton As Button
		Public Property TriageCancelButton As Button
		Public Property ForeignAssetSaveButton As Button
		Public Property ForeignAssetCancelButton As Button
		Public Property RepatriationSaveButton As Button
		Public Property RepatriationCancelButton As Button
		Public Property DestructionCertificateSaveButton As Button
		Public Property DestructionCertificateCancelButton As Button
		Public Property InvoiceAndStatementSaveButton As Button
		Public Property InvoiceAndStatementCancelButton As Button
		Public Property ByBoxErrorEmailAddressesSaveButton As Button
		Public Property ByBoxErrorEmailAddressesCancelButton As Button
#End Region

#Region " DATA SOURCES "
		''' <summary>
		''' Nullable and left as Nothing. The constructor never sets it, so any value comes from
		''' outside this class.
		''' </summary>
		Public Property ConfigID As Integer? = Nothing
		''' <summary>
		''' Each setting has a pair of properties: a text box and, with the "_Label" suffix, the
		''' caption label shown beside it. Adding a setting means declaring both here and creating
		''' both in the constructor, or the property stays Nothing.
		''' </summary>
		Public Property ClientReportCCEmailAddressTextBox_Label As Label
		''' <summary>
		''' Single-line and capped at 100 characters, like the other properties here whose names end
		''' in EmailAddressTextBox.
		''' </summary>
		Public Property ClientReportCCEmailAddressTextBox As NonMaskedTextBox
		Public Property ReportAddressTextTextBox_Label As Label
		Public Property ReportAddressTextTextBox As NonMaskedTextBox
		Public Property ReportContactTextTextBox_Label As Label
		Public Property ReportContactTextTextBox As NonMaskedTextBox
		Public Property ReportNonConformanceTextTextBox_Label As Label
		Public Property ReportNonConformanceTextTextBox As NonMaskedTextBox
		Public Property Disposal_SummaryEmailTextTextBox_Label As Label
		Public Property Disposal_SummaryEmailTextTextBox As NonMaskedTextBox
		Public Property Disposal_SummaryIntroTextTextBox_Label As Label
		Public Property Disposal_SummaryIntroTextTextBox As NonMaskedTextBox
		Public Property Triage_ConsignmentClientEmailTextTextBox_Label As Label
		Public Property Triage_ConsignmentClientEmailTextTextBox As NonMaskedTextBox
		Public Property Triage_ConsignmentClientIntroTextTextBox_Label As Label
		Public Property Triage_ConsignmentClientIntroTextTextBox As NonMaskedTextBox
		Public Property Triage_OriginatorClientEmailTextTextBox_Label As Label
		Public Property Triage_OriginatorClientEmailTextTextBox As NonMaskedTextBox
		Public Property Triage_OriginatorClientIntroTextTextBox_Label As Label
		Public Property Triage_OriginatorClientIntroTextTextBox As NonMaskedTextBox
		Public Property ForeignAsset_ConsignmentClientEmailTextTextBox_Label As Label
		Public Property ForeignAsset_ConsignmentClientEmailTextTextBox As NonMaskedTextBox
		Public Property ForeignAsset_OriginatorClientEmailTextTextBox_Label As Label
		Public Property ForeignAsset_OriginatorClientEmailTextTextBox As NonMaskedTextBox
		Public Property ForeignAssetCCEmailAddressTextBox_Label As Label
		Public Property ForeignAssetCCEmailAddressTextBox As NonMaskedTextBox
		Public Property RepatAssetCCEmailAddressTextBox_Label As Label
		Public Property RepatAssetCCEmailAddressTextBox As NonMaskedTextBox
		Public Property Repatriation_ConsignmentClientEmailTextTextBox_Label As Label
		Public Property Repatriation_ConsignmentClientEmailTextTextBox As NonMaskedTextBox
		Public Property Repatriation_ConsignmentClientIntroTextTextBox_Label As Label
		Public Property Repatriation_ConsignmentClientIntroTextTextBox As NonMaskedTextBox
		Public Property Repatriation_OwnerNotificationEmailTextTextBox_Label As Label
		Public Property Repatriation_OwnerNotificationEmailTextTextBox As NonMaskedTextBox
		Public Property Repatriation_UnknownOwnerNotificationEmailTextTextBox_Label As Label
		Public Property Repatriation_UnknownOwnerNotificationEmailTextTextBox As NonMaskedTextBox
		Public Property DestructionCertificateAddressTextTextBox_Label As Label
		Public Property DestructionCertificateAddressTextTextBox As NonMaskedTextBox
		Public Property DestructionCertificateDocumentControlTextTextBox_Label As Label
		Public Property DestructionCertificateDocumentControlTextTextBox As NonMaskedTextBox
		Public Property ClientInvoiceApprovalExceededEmailTextTextBox_Label As Label
		Public Property ClientInvoiceApprovalExceededEmailTextTextBox As NonMaskedTextBox
		Public Property ClientInvoiceApprovalWarningEmailTextTextBox_Label As Label
		Public Property ClientInvoiceApprovalWarningEmailTextTextBox As NonMaskedTextBox
		Public Property ClientInvoiceCCEmailAddressTextBox_Label As Label
		Public Property ClientInvoiceCCEmailAddressTextBox As NonMaskedTextBox
		Public Property ClientInvoiceDefaultCreditDaysTextBox_Label As Label
		''' <summary>
		''' The only numeric field. It is a masked Integer box rather than a free-text box, so its
		''' range and format are set on the control itself in the constructor.
		''' </summary>
		Public Property ClientInvoiceDefaultCreditDaysTextBox As MaskedNumericTextBox(Of Integer)
		Public Property ClientInvoiceEmailTextTextBox_Label As Label
		Public Property ClientInvoiceEmailTextTextBox As NonMaskedTextBox
		Public Property ClientStatementEmailTextTextBox_Label As Label
		Public Property ClientStatementEmailTextTextBox As NonMaskedTextBox
		Public Property InvoiceFooterTextTextBox_Label As Label
		Public Property InvoiceFooterTextTextBox As NonMaskedTextBox
		Public Property StatementFooterTextTextBox_Label As Label
		Public Property StatementFooterTextTextBox As NonMaskedTextBox
		Public Property AssetEventReportErrorEmailAddressTextBox_Label As Label
		Public Property AssetEventReportErrorEmailAddressTextBox As NonMaskedTextBox
		Public Property InStockAssetReportErrorEmailAddressTextBox_Label As Label
		Public Property InStockAssetReportErrorEmailAddressTextBox As NonMaskedTextBox
		Public Property ReportErrorEmailTextTextBox_Label As Label
		''' <summary>
		''' The last field pair; it is also the last one created in the constructor before the tab
		''' strip is assembled.
		''' </summary>
		Public Property ReportErrorEmailTextTextBox As NonMaskedTextBox


#End Region

#Region " METHODS "

#End Region

#Region " NEW "
				''' <summary>
				''' Creates the controls in a fixed order: header labels, then each tab with its
				''' buttons, then every field pair, and finally the tab strip. The tab strip goes
				''' last because it takes the finished tab instances as a list.
				''' </summary>
				Public Sub New(ByVal configuration As Configuration)

						' Stored first because the last line of this constructor passes it to the
						' tab strip's key handlers.
						_cfg = configuration

						' Font sizes step down from 14 for the title to 12 for the subtitle and
						' 8.25 for the user line. The title is white and the subtitle yellow.
						HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client Report Text"}
						HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
						' The caption is built once, when the constructor runs, in the form
						' "<display name> - <role>". It is a plain string, so a later change to
						' the current user or role is not reflected unless something else resets
						' it.
						HeaderPanelUserInfoLabel = New Controls.Labels.Label With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

						'MAIN TAB

						MainTab = New Layout.Tabs.Tab With {.Name = "Main", .Caption = "Main Details"}
						' Setting the security group on the tab itself, as well as on the Save
						' button, is repeated for every tab below, so the group governs both the
						' tab and its save action.
						MainTab.ControlPermissions.SecurityGroup = "Data Admin"
						' Every Cancel button in this class gets this same Name, so any code that
						' looks up a button by Name cannot tell the tabs' Cancel buttons apart.
						MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
						' IsDataAction is set only on Save buttons. Only the Save button, not the
						' Cancel button, gets the "Data Admin" group on the next line.
						MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
						MainSaveButton.ControlPermissions.SecurityGroup = "Data Admin"


						DisposalTab = New Layout.Tabs.Tab With {.Name = "Disposal", .Caption = "Disposal"}
						DisposalTab.ControlPermissions.SecurityGroup = "Data Admin"
						' The instance is checked once, when the constructor runs. Hiding uses
						' AppInstancePermissionType, which is separate from the SecurityGroup on
						' the line before; a tab can therefore be both group-restricted and
						' instance-hidden.
						If Common.Helpers.APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.UK_DRMS Then DisposalTab.ControlPermissions.AppInstancePermissionType = Security.PermissionType.Hidden
						DisposalCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
						DisposalSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
						DisposalSaveButton.ControlPermissions.SecurityGroup = "Data Admin"

						TriageTab = New Layout.Tabs.Tab With {.Name = "Triage", .Caption = "Triage"}
						TriageTab.ControlPermissions.SecurityGroup = "Data Admin"
						' Same UK_DRMS rule as Disposal: only the instance property is set, and
						' the tab is still created and still placed in the tab strip.
						If Common.Helpers.APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.UK_DRMS Then TriageTab.ControlPermissions.AppInstancePermissionType = Security.PermissionType.Hidden
						TriageCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
						TriageSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
						TriageSaveButton.ControlPermissions.SecurityGroup = "Data Admin"

						ForeignAssetTab = New Layout.Tabs.Tab With {.Name = "ForeignAsset", .Caption = "Foreign Assets"}
						ForeignAssetTab.ControlPermissions.SecurityGroup = "Data Admin"
						' Same UK_DRMS rule as Disposal and Triage.
						If Common.Helpers.APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.UK_DRMS Then ForeignAssetTab.ControlPermissions.AppInstancePermissionType = Security.PermissionType.Hidden
						ForeignAssetCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
						ForeignAssetSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
						ForeignAssetSaveButton.ControlPermissions.SecurityGroup = "Data Admin"

						' No instance check here, unlike its neighbours, so this tab is shown on
						' UK_DRMS as well as elsewhere.
						RepatriationTab = New Layout.Tabs.Tab With {.Name = "Repatriation", .Caption = "Repatriation"}
						RepatriationTab.ControlPermissions.SecurityGroup = "Data Admin"
						RepatriationCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
						RepatriationSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
						RepatriationSaveButton.ControlPermissions.SecurityGroup = "Data Admin"

						DestructionCertificateTab = New Layout.Tabs.Tab With {.Name = "DestructionCertificate", .Caption = "Destruction Certificate"}
						DestructionCertificateTab.ControlPermissions.SecurityGroup = "Data Admin"
						' Same UK_DRMS rule as the other instance-dependent tabs.
						If Common.Helpers.APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.UK_DRMS Then DestructionCertificateTab.ControlPermissions.AppInstancePermissionType = Security.PermissionType.Hidden
						DestructionCertificateCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
						DestructionCertificateSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
						DestructionCertificateSaveButton.ControlPermissions.SecurityGroup = "Data Admin"


						' The caption contains a literal ampersand, while the button captions in
						' this class use one before a letter. How the label control treats it
						' depends on its own caption handling.
						InvoiceAndStatementTab = New Layout.Tabs.Tab With {.Name = "InvoiceAndStatement", .Caption = "Invoice & Statement"}
						InvoiceAndStatementTab.ControlPermissions.SecurityGroup = "Data Admin"
						' Same UK_DRMS rule as the other instance-dependent tabs.
						If Common.Helpers.APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.UK_DRMS Then InvoiceAndStatementTab.ControlPermissions.AppInstancePermissionType = Security.PermissionType.Hidden
						InvoiceAndStatementCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
						InvoiceAndStatementSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
						InvoiceAndStatementSaveButton.ControlPermissions.SecurityGroup = "Data Admin"

						ByBoxErrorEmailAddressesTab = New Layout.Tabs.Tab With {.Name = "ByBoxErrorEmailAddresses", .Caption = "ByBox Error Email Addresses"}
						ByBoxErrorEmailAddressesTab.ControlPermissions.SecurityGroup = "Data Admin"
						' This is the reverse of the other checks: the tab is hidden on US_DRMS
						' and shown on UK_DRMS. On UK_DRMS, therefore, the visible tabs are Main,
						' Repatriation and this one.
						If Common.Helpers.APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.US_DRMS Then ByBoxErrorEmailAddressesTab.ControlPermissions.AppInstancePermissionType = Security.PermissionType.Hidden
						ByBoxErrorEmailAddressesCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
						ByBoxErrorEmailAddressesSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
						ByBoxErrorEmailAddressesSaveButton.ControlPermissions.SecurityGroup = "Data Admin"

						' Each text box below follows the same pattern. It gets a Name equal to
						' its property name, the "Data Admin" group and a ReadOnly
						' DesignPermissionType, and is followed by its label, which gets only the
						' group. Address fields are single-line with a 100-character limit.
						ClientReportCCEmailAddressTextBox = New NonMaskedTextBox With {.Name = "ClientReportCCEmailAddressTextBox", .MaxLength = 100, .Height = 23}
						ClientReportCCEmailAddressTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						' DesignPermissionType is set on every text box in this class and on none
						' of the labels or buttons.
						ClientReportCCEmailAddressTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ClientReportCCEmailAddressTextBox_Label = New Label() With {.Caption = "Client Report CC Email Address:"}
						ClientReportCCEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' Free-text fields allow up to 250000 characters and are multi-line. The
						' starting height is the same 23 as the single-line boxes, so any taller
						' size has to come from the layout.
						ReportAddressTextTextBox = New NonMaskedTextBox With {.Name = "ReportAddressTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						ReportAddressTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ReportAddressTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ReportAddressTextTextBox_Label = New Label() With {.Caption = "Standard Address Text:"}
						ReportAddressTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						ReportContactTextTextBox = New NonMaskedTextBox With {.Name = "ReportContactTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						ReportContactTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ReportContactTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ReportContactTextTextBox_Label = New Label() With {.Caption = "Standard Contact Text:"}
						ReportContactTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						ReportNonConformanceTextTextBox = New NonMaskedTextBox With {.Name = "ReportNonConformanceTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						ReportNonConformanceTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ReportNonConformanceTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ReportNonConformanceTextTextBox_Label = New Label() With {.Caption = "Non Conformance Text:"}
						ReportNonConformanceTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						Disposal_SummaryEmailTextTextBox = New NonMaskedTextBox With {.Name = "Disposal_SummaryEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						Disposal_SummaryEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						Disposal_SummaryEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						' vbCrLf breaks this caption onto two lines. The other long captions
						' ending in "Email Body Text:" or "Report Intro:" are split the same way.
						Disposal_SummaryEmailTextTextBox_Label = New Label() With {.Caption = "Disposal Summary" & vbCrLf & "Email Body Text:"}
						Disposal_SummaryEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						Disposal_SummaryIntroTextTextBox = New NonMaskedTextBox With {.Name = "Disposal_SummaryIntroTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						Disposal_SummaryIntroTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						Disposal_SummaryIntroTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						Disposal_SummaryIntroTextTextBox_Label = New Label() With {.Caption = "Disposal Summary" & vbCrLf & "Report Intro:"}
						Disposal_SummaryIntroTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' Triage has two pairs of fields: an email-body and an intro field for
						' consignment clients, then the same two for originators.
						Triage_ConsignmentClientEmailTextTextBox = New NonMaskedTextBox With {.Name = "Triage_ConsignmentClientEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						Triage_ConsignmentClientEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						Triage_ConsignmentClientEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						' This caption is identical to the one for
						' Repatriation_ConsignmentClientEmailTextTextBox_Label, so only placement
						' tells the two apart on screen.
						Triage_ConsignmentClientEmailTextTextBox_Label = New Label() With {.Caption = "Consignment Client Summary" & vbCrLf & "Email Body Text:"}
						Triage_ConsignmentClientEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						Triage_ConsignmentClientIntroTextTextBox = New NonMaskedTextBox With {.Name = "Triage_ConsignmentClientIntroTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						Triage_ConsignmentClientIntroTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						Triage_ConsignmentClientIntroTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						Triage_ConsignmentClientIntroTextTextBox_Label = New Label() With {.Caption = "Consignment Client Summary" & vbCrLf & "Report Intro:"}
						Triage_ConsignmentClientIntroTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"

						' Originator pair: same limits and permissions as the consignment-client
						' pair above, with only the captions changed.
						Triage_OriginatorClientEmailTextTextBox = New NonMaskedTextBox With {.Name = "Triage_OriginatorClientEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						Triage_OriginatorClientEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						Triage_OriginatorClientEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						Triage_OriginatorClientEmailTextTextBox_Label = New Label() With {.Caption = "Originator Summary" & vbCrLf & "Email Body Text:"}
						Triage_OriginatorClientEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						Triage_OriginatorClientIntroTextTextBox = New NonMaskedTextBox With {.Name = "Triage_OriginatorClientIntroTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						Triage_OriginatorClientIntroTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						Triage_OriginatorClientIntroTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						Triage_OriginatorClientIntroTextTextBox_Label = New Label() With {.Caption = "Originator Summary" & vbCrLf & "Report Intro:"}
						Triage_OriginatorClientIntroTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"


						' This pair has an email-body field for each party but no intro field,
						' unlike the Triage and Repatriation groups.
						ForeignAsset_ConsignmentClientEmailTextTextBox = New NonMaskedTextBox With {.Name = "ForeignAsset_ConsignmentClientEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						ForeignAsset_ConsignmentClientEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ForeignAsset_ConsignmentClientEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ForeignAsset_ConsignmentClientEmailTextTextBox_Label = New Label() With {.Caption = "Consignment Client" & vbCrLf & "Email Body Text:"}
						ForeignAsset_ConsignmentClientEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						ForeignAsset_OriginatorClientEmailTextTextBox = New NonMaskedTextBox With {.Name = "ForeignAsset_OriginatorClientEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						ForeignAsset_OriginatorClientEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ForeignAsset_OriginatorClientEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ForeignAsset_OriginatorClientEmailTextTextBox_Label = New Label() With {.Caption = "Originator" & vbCrLf & "Email Body Text:"}
						ForeignAsset_OriginatorClientEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' The CC address field here and the next two share the caption "CC Email
						' Address:" with ClientInvoiceCCEmailAddressTextBox_Label, so the captions
						' do not tell them apart.
						ForeignAssetCCEmailAddressTextBox = New NonMaskedTextBox With {.Name = "ForeignAssetCCEmailAddressTextBox", .MaxLength = 100, .Height = 23}
						ForeignAssetCCEmailAddressTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ForeignAssetCCEmailAddressTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ForeignAssetCCEmailAddressTextBox_Label = New Label() With {.Caption = "CC Email Address:"}
						ForeignAssetCCEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' Single-line with a 100-character limit, like the other address fields.
						RepatAssetCCEmailAddressTextBox = New NonMaskedTextBox With {.Name = "RepatAssetCCEmailAddressTextBox", .MaxLength = 100, .Height = 23}
						RepatAssetCCEmailAddressTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						RepatAssetCCEmailAddressTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						RepatAssetCCEmailAddressTextBox_Label = New Label() With {.Caption = "CC Email Address:"}
						RepatAssetCCEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						Repatriation_ConsignmentClientEmailTextTextBox = New NonMaskedTextBox With {.Name = "Repatriation_ConsignmentClientEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						Repatriation_ConsignmentClientEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						Repatriation_ConsignmentClientEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						Repatriation_ConsignmentClientEmailTextTextBox_Label = New Label() With {.Caption = "Consignment Client Summary" & vbCrLf & "Email Body Text:"}
						Repatriation_ConsignmentClientEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						Repatriation_ConsignmentClientIntroTextTextBox = New NonMaskedTextBox With {.Name = "Repatriation_ConsignmentClientIntroTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						Repatriation_ConsignmentClientIntroTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						Repatriation_ConsignmentClientIntroTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						Repatriation_ConsignmentClientIntroTextTextBox_Label = New Label() With {.Caption = "Consignment Client Summary" & vbCrLf & "Report Intro:"}
						Repatriation_ConsignmentClientIntroTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' The owner notification text and the unknown-owner text below are
						' separate settings, each with its own 250000-character limit.
						Repatriation_OwnerNotificationEmailTextTextBox = New NonMaskedTextBox With {.Name = "Repatriation_OwnerNotificationEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						Repatriation_OwnerNotificationEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						Repatriation_OwnerNotificationEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						Repatriation_OwnerNotificationEmailTextTextBox_Label = New Label() With {.Caption = "Owner Notification" & vbCrLf & "Email Body Text:"}
						Repatriation_OwnerNotificationEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						Repatriation_UnknownOwnerNotificationEmailTextTextBox = New NonMaskedTextBox With {.Name = "Repatriation_UnknownOwnerNotificationEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						Repatriation_UnknownOwnerNotificationEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						Repatriation_UnknownOwnerNotificationEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						Repatriation_UnknownOwnerNotificationEmailTextTextBox_Label = New Label() With {.Caption = "Unknown Owner Notification" & vbCrLf & "Email Body Text:"}
						Repatriation_UnknownOwnerNotificationEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' The destruction-certificate address text is multi-line with the large
						' limit, unlike the 100-character email address fields.
						DestructionCertificateAddressTextTextBox = New NonMaskedTextBox With {.Name = "DestructionCertificateAddressTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						DestructionCertificateAddressTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						DestructionCertificateAddressTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						DestructionCertificateAddressTextTextBox_Label = New Label() With {.Caption = "Address Text:"}
						DestructionCertificateAddressTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						DestructionCertificateDocumentControlTextTextBox = New NonMaskedTextBox With {.Name = "DestructionCertificateDocumentControlTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						DestructionCertificateDocumentControlTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						DestructionCertificateDocumentControlTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						DestructionCertificateDocumentControlTextTextBox_Label = New Label() With {.Caption = "Document Control Text:"}
						DestructionCertificateDocumentControlTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' The approval-exceeded and approval-warning bodies are separate
						' multi-line settings with identical limits and permissions.
						ClientInvoiceApprovalExceededEmailTextTextBox = New NonMaskedTextBox With {.Name = "ClientInvoiceApprovalExceededEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						ClientInvoiceApprovalExceededEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ClientInvoiceApprovalExceededEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ClientInvoiceApprovalExceededEmailTextTextBox_Label = New Label() With {.Caption = "Approval Exceeded Email Body:"}
						ClientInvoiceApprovalExceededEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						ClientInvoiceApprovalWarningEmailTextTextBox = New NonMaskedTextBox With {.Name = "ClientInvoiceApprovalWarningEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						ClientInvoiceApprovalWarningEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ClientInvoiceApprovalWarningEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ClientInvoiceApprovalWarningEmailTextTextBox_Label = New Label() With {.Caption = "Approval Warning Email Body:"}
						ClientInvoiceApprovalWarningEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' This is the third field with the caption "CC Email Address:".
						ClientInvoiceCCEmailAddressTextBox = New NonMaskedTextBox With {.Name = "ClientInvoiceCCEmailAddressTextBox", .MaxLength = 100, .Height = 23}
						ClientInvoiceCCEmailAddressTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ClientInvoiceCCEmailAddressTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ClientInvoiceCCEmailAddressTextBox_Label = New Label() With {.Caption = "CC Email Address:"}
						ClientInvoiceCCEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' Numeric entry uses the "n0" format string, which shows whole numbers.
						' MinValue 0 keeps the range from going negative. MaxValue 2000000000 fits
						' below Integer.MaxValue (2147483647), so the upper bound itself can be
						' held by the Integer type.
						ClientInvoiceDefaultCreditDaysTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "ClientInvoiceDefaultCreditDaysTextBox", .MaxLength = 9, .FormatString = "n0", .Height = 23, .MinValue = 0, .MaxValue = 2000000000}
						ClientInvoiceDefaultCreditDaysTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ClientInvoiceDefaultCreditDaysTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						' Unlike the other settings, this field's label and box carry a count
						' rather than text, so the caption is the only hint of the unit.
						ClientInvoiceDefaultCreditDaysTextBox_Label = New Label() With {.Caption = "Default Credit Days:"}
						ClientInvoiceDefaultCreditDaysTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' The invoice and statement email bodies and the two footers that follow
						' all use the 250000-character multi-line setup.
						ClientInvoiceEmailTextTextBox = New NonMaskedTextBox With {.Name = "ClientInvoiceEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						ClientInvoiceEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ClientInvoiceEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ClientInvoiceEmailTextTextBox_Label = New Label() With {.Caption = "Invoice Email Body:"}
						ClientInvoiceEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						ClientStatementEmailTextTextBox = New NonMaskedTextBox With {.Name = "ClientStatementEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						ClientStatementEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ClientStatementEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ClientStatementEmailTextTextBox_Label = New Label() With {.Caption = "Statement Email Body:"}
						ClientStatementEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						InvoiceFooterTextTextBox = New NonMaskedTextBox With {.Name = "InvoiceFooterTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						InvoiceFooterTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						InvoiceFooterTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						InvoiceFooterTextTextBox_Label = New Label() With {.Caption = "Invoice Footer:"}
						InvoiceFooterTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						StatementFooterTextTextBox = New NonMaskedTextBox With {.Name = "StatementFooterTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						StatementFooterTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						StatementFooterTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						StatementFooterTextTextBox_Label = New Label() With {.Caption = "Statement Footer:"}
						StatementFooterTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' The two error-notification addresses are single-line and limited to 100
						' characters, matching the CC address fields.
						AssetEventReportErrorEmailAddressTextBox = New NonMaskedTextBox With {.Name = "AssetEventReportErrorEmailAddressTextBox", .MaxLength = 100, .Height = 23}
						AssetEventReportErrorEmailAddressTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						AssetEventReportErrorEmailAddressTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						AssetEventReportErrorEmailAddressTextBox_Label = New Label() With {.Caption = "Asset Events Report Error Email Address:"}
						AssetEventReportErrorEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						InStockAssetReportErrorEmailAddressTextBox = New NonMaskedTextBox With {.Name = "InStockAssetReportErrorEmailAddressTextBox", .MaxLength = 100, .Height = 23}
						InStockAssetReportErrorEmailAddressTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						InStockAssetReportErrorEmailAddressTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						InStockAssetReportErrorEmailAddressTextBox_Label = New Label() With {.Caption = "In Stock Asset Report Error Email Address:"}
						InStockAssetReportErrorEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
						' This is the free-text body of the error email, as opposed to the two
						' address fields just above it, so it uses the large multi-line limit.
						ReportErrorEmailTextTextBox = New NonMaskedTextBox With {.Name = "ReportErrorEmailTextTextBox", .MaxLength = 250000, .Height = 23, .IsMultiLine = True}
						ReportErrorEmailTextTextBox.ControlPermissions.SecurityGroup = "Data Admin"
						ReportErrorEmailTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.[ReadOnly]
						ReportErrorEmailTextTextBox_Label = New Label() With {.Caption = "Error Email Text:"}
						ReportErrorEmailTextTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"

						' The list order sets the order of the tabs in the strip, with Main first.
						' The second argument "Main" matches MainTab's Name. Tabs hidden by
						' instance are still passed in, so the strip always holds all eight tab
						' objects.
						Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)({MainTab, DisposalTab, TriageTab, ForeignAssetTab, RepatriationTab, DestructionCertificateTab, InvoiceAndStatementTab, ByBoxErrorEmailAddressesTab}), "Main")
						' Called only once the strip exists; before the line above, Tabs is
						' Nothing.
						Tabs.ShowTabNav()
						' This is the only use of the stored configuration. It has to come after
						' the strip is built, which is why the configuration is saved at the start
						' of the constructor.
						Tabs.UseCustomKeyHandlers(_cfg)
				End Sub
#End Region
		End Class
End Namespace
