' Builds the editor's header labels, Save and Close buttons, and two required input controls with
' their labels, and carries the record keys the editor works on. All controls are created in the
' constructor with fixed captions, heights and fonts. The save button, both inputs and their
' labels share the same security group string, so renaming that group means changing each
' occurrence here. The user info label is not created and stays Nothing after construction.
Namespace AssetPreCheckInItem.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AppScreenID As Integer? = 6012
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' The constructor leaves these keys Nothing, so any reader must check HasValue before using
    ''' them.
    ''' </summary>
    Public Property AssetPreCheckInID As Integer? = Nothing
    Public Property AssetPreCheckInItemID As Integer? = Nothing
    Public Property ConsignmentClientID As Integer? = Nothing
    Public Property TrackingCode As String = Nothing

    Public Property AssetSerialNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AssetSerialNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property WorkReqAtCheckInYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property WorkReqAtCheckInYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Sub New(ByVal configuration As Configuration)
        Me._cfg = configuration

        ' The title caption is fixed at construction, while the subtitle gets only a font and
        ' colour and no caption.
        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
               .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
               .ForeColor = Color.White,
               .Caption = "Add Asset"
         }
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
               .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
               .ForeColor = Color.Yellow
         }
        ' Both buttons share height 29 and DefaultTabStop False so they line up and behave alike
        ' in the footer.
        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
               .Name = "CancelButton",
               .Caption = "&Close",
               .Height = 29,
               .DefaultTabStop = False
         }
        Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
               .IsDataAction = True,
               .Caption = "&Save",
               .Height = 29,
               .DefaultTabStop = False
         }
        ' Only the save button is given the security group; the close button gets no permission
        ' settings here.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Asset Pre Check In"

        ' IsRequired matches the asterisk in the label caption, so both must change together if
        ' the field becomes optional; MaxLength caps serial numbers at 25 characters.
        Me.AssetSerialNoTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "AssetSerialNoTextBox",
            .IsRequired = True,
            .MaxLength = 25,
            .Height = 23
        }
        Me.AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "Asset Pre Check In"
        ' Both inputs get ForceReadOnly as their design permission, while their labels get only
        ' the security group.
        Me.AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ForceReadOnly
        Me.AssetSerialNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Serial No: *"}
        Me.AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Asset Pre Check In"

        Me.WorkReqAtCheckInYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "WorkReqAtCheckInYNAnswerIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
        Me.WorkReqAtCheckInYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "Asset Pre Check In"
        Me.WorkReqAtCheckInYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ForceReadOnly
        Me.WorkReqAtCheckInYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Needs Work at Check In?: *"}
        Me.WorkReqAtCheckInYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Pre Check In"

    End Sub

End Class

End Namespace
