' Builds and holds the controls and record values for an editor screen over one asset processing
' step. The constructor creates the header labels, buttons, text boxes and combo boxes, giving
' each its caption, height and, for most text boxes, a length limit. It puts the save button and
' every control created after it into the "Asset Processing" security group, and marks each input
' as either read-only or read-write. The public properties expose these controls, together with
' nullable flags and IDs that all start as Nothing, for other code to read, fill and lay out.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common

Namespace AssetServiceItem.Editor
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Configuration passed to the constructor, held for the lifetime of the instance; nothing
		''' in this class reads it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Every control property below, except HeaderPanelUserInfoLabel, is assigned here, so they
		''' are non-null once construction finishes; the record properties are not touched and stay
		''' Nothing.
		''' </summary>
		Sub New(configuration As Configuration)
			_cfg = configuration

			' The title caption is fixed here, while the subtitle label gets no caption, so its
			' text stays empty until something else sets it.
			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "Asset Processing Step"
			}

			' Uses size 12 against the title's 14 and a yellow fore colour, so it reads as
			' secondary to the white title.
			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Color.Yellow
			}

			' Unlike the save button, the close button is given no security group, and it is the
			' only button besides save to set DefaultTabStop to False.
			MainCancelButton = New Button With {
				.Name = "CancelButton",
				.Caption = "&Close",
				.Height = 29,
				.DefaultTabStop = False
			}

			' This is the only control created with IsDataAction set to True; the four step
			' buttons below explicitly set it to False.
			MainSaveButton = New Button With {
				.IsDataAction = True,
				.Caption = "&Save",
				.Height = 29,
				.DefaultTabStop = False
			}

			MainSaveButton.ControlPermissions.SecurityGroup = "Asset Processing"

			' The previous, next, failure-category and images buttons share height 23,
			' IsDataAction False and the "Asset Processing" group, differing only in caption and
			' name.
			Main_EditAssetServiceItem_PrevButton = New Button With {
				.Caption = "<< Previous Step (&F1)",
				.Name = "EditAssetServiceItem_Prev",
				.Height = 23,
				.IsDataAction = False
			}

			Main_EditAssetServiceItem_PrevButton.ControlPermissions.SecurityGroup = "Asset Processing"

			Main_EditAssetServiceItem_NextButton = New Button With {
				.Caption = "Next Ste&p (F2) >>",
				.Name = "EditAssetServiceItem_Next",
				.Height = 23,
				.IsDataAction = False
			}

			Main_EditAssetServiceItem_NextButton.ControlPermissions.SecurityGroup = "Asset Processing"

			' The caption is just "?", so the name "ShowFailureCategory" is the only identifier
			' that distinguishes this button from the others.
			Main_ShowFailureCategoryButton = New Button With {
				.Caption = "?",
				.Name = "ShowFailureCategory",
				.Height = 23,
				.IsDataAction = False
			}

			Main_ShowFailureCategoryButton.ControlPermissions.SecurityGroup = "Asset Processing"

			Main_EditAssetServiceItem_FileButton = New Button With {
				.Caption = "Im&ages (F3) >>",
				.Name = "EditAssetServiceItem_File",
				.Height = 23,
				.IsDataAction = False
			}

			Main_EditAssetServiceItem_FileButton.ControlPermissions.SecurityGroup = "Asset Processing"

			' No MaxLength is set, unlike the editable text boxes, which all carry an explicit
			' limit.
			AssetServiceItemStatusNameTextBox = New NonMaskedTextBox With {
				.Name = "AssetServiceItemStatusNameTextBox",
				.Height = 23
			}

			AssetServiceItemStatusNameTextBox.ControlPermissions.SecurityGroup = "Asset Processing"
			' One of only two text boxes designed as read-only; the other is
			' ServiceItemFullNameTextBox. All remaining inputs are ReadWrite.
			AssetServiceItemStatusNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

			AssetServiceItemStatusNameTextBox_Label = New Label With {
				.Caption = "Status:"
			}

			AssetServiceItemStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Processing"

			' The two combo boxes get only a name, height and permissions here; no items or data
			' source are set in this class.
			CannibalisePartsYNAnswerIDComboBox = New ComboBox With {
				.Name = "CannibalisePartsYNAnswerIDComboBox",
				.Height = 23
			}

			CannibalisePartsYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Asset Processing"
			CannibalisePartsYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite

			CannibalisePartsYNAnswerIDComboBox_Label = New Label With {
				.Caption = "Cannibalise Parts?:"
			}

			CannibalisePartsYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Processing"

			' Limited to 50 characters, the widest single-line limit on the screen apart from the
			' unlimited read-only boxes.
			CompositeFailureCodeTextBox = New NonMaskedTextBox With {
				.Name = "CompositeFailureCodeTextBox",
				.Height = 23,
				.MaxLength = 50
			}

			CompositeFailureCodeTextBox.ControlPermissions.SecurityGroup = "Asset Processing"
			CompositeFailureCodeTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite

			CompositeFailureCodeTextBox_Label = New Label With {
				.Caption = "Process Result:"
			}

			CompositeFailureCodeTextBox_Label.ControlPermissions.SecurityGroup = "Asset Processing"

			' The only multi-line box, with a 250000-character limit; its height is still 23, the
			' same as the single-line boxes, so any taller layout has to come from elsewhere.
			NotesTextBox = New NonMaskedTextBox With {
				.Name = "NotesTextBox",
				.Height = 23,
				.MaxLength = 250000,
				.IsMultiLine = True
			}

			NotesTextBox.ControlPermissions.SecurityGroup = "Asset Processing"
			NotesTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite

			NotesTextBox_Label = New Label With {
				.Caption = "Notes:"
			}

			NotesTextBox_Label.ControlPermissions.SecurityGroup = "Asset Processing"

			' The pre and post test result boxes share the same 19-character limit, so changing
			' one without the other makes them inconsistent.
			PostTestResultTextTextBox = New NonMaskedTextBox With {
				.Name = "PostTestResultTextTextBox",
				.Height = 23,
				.MaxLength = 19
			}

			PostTestResultTextTextBox.ControlPermissions.SecurityGroup = "Asset Processing"
			PostTestResultTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite

			PostTestResultTextTextBox_Label = New Label With {
				.Caption = "Post Test Result:"
			}

			PostTestResultTextTextBox_Label.ControlPermissions.SecurityGroup = "Asset Processing"

			PreTestResultTextTextBox = New NonMaskedTextBox With {
				.Name = "PreTestResultTextTextBox",
				.Height = 23,
				.MaxLength = 19
			}

			PreTestResultTextTextBox.ControlPermissions.SecurityGroup = "Asset Processing"
			PreTestResultTextTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite

			PreTestResultTextTextBox_Label = New Label With {
				.Caption = "Pre Test Result:"
			}

			PreTestResultTextTextBox_Label.ControlPermissions.SecurityGroup = "Asset Processing"

			RepairSuccessYNAnswerIDComboBox = New ComboBox With {
				.Name = "RepairSuccessYNAnswerIDComboBox",
				.Height = 23
			}

			RepairSuccessYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Asset Processing"
			RepairSuccessYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite

			RepairSuccessYNAnswerIDComboBox_Label = New Label With {
				.Caption = "Repair Pass/Fail?:"
			}

			RepairSuccessYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Processing"

			' Read-only like the status box, with no MaxLength, so the step name is displayed
			' rather than entered.
			ServiceItemFullNameTextBox = New NonMaskedTextBox With {
				.Name = "ServiceItemFullNameTextBox",
				.Height = 23
			}

			ServiceItemFullNameTextBox.ControlPermissions.SecurityGroup = "Asset Processing"
			ServiceItemFullNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

			ServiceItemFullNameTextBox_Label = New Label With {
				.Caption = "Service Step:"
			}

			ServiceItemFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Processing"

			' Allows up to 25 characters.
			SIMIMEINoTextBox = New NonMaskedTextBox With {
				.Name = "SIMIMEINoTextBox",
				.Height = 23,
				.MaxLength = 25
			}

			SIMIMEINoTextBox.ControlPermissions.SecurityGroup = "Asset Processing"
			SIMIMEINoTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite

			SIMIMEINoTextBox_Label = New Label With {
				.Caption = "SIM IMEI No:"
			}

			SIMIMEINoTextBox_Label.ControlPermissions.SecurityGroup = "Asset Processing"

			' Capped at 20 characters; its label reads "Report Value/Code:", not a software-code
			' caption, so the label text is what users see for this field.
			SoftwareCodeTextBox = New NonMaskedTextBox With {
				.Name = "SoftwareCodeTextBox",
				.Height = 23,
				.MaxLength = 20
			}

			SoftwareCodeTextBox.ControlPermissions.SecurityGroup = "Asset Processing"
			SoftwareCodeTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite

			SoftwareCodeTextBox_Label = New Label With {
				.Caption = "Report Value/Code:"
			}

			SoftwareCodeTextBox_Label.ControlPermissions.SecurityGroup = "Asset Processing"
		End Sub

		''' <summary>
		''' Header and button properties come before the record regions; all except
		''' HeaderPanelUserInfoLabel are filled by the constructor.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label
		Public Property HeaderPanelSubTitleLabel As Label
		''' <summary>
		''' The constructor never creates this label, so it is Nothing unless assigned from outside.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Label
		''' <summary>
		''' The only property here with a non-null default; it starts at a fixed screen ID, while
		''' every record property below starts as Nothing.
		''' </summary>
		Public Property AppScreenID As Integer? = 4790
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button

		Public Property Main_EditAssetServiceItem_PrevButton As Button
		Public Property Main_EditAssetServiceItem_NextButton As Button
		Public Property Main_ShowFailureCategoryButton As Button
		Public Property Main_EditAssetServiceItem_FileButton As Button

#Region "Public Properties"
		''' <summary>
		''' Each value in this region is nullable and starts as Nothing, so Nothing means "not
		''' loaded" and stays distinct from False or zero; callers must check HasValue before using
		''' a flag.
		''' </summary>
		Public Property AssetSerialNo As String = Nothing
		Public Property AssetServiceItemID As Integer? = Nothing
		Public Property CompositeTrafficLightID As Integer? = Nothing
		Public Property HasSoftwareCode As Boolean? = Nothing
		Public Property IsAllSIMRecoveryOrReplacement As Boolean? = Nothing
		Public Property IsAutoDestructionApprovedOnCriticalFail As Boolean? = Nothing
		Public Property IsCannibaliseParts As Boolean? = Nothing
		Public Property IsCannibalisePartsReq As Boolean? = Nothing
		Public Property IsCompositeCriticalFail As Boolean? = Nothing
		Public Property IsCriticalFail As Boolean? = Nothing
		Public Property IsDestructionApproved As Boolean? = Nothing
		Public Property IsDispatchApproved As Boolean? = Nothing
		Public Property IsFail As Boolean? = Nothing
		Public Property IsNotSIMRecoveryOrReplacement As Boolean? = Nothing
		Public Property IsPass As Boolean? = Nothing
		Public Property IsProcessed As Boolean? = Nothing
		Public Property IsProcessingLocked As Boolean? = Nothing
		Public Property IsRepairable As Boolean? = Nothing
		Public Property IsSIMIMEINoReq As Boolean? = Nothing
		Public Property IsTestResultDiff As Boolean? = Nothing
		Public Property IsTransferred As Boolean? = Nothing
		''' <summary>
		''' Next and previous step IDs are plain values; nothing in this class wires them to the
		''' step buttons.
		''' </summary>
		Public Property NextAssetServiceItemID As Integer? = Nothing
		Public Property PrevAssetServiceItemID As Integer? = Nothing
		Public Property SalesOrderID As Integer? = Nothing
		Public Property SalesOrderLineID As Integer? = Nothing
		Public Property ServiceItemID As Integer? = Nothing
		Public Property SubsequentProcessedItemCount As Integer? = Nothing
