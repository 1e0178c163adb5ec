Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security

Namespace ExcelImport_ServiceContractItem.Editor
''' <summary>
''' Holds the dialog's controls and the service contract values bound to it. Written after
''' ExcelImport_DestructionApproval.Editor's Fields, with the members this screen's files use.
''' </summary>
Public Class Fields

    Implements IFields

    Private ReadOnly _cfg As Configuration

#Region "Header Panel Fields"

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label

#End Region

#Region "Main Panel Fields"

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    Public Property ServiceContractID As Integer? = Nothing
    Public Property ServiceContractFullName As String = Nothing
    ''' <summary>True when the file's assets are removed from the contract, False when added.</summary>
    Public Property IsRemove As Boolean? = Nothing

    Public Property ImportProgressTextBox As NonMaskedTextBox

#End Region

#Region "Constructors"

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Import Quarantine Assets File"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' Name "CancelButton" is the value Configuration.IsCancelButtonActive tests for.
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' The security group Initialise checks.
        MainSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

        ImportProgressTextBox = New NonMaskedTextBox() With {.Name = "ImportProgressTextBox", .Height = 23}
        ImportProgressTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
        ' ViewOnly keeps the progress box read-only; it only shows import output.
        ImportProgressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly

    End Sub

#End Region

End Class
End Namespace
