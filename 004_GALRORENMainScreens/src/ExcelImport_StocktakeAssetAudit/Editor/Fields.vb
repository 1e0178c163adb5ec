' Builds the controls that the import screen's layout places: two header labels, the Close and
' Save buttons and the import progress box. The configuration passed in is stored but not read by
' the constructor. Every control is created here, so View can reference the same instances once
' Fields exists.
Imports RalnoRo

Namespace ExcelImport_StocktakeAssetAudit.Editor
    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(14, False),
                .ForeColor = Color.White,
                .Caption = "Import Stocktake Asset Audit File"
            }
            HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(12, False),
                .ForeColor = Color.Yellow
            }
            ' Both buttons are kept out of the default tab order, and only Save is flagged as a
            ' data action.
            MainCancelButton = New WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Stocktake"

            ImportProgressTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ImportProgressTextBox", .Height = 23}
            ' Save and the progress box share the Stocktake security group, and the box is also
            ' given a Visible design permission type.
            ImportProgressTextBox.ControlPermissions.SecurityGroup = "Stocktake"
            ImportProgressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        End Sub
    End Class
End Namespace