#End Region

#Region "Public Controls"


		''' <summary>
		''' Each input is paired with a _Label property; both halves of a pair are created together
		''' in the constructor and share the same security group.
		''' </summary>
		Public Property AssetServiceItemStatusNameTextBox_Label As Label
		Public Property AssetServiceItemStatusNameTextBox As NonMaskedTextBox
		Public Property CannibalisePartsYNAnswerIDComboBox_Label As Label
		Public Property CannibalisePartsYNAnswerIDComboBox As ComboBox
		Public Property CompositeFailureCodeTextBox_Label As Label
		Public Property CompositeFailureCodeTextBox As NonMaskedTextBox
		Public Property NotesTextBox_Label As Label
		Public Property NotesTextBox As NonMaskedTextBox
		Public Property PostTestResultTextTextBox_Label As Label
		Public Property PostTestResultTextTextBox As NonMaskedTextBox
		Public Property PreTestResultTextTextBox_Label As Label
		Public Property PreTestResultTextTextBox As NonMaskedTextBox
		Public Property RepairSuccessYNAnswerIDComboBox_Label As Label
		Public Property RepairSuccessYNAnswerIDComboBox As ComboBox
		Public Property ServiceItemFullNameTextBox_Label As Label
		Public Property ServiceItemFullNameTextBox As NonMaskedTextBox
		Public Property SIMIMEINoTextBox_Label As Label
		Public Property SIMIMEINoTextBox As NonMaskedTextBox
		Public Property SoftwareCodeTextBox_Label As Label
		Public Property SoftwareCodeTextBox As NonMaskedTextBox

#End Region
	End Class
End Namespace
