Option Strict On
Option Explicit On

Imports RalnoRo.WinForms.Properties
Imports GALROREN.Common.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons

Namespace About.Editor

''' <summary>
''' Holds the screen's controls. Every data control and label is tied to the Universal Full Access
''' security group.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Header labels placed by the View's header section. The title and subtitle are created in the
    ''' constructor, but the user-info label is not assigned there, so it stays Nothing unless
    ''' something outside this class sets it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    ''' <summary>
    ''' Nullable and never set in this class, so it stays Nothing until something outside assigns
    ''' it.
    ''' </summary>
    Public Property AppScreenID() As Integer?
    ''' <summary>
    ''' Controller's constructor attaches this button's Click to BusinessLogic.CancelButton_Click.
    ''' Fields must therefore be built before Controller, or that AddHandler meets a Nothing button.
    ''' </summary>
    Public Property MainCancelButton As Button

    ''' <summary>
    ''' Each text box has a matching _Label property. View puts the label in a fixed 195-wide cell
    ''' and the box in the rest of the same row.
    ''' </summary>
    Public Property DisplayNameTextBox_Label As Label
    Public Property DisplayNameTextBox As NonMaskedTextBox
    Public Property VersionTextBox_Label As Label
    Public Property VersionTextBox As NonMaskedTextBox
    Public Property DatabaseTextBox_Label As Label
    Public Property DatabaseTextBox As NonMaskedTextBox


    Public Sub New(configuration As Configuration)
        _cfg = configuration
        ' create screen controls
        ' set screen headers
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "About"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' --------------- button controls -----------------
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        ' --------------- text controls -----------------
        DisplayNameTextBox = New NonMaskedTextBox() With {.Name = "DisplayNameTextBox", .Height = 23}
        ' The data controls get a design permission of Visible, in keeping with the read-only
        ' screen. The labels get only the security group.
        DisplayNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        DisplayNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        DisplayNameTextBox_Label = New Label() With {.Caption = "Program:"}
        DisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"
        VersionTextBox = New NonMaskedTextBox() With {.Name = "VersionTextBox", .Height = 23}
        VersionTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        VersionTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        VersionTextBox_Label = New Label() With {.Caption = "Version:"}
        VersionTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"
        DatabaseTextBox = New NonMaskedTextBox() With {.Name = "DatabaseTextBox", .Height = 23}
        DatabaseTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        DatabaseTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        DatabaseTextBox_Label = New Label() With {.Caption = "Database:"}
        DatabaseTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

    End Sub
End Class
End Namespace
