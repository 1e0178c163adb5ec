' Holds the editor's controls and the client values that Configuration, DataBinder and Controller
' all read through Configuration.Fields. The constructor builds the header labels, the Close and
' Save buttons and the import progress text box. ClientID and ClientName start empty and are
' filled by DataBinder.RefreshControls. ClientName also becomes the header subtitle on each
' refresh.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security

Namespace ExcelImport_DestructionApproval.Editor
Public Class Fields

    Implements IFields

    Private ReadOnly _cfg As Configuration

#Region "Header Panel Fields"

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

#End Region

#Region "Main Panel Fields"

    Public Property AppScreenID As Integer? = 6136

#Region "Tool Bar Fields"

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

#End Region

    ''' <summary>
    ''' When ClientID has no value, DataBinder skips the client cache lookup and clears
    ''' SCREENDATA.CacheItem, so ClientName stays Nothing.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property ClientName As String = Nothing

    Public Property ImportProgressTextBox As NonMaskedTextBox

#End Region

#Region "Constructors"

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

#Region "Header Panel Fields"

        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Import Destruction Approval File"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

#End Region

#Region "ToolBar Fields"

        ' Configuration.IsCancelButtonActive compares the active control's name with
        ' "CancelButton", so this Name must stay in step with that check.
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Destruction Approval"

        ImportProgressTextBox = New NonMaskedTextBox() With {.Name = "ImportProgressTextBox", .Height = 23}
        ImportProgressTextBox.ControlPermissions.SecurityGroup = "Destruction Approval"
        ' Configuration.ApplyInitialPermissions applies this view-only design permission for the
        ' group.
        ImportProgressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

#End Region

    End Sub

#End Region

End Class
End Namespace
