' Creates and holds the controls and values that the import screen shows: a header title and
' subtitle, Close and Save buttons, and a status box with its label. The View places these same
' instances into its layout, and the Configuration fills ClientID and ClientName from the spawn
' parameters. Save, the status box and its label all share one security group, so permissions for
' that group govern all three.
Namespace ExcelImport_UndoRepatAssetAction.Editor
Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields
    
#Region "Private Variables"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Import Undo Repat Asset Action File"}
        ' The subtitle is created without a caption, unlike the title above it.
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Save is flagged as a data action, and neither button takes a default tab stop.
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Repat Asset Action Decison Undo"

        ImportProgressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ImportProgressTextBox", .Height = 23}
        ImportProgressTextBox.ControlPermissions.SecurityGroup = "Repat Asset Action Decison Undo"
        ' The design permission makes the status box read-only, so users can read its text but
        ' cannot edit it.
        ImportProgressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        ImportProgressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Status:"}
        ImportProgressTextBox_Label.ControlPermissions.SecurityGroup = "Repat Asset Action Decison Undo"
    End Sub

#End Region

#Region "Properties"

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property AppScreenID As Integer? = 6030
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Both values stay empty until PrepareSpawnParameters in Configuration sets them from the
    ''' spawned client.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property ClientName As String = Nothing

    Public Property ImportProgressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ImportProgressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

End Class
End Namespace
