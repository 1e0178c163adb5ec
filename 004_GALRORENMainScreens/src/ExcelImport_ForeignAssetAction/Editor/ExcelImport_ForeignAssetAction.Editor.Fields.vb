' Holds the controls and context values for the foreign asset action import screen, building each
' control with its styling in the constructor. The View reads these same instances through the
' configuration's Fields and places them in fixed-height rows, so a change of control height here
' must still fit the rows and padding set there. The client values start as Nothing.
Namespace ExcelImport_ForeignAssetAction.Editor
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AppScreenID As Integer? = 5574
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ClientID As Integer? = Nothing
        Public Property ClientName As String = Nothing
        Public Property ConsignmentClientID As Integer? = Nothing
        Public Property ImportProgressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Import Foreign Assets Action File"
            }

            ' The sub-title gets no caption here, so it stays blank until a Caption is assigned.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = System.Drawing.Color.Yellow
            }

            ' Both buttons are 29 high so they fit the 40-high button row in the View after its
            ' 10-pixel top padding (40 - 10 = 30).
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Save and the progress box share this security group, so permission settings for that
            ' group apply to both.
            MainSaveButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

            ' Height 23 fits the 29-high row in View.GetMainPanel once that cell's 6-pixel bottom
            ' padding is taken off (29 - 6 = 23).
            ImportProgressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ImportProgressTextBox",
                .Height = 23
            }
            ImportProgressTextBox.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
            ImportProgressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDesign_Editable
        End Sub
    End Class
End Namespace
