' Builds the controls for a destruction certificate details screen and holds them in public
' properties that satisfy the IFields interface. The constructor creates three header labels, one
' tab, seven buttons and ten text boxes, each with a caption label. Every control except the
' cancel button and the header labels gets a security group string. The sign button uses a
' separate signer group from the rest. The tab strip is assembled last from the already created
' main tab, and is then given the configuration passed to the constructor.
Imports RalnoRo.WinForms

Namespace DestructionCertificate.Details
Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

	''' <summary>
	''' Kept only so it can be handed to the tab strip's custom key handlers at the end of the
	''' constructor; nothing else in this class reads it.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Order matters here: the main tab must be assigned before the tab strip is built, because the
	''' strip's list is filled from that property when it is built, and an earlier call would place
	''' Nothing in the list.
	''' </summary>
	Public Sub New(ByVal configuration As Configuration)
		_cfg = configuration

		Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Certificate of Destruction"}
		Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
		' The caption is built once from the current user's display name and role joined by " - ".
		' It stays fixed if those settings change after the screen's fields are created. Auto
		' sizing is off and text is aligned top right.
		Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName + " - " + RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

		' The name "Main" is the same string passed beside the tab list when the tab strip is
		' created below.
		Me.MainTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "Main", .Caption = "Main Details"}
		Me.MainTab.ControlPermissions.SecurityGroup = "Destruction Certificates"

		' Unlike Save, Cancel is given no security group. Both buttons have DefaultTabStop set to
		' false.
		Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Height = 29, .Caption = "&Cancel", .DefaultTabStop = false}
		' IsDataAction is True only on Save and Sign. The view and export buttons set it to False,
		' which separates actions that change the record from those that only read it.
		Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Height = 29, .Caption = "&Save", .DefaultTabStop = false, .IsDataAction = True}
		Me.MainSaveButton.ControlPermissions.SecurityGroup = "Destruction Certificates"

		' Only this control uses the "Destruction Certificate Signer" group. Every other secured
		' control here uses "Destruction Certificates", so signing can be granted apart from the
		' other actions.
		Me.DestructionCertificate_SignButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Height = 29, .Caption = "Sign Certi&ficate", .Name = "DestructionCertificate_Sign", .IsDataAction = True}
		Me.DestructionCertificate_SignButton.ControlPermissions.SecurityGroup = "Destruction Certificate Signer"
		' The ampersands give each button a distinct access key: C, S, F, A, V, N and D. For
		' example, "Certific&ate" marks A, so that key cannot be reused in a new caption without a
		' clash.
		Me.ViewCertificateFileRefButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Height = 29, .Caption = "View Certific&ate of Destruction", .Name = "ViewCertificateFileRef", .IsDataAction = False}
		Me.ViewCertificateFileRefButton.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.ViewAssetFileRefButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Height = 29, .Caption = "&View Assets Destroyed", .Name = "ViewAssetFileRef", .IsDataAction = False}
		Me.ViewAssetFileRefButton.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.ExportDestructionCertificateButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Height = 29, .Caption = "Export Certificate of Destructio&n", .Name = "ExportDestructionCertificate", .IsDataAction = False}
		Me.ExportDestructionCertificateButton.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.ExportAssetsDestroyedButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Height = 29, .Caption = "Export Assets &Destroyed Report", .Name = "ExportAssetsDestroyed", .IsDataAction = False}
		Me.ExportAssetsDestroyedButton.ControlPermissions.SecurityGroup = "Destruction Certificates"

		' "n0" shows the whole-number quantity with group separators and no decimals. For example,
		' 12345 displays as "12,345" under a culture that groups with commas.
		Me.AssetQtyTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Height = 23, .Name = "AssetQtyTextBox", .FormatString = "n0"}
		Me.AssetQtyTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		' Every text box except weight gets the ReadOnly design permission type. Only its security
		' group is set on the matching label, not a permission type.
		Me.AssetQtyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		Me.AssetQtyTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Asset Quantity:"}
		Me.AssetQtyTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.AssetTypeNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Height = 23, .Name = "AssetTypeNameTextBox"}
		Me.AssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.AssetTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		Me.AssetTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Asset Type:"}
		Me.AssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.CertificateNoTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Height = 23, .Name = "CertificateNoTextTextBox"}
		Me.CertificateNoTextTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.CertificateNoTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		Me.CertificateNoTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Certificate Number:"}
		Me.CertificateNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.ConsignmentClientNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Height = 23, .Name = "ConsignmentClientNameTextBox"}
		Me.ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		Me.ConsignmentClientNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Consignment Client:"}
		Me.ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"
		' The Date? type argument lets the box hold no date at all. "dd MMM yyyy" shows a
		' two-digit day, an abbreviated month name and a four-digit year.
		Me.DestroyedDateTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Height = 23, .Name = "DestroyedDateTextBox", .FormatString = "dd MMM yyyy"}
		Me.DestroyedDateTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.DestroyedDateTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		Me.DestroyedDateTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Destroyed Date:"}
		Me.DestroyedDateTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.DestructionCertificateStatusNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Height = 23, .Name = "DestructionCertificateStatusNameTextBox"}
		Me.DestructionCertificateStatusNameTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.DestructionCertificateStatusNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		Me.DestructionCertificateStatusNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Status:"}
		Me.DestructionCertificateStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.EWCCodeTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Height = 23, .Name = "EWCCodeTextBox"}
		Me.EWCCodeTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.EWCCodeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		Me.EWCCodeTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "EWC Code:"}
		Me.EWCCodeTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.SignedTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Height = 23, .Name = "SignedTextTextBox"}
		Me.SignedTextTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.SignedTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		Me.SignedTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Signed By:"}
		Me.SignedTextTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.WEEEContactNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Height = 23, .Name = "WEEEContactNameTextBox"}
		Me.WEEEContactNameTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.WEEEContactNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		Me.WEEEContactNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "WEEE Contact:"}
		Me.WEEEContactNameTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.WEEEContactPositionTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Height = 23, .Name = "WEEEContactPositionTextBox"}
		Me.WEEEContactPositionTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		Me.WEEEContactPositionTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
		Me.WEEEContactPositionTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "WEEE Contact Position:"}
		Me.WEEEContactPositionTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"
		' The weight box accepts 0 to 100,000,000,000 with a 28-character limit. Under the
		' standard .NET meaning of "g2", a Decimal keeps two significant digits, so 0.75 shows as
		' "0.75" and 123 as "1.2E+02".
		Me.WeightTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.MaxLength = 28, .MinValue = 0D, .MaxValue = 100000000000D, .Height = 23, .Name = "WeightTextBox", .FormatString = "g2"}
		Me.WeightTextBox.ControlPermissions.SecurityGroup = "Destruction Certificates"
		' This is the only text box given the Visible design permission type rather than ReadOnly.
		Me.WeightTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
		Me.WeightTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Total Weight (kg):"}
		Me.WeightTextBox_Label.ControlPermissions.SecurityGroup = "Destruction Certificates"

		' The strip receives a one-item list holding the main tab, plus the "Main" name that
		' matches that tab's Name.
		Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {Me.MainTab}, "Main")

		' Called only after Tabs is assigned, so the handlers attach to the finished strip. It
		' uses the configuration saved in _cfg.
		Me.Tabs.UseCustomKeyHandlers(_cfg)

	End Sub

	Public Property HeaderPanelTitleLabel As Controls.Labels.Label
	Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
	Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
	''' <summary>
	''' A nullable screen identifier that defaults to a fixed value. Nothing in this class changes
	''' it.
	''' </summary>
	Public Property AppScreenID As Int32? = 5039
	Public Property Tabs As Layout.Tabs.TabStrip
	Public Property MainTab As Layout.Tabs.Tab
	Public Property MainSaveButton As Controls.Buttons.Button
	Public Property MainCancelButton As Controls.Buttons.Button
	Public Property DestructionCertificate_SignButton As Controls.Buttons.Button
	Public Property ViewCertificateFileRefButton As Controls.Buttons.Button
	Public Property ViewAssetFileRefButton As Controls.Buttons.Button
	Public Property ExportDestructionCertificateButton As Controls.Buttons.Button
	Public Property ExportAssetsDestroyedButton As Controls.Buttons.Button

	''' <summary>
	''' These identifiers and flags all start as Nothing, and this class never assigns them. Nothing
	''' therefore means no value has been supplied yet.
	''' </summary>
	Public Property AssetFileRefID As Int32? = Nothing
	Public Property CertificateFileRefID As Int32? = Nothing
	Public Property DestructionCertificateID As Int32? = Nothing
	''' <summary>
	''' IsSigned and IsUnsigned are separate nullable flags. Nothing here keeps them opposite to
	''' each other, so both can be Nothing or hold the same value.
	''' </summary>
	Public Property IsSigned As Boolean? = Nothing
	Public Property IsUnsigned As Boolean? = Nothing
	Public Property TrafficLightID As Int32? = Nothing

	''' <summary>
	''' Each text box property is paired with a label property whose name is the box name plus
	''' "_Label". The constructor fills each pair together under the same security group.
	''' </summary>
	Public Property AssetQtyTextBox_Label As Controls.Labels.Label
	Public Property AssetQtyTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
	Public Property AssetTypeNameTextBox_Label As Controls.Labels.Label
	Public Property AssetTypeNameTextBox As Controls.TextBoxes.NonMaskedTextBox
	Public Property CertificateNoTextTextBox_Label As Controls.Labels.Label
	Public Property CertificateNoTextTextBox As Controls.TextBoxes.NonMaskedTextBox
	Public Property ConsignmentClientNameTextBox_Label As Controls.Labels.Label
	Public Property ConsignmentClientNameTextBox As Controls.TextBoxes.NonMaskedTextBox
	Public Property DestroyedDateTextBox_Label As Controls.Labels.Label
	''' <summary>
	''' The generic type here must match the Date? used when the box is constructed, or the
	''' assignment there will not compile.
	''' </summary>
	Public Property DestroyedDateTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
	Public Property DestructionCertificateStatusNameTextBox_Label As Controls.Labels.Label
	Public Property DestructionCertificateStatusNameTextBox As Controls.TextBoxes.NonMaskedTextBox
	Public Property EWCCodeTextBox_Label As Controls.Labels.Label
	Public Property EWCCodeTextBox As Controls.TextBoxes.NonMaskedTextBox
	Public Property SignedTextTextBox_Label As Controls.Labels.Label
	Public Property SignedTextTextBox As Controls.TextBoxes.NonMaskedTextBox
	Public Property WEEEContactNameTextBox_Label As Controls.Labels.Label
	Public Property WEEEContactNameTextBox As Controls.TextBoxes.NonMaskedTextBox
	Public Property WEEEContactPositionTextBox_Label As Controls.Labels.Label
	Public Property WEEEContactPositionTextBox As Controls.TextBoxes.NonMaskedTextBox
	Public Property WeightTextBox_Label As Controls.Labels.Label
	''' <summary>
	''' The Decimal type argument matches the constructor and the 0D and 100000000000D bounds set
	''' there.
	''' </summary>
	Public Property WeightTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

End Class
End Namespace
