' Builds every control the conveyor lane editor exposes through IFields: a header title and
' subtitle, Close and Save buttons, nine flag checkboxes each paired with a caption label, and an
' integer lane number box. All of this is done once, in the constructor, so the properties already
' hold ready-made controls when the instance is handed out. The Save button, each checkbox, the
' lane number box and every caption label share the "ConveyorLane" security group. The checkboxes
' are Editable by design, while the lane number is ReadOnly. Nullable screen state
' (ConveyorLaneID, IsTHN) and a default AppScreenID travel with the controls.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Namespace ConveyorLane.Editor
Public Class Fields
	Implements IFields
	
	Private ReadOnly _cfg As Configuration
	
	''' <summary>
	''' The checkboxes follow one pattern: create the box with a Name and height 23, set the
	''' security group, set the design permission, then create its label in the same group. A new
	''' flag should copy all four steps so it gets the same permissions as its neighbours.
	''' </summary>
	Sub New(configuration As Configuration)
		
		_cfg = configuration
		
		' The title has a fixed caption, but the subtitle is only styled here (12pt, yellow) and
		' gets no caption, so whatever text it shows must be assigned after construction.
		Me.HeaderPanelTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Conveyor Lane"}
		Me.HeaderPanelSubTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
		
		' Close gets a Name but no security group, unlike Save, so the permission settings placed
		' on Save do not apply to it.
		Me.MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
		' Save is flagged as a data action and, like the data controls, belongs to the
		' "ConveyorLane" group.
		Me.MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
		Me.MainSaveButton.ControlPermissions.SecurityGroup = "ConveyorLane"
		
		Me.IsDisposalCheckBox = New CheckBoxes.CheckBox With {.Name = "IsDisposalCheckBox", .Height = 23}
		Me.IsDisposalCheckBox.ControlPermissions.SecurityGroup = "ConveyorLane"
		Me.IsDisposalCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
		Me.IsDisposalCheckBox_Label = New Label With {.Caption = "Disposal?:"}
		Me.IsDisposalCheckBox_Label.ControlPermissions.SecurityGroup = "ConveyorLane"
		
		Me.IsErrorCheckBox = New CheckBoxes.CheckBox With {.Name = "IsErrorCheckBox", .Height = 23}
		Me.IsErrorCheckBox.ControlPermissions.SecurityGroup = "ConveyorLane"
		Me.IsErrorCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
		Me.IsErrorCheckBox_Label = New Label With {.Caption = "Error?:"}
		Me.IsErrorCheckBox_Label.ControlPermissions.SecurityGroup = "ConveyorLane"
		
		Me.IsForeignAssetOrUnknownCheckBox = New CheckBoxes.CheckBox With {.Name = "IsForeignAssetOrUnknownCheckBox", .Height = 23}
		Me.IsForeignAssetOrUnknownCheckBox.ControlPermissions.SecurityGroup = "ConveyorLane"
		Me.IsForeignAssetOrUnknownCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
		Me.IsForeignAssetOrUnknownCheckBox_Label = New Label With {.Caption = "Foreign Asset Or Unknown?:"}
		Me.IsForeignAssetOrUnknownCheckBox_Label.ControlPermissions.SecurityGroup = "ConveyorLane"
		
		Me.IsOtherOutputCheckBox = New CheckBoxes.CheckBox With {.Name = "IsOtherOutputCheckBox", .Height = 23}
		Me.IsOtherOutputCheckBox.ControlPermissions.SecurityGroup = "ConveyorLane"
		Me.IsOtherOutputCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
		' The caption reads "Other Stock Cage Parameters?:" even though the control is
		' IsOtherOutputCheckBox, so search by control name rather than by on-screen text.
		Me.IsOtherOutputCheckBox_Label = New Label With {.Caption = "Other Stock Cage Parameters?:"}
		Me.IsOtherOutputCheckBox_Label.ControlPermissions.SecurityGroup = "ConveyorLane"
		
		Me.IsOtherOwnerCheckBox = New CheckBoxes.CheckBox With {.Name = "IsOtherOwnerCheckBox", .Height = 23}
		Me.IsOtherOwnerCheckBox.ControlPermissions.SecurityGroup = "ConveyorLane"
		Me.IsOtherOwnerCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
		' On the VictorianRTO app instance, this box also gets a ReadOnly app-instance permission
		' on top of its Editable design permission. On any other instance the constructor leaves
		' that permission untouched.
		If Common.Helpers.APSV.AppInstance = DAL.Constants.Enums.DBAppInstance.VictorianRTO Then
			Me.IsOtherOwnerCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.ReadOnly
		End If
		
		Me.IsOtherOwnerCheckBox_Label = New Label With {.Caption = "All Other Owners?:"}
		Me.IsOtherOwnerCheckBox_Label.ControlPermissions.SecurityGroup = "ConveyorLane"
		
		Me.IsQuarantineOrStorageCheckBox = New CheckBoxes.CheckBox With {.Name = "IsQuarantineOrStorageCheckBox", .Height = 23}
		Me.IsQuarantineOrStorageCheckBox.ControlPermissions.SecurityGroup = "ConveyorLane"
		Me.IsQuarantineOrStorageCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
		Me.IsQuarantineOrStorageCheckBox_Label = New Label With {.Caption = "Quarantine Or Storage?:"}
		Me.IsQuarantineOrStorageCheckBox_Label.ControlPermissions.SecurityGroup = "ConveyorLane"
		
		Me.IsTriageRefubishmentCheckBox = New CheckBoxes.CheckBox With {.Name = "IsTriageRefubishmentCheckBox", .Height = 23}
		Me.IsTriageRefubishmentCheckBox.ControlPermissions.SecurityGroup = "ConveyorLane"
		Me.IsTriageRefubishmentCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
		Me.IsTriageRefubishmentCheckBox_Label = New Label With {.Caption = "Triage Refubishment?:"}
		Me.IsTriageRefubishmentCheckBox_Label.ControlPermissions.SecurityGroup = "ConveyorLane"
		
		Me.IsUnknownOwnerCheckBox = New CheckBoxes.CheckBox With {.Name = "IsUnknownOwnerCheckBox", .Height = 23}
		Me.IsUnknownOwnerCheckBox.ControlPermissions.SecurityGroup = "ConveyorLane"
		Me.IsUnknownOwnerCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
		' This is the same VictorianRTO rule as for IsOtherOwnerCheckBox, and these are the only
		' two controls it covers, so change both blocks together if the rule moves.
		If Common.Helpers.APSV.AppInstance = DAL.Constants.Enums.DBAppInstance.VictorianRTO Then
			Me.IsUnknownOwnerCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.ReadOnly
		End If
		
		Me.IsUnknownOwnerCheckBox_Label = New Label With {.Caption = "Unknown Owner?:"}
		Me.IsUnknownOwnerCheckBox_Label.ControlPermissions.SecurityGroup = "ConveyorLane"
		
		Me.IsWorkReqAtCheckInCheckBox = New CheckBoxes.CheckBox With {.Name = "IsWorkReqAtCheckInCheckBox", .Height = 23}
		Me.IsWorkReqAtCheckInCheckBox.ControlPermissions.SecurityGroup = "ConveyorLane"
		Me.IsWorkReqAtCheckInCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
		Me.IsWorkReqAtCheckInCheckBox_Label = New Label With {.Caption = "Needs Work At Check In?:"}
		Me.IsWorkReqAtCheckInCheckBox_Label.ControlPermissions.SecurityGroup = "ConveyorLane"
		
		' The box holds an Integer and formats it with "d0", a plain decimal with no zero padding,
		' so 7 displays as "7". Its design permission is ReadOnly, the only data control here that
		' is not Editable.
		Me.LaneNoTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "LaneNoTextBox", .FormatString = "d0", .Height = 23}
		Me.LaneNoTextBox.ControlPermissions.SecurityGroup = "ConveyorLane"
		Me.LaneNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
		Me.LaneNoTextBox_Label = New Label With {.Caption = "Lane No:"}
		Me.LaneNoTextBox_Label.ControlPermissions.SecurityGroup = "ConveyorLane"
		
	End Sub
	
	''' <summary>
	''' Nullable, but it starts at 6008 rather than Nothing, so every new instance carries that
	''' screen ID unless a caller overwrites it.
	''' </summary>
	Public Property AppScreenID As Integer? = 6008
	''' <summary>
	''' It stays Nothing until a caller assigns a lane, so code reading it must handle the empty
	''' case.
	''' </summary>
	Public Property ConveyorLaneID As Integer? = Nothing
	Public Property HeaderPanelSubTitleLabel As Label
	Public Property HeaderPanelTitleLabel As Label
	Public Property HeaderPanelUserInfoLabel As Label
	Public Property IsDisposalCheckBox As CheckBoxes.CheckBox
	Public Property IsDisposalCheckBox_Label As Label
	Public Property IsErrorCheckBox As CheckBoxes.CheckBox
	Public Property IsErrorCheckBox_Label As Label
	Public Property IsForeignAssetOrUnknownCheckBox As CheckBoxes.CheckBox
	Public Property IsForeignAssetOrUnknownCheckBox_Label As Label
	Public Property IsOtherOutputCheckBox As CheckBoxes.CheckBox
	Public Property IsOtherOutputCheckBox_Label As Label
	Public Property IsOtherOwnerCheckBox As CheckBoxes.CheckBox
	Public Property IsOtherOwnerCheckBox_Label As Label
	Public Property IsQuarantineOrStorageCheckBox As CheckBoxes.CheckBox
	Public Property IsQuarantineOrStorageCheckBox_Label As Label
	''' <summary>
	''' It is a three-state value, and Nothing (the default) is distinct from False.
	''' </summary>
	Public Property IsTHN As Boolean? = Nothing
	Public Property IsTriageRefubishmentCheckBox As CheckBoxes.CheckBox
	Public Property IsTriageRefubishmentCheckBox_Label As Label
	Public Property IsUnknownOwnerCheckBox As CheckBoxes.CheckBox
	Public Property IsUnknownOwnerCheckBox_Label As Label
	Public Property IsWorkReqAtCheckInCheckBox As CheckBoxes.CheckBox
	Public Property IsWorkReqAtCheckInCheckBox_Label As Label
	Public Property LaneNoTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
	Public Property LaneNoTextBox_Label As Label
	Public Property MainCancelButton As Buttons.Button
	Public Property MainSaveButton As Buttons.Button
End Class
End Namespace
