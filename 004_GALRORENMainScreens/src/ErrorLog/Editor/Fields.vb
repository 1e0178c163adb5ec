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

Namespace ErrorLog.Editor

''' <summary>
''' Holds the screen's controls and keys. Every data control and label is tied to the System
''' security group.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property AppScreenID() As Integer?
    ''' <summary>
    ''' Close button. Its Name "CancelButton" is what Configuration.IsCancelButtonActive compares
    ''' against. Controller attaches its Click to BusinessLogic.CancelButton_Click, and Alt+C fires
    ''' that handler only while this button's permission is EnabledAndEditable.
    ''' </summary>
    Public Property MainCancelButton As Button
    ''' <summary>
    ''' Key of the row to show. On the first refresh, DataBinder resets it and copies
    ''' SpawnParameters.ErrorLogID into it. While it has no value, LoadScreenData clears the cache
    ''' and the three text boxes are not filled.
    ''' </summary>
    Public Property ErrorLogID As Integer? = Nothing

    Public Property ErrorTypeNameTextBox_Label As Label
    ''' <summary>
    ''' The three text boxes are cleared on first load. DataBinder.RefreshControls then fills them
    ''' with the ERRORTYPENAME, EVENTNAME and ERRORTEXT values of the single cached row.
    ''' </summary>
    Public Property ErrorTypeNameTextBox As NonMaskedTextBox
    Public Property EventNameTextBox_Label As Label
    Public Property EventNameTextBox As NonMaskedTextBox
    Public Property ErrorTextTextBox_Label As Label
    Public Property ErrorTextTextBox As NonMaskedTextBox


    ''' <summary>
    ''' Initialise builds Fields before DataBinder, BusinessLogic, Controller and View, because
    ''' those read these controls in their constructors or in later calls.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration
        ' create screen controls
        ' set screen headers
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Error Log"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' --------------- button controls -----------------
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        ' --------------- text controls -----------------
        ErrorTypeNameTextBox = New NonMaskedTextBox() With {.Name = "ErrorTypeNameTextBox", .Height = 23}
        ' The data controls get a design permission of Visible, in keeping with the read-only
        ' screen. The labels get only the security group.
        ErrorTypeNameTextBox.ControlPermissions.SecurityGroup = "System"
        ' Configuration.ApplyInitialPermissions applies the permission of each of these six
        ' controls once, after they have all been created here.
        ErrorTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        ErrorTypeNameTextBox_Label = New Label() With {.Caption = "Error Type:"}
        ErrorTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "System"
        EventNameTextBox = New NonMaskedTextBox() With {.Name = "EventNameTextBox", .Height = 23}
        EventNameTextBox.ControlPermissions.SecurityGroup = "System"
        EventNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        EventNameTextBox_Label = New Label() With {.Caption = "Event:"}
        EventNameTextBox_Label.ControlPermissions.SecurityGroup = "System"
        ' Multi-line, but with the same 23-pixel height as the others. The View places it in the
        ' percent row, which lets it grow into the space left over.
        ErrorTextTextBox = New NonMaskedTextBox() With {.Name = "ErrorTextTextBox", .IsMultiLine = True, .Height = 23}
        ErrorTextTextBox.ControlPermissions.SecurityGroup = "System"
        ErrorTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        ErrorTextTextBox_Label = New Label() With {.Caption = "Error:"}
        ErrorTextTextBox_Label.ControlPermissions.SecurityGroup = "System"

    End Sub
End Class
End Namespace
