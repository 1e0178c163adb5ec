' Builds and holds the controls that the undo-dispatch-approval import screen places: the header
' title and subtitle labels, the Close and Save buttons, and a status text box with its label. The
' constructor creates each control once and styles it. View then reads the same instances through
' the configuration's Fields when it builds the layout, so these controls must exist before the
' screen is created. The Save button, the status box and the status label all get one security
' group name. The status box alone is also marked read-only.
Namespace ExcelImport_UndoDispatchApproval.Editor

    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AppScreenID As Integer? = 6051

        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button


        Public Property DispatchOrderFullName As String = Nothing
        Public Property DispatchOrderID As Integer? = Nothing

        Dim _cfg As Configuration

        Property ImportProgressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property ImportProgressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Sub New(configuration As Configuration)
            _cfg = configuration

            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Import Undo Dispatch Approval File"
            }

            ' The subtitle gets only a font and colour here and no caption, so its text has to be
            ' set elsewhere before it shows anything.
            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' Both buttons are 29 pixels high, which fits the 30 pixels left in View's 40-pixel
            ' button row after the cells' 10-pixel top padding. Neither takes a default tab stop.
            Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Unlike Close, Save is flagged as a data action.
            Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Save, the status box and its label share this security group name.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Dispatch Approval Import Undo"

            Me.ImportProgressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ImportProgressTextBox",
                .Height = 23
            }
            Me.ImportProgressTextBox.ControlPermissions.SecurityGroup = "Dispatch Approval Import Undo"
            ' The read-only design permission lets the status box show import messages without
            ' taking user input.
            Me.ImportProgressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

            Me.ImportProgressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Status:"}
            Me.ImportProgressTextBox_Label.ControlPermissions.SecurityGroup = "Dispatch Approval Import Undo"
        End Sub
    End Class

End Namespace
