Namespace ExcelImport_SalesOrderTransferLine.Editor
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With
                                    {
                                        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                        .ForeColor = Drawing.Color.White,
                                        .Caption = "Import Transfer Assets File"
                                    }

            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With
                                       {
                                           .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                                           .ForeColor = Drawing.Color.Yellow
                                       }

            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close"}
            MainCancelButton.Height = 29
            MainCancelButton.DefaultTabStop = False

            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save"}
            MainSaveButton.Height = 29
            MainSaveButton.DefaultTabStop = False
            MainSaveButton.ControlPermissions.SecurityGroup = "Consignment Asset Import"

            ImportProgressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ImportProgressTextBox"}
            ImportProgressTextBox.Height = 23
            ImportProgressTextBox.ControlPermissions.SecurityGroup = "Consignment Asset Import"
            ImportProgressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        End Sub

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AppScreenID As Integer? = 4799

        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property SalesOrderFullName As String = Nothing
        Public Property SalesOrderID As Integer?

        Public Property ImportProgressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    End Class
End Namespace
