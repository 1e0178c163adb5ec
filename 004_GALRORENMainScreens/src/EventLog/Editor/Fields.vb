' Creates and holds the Event Log editor's controls and the record state shared by the other
' parts: the record ID and traffic-light ID that DataBinder fills and BusinessLogic reads. Every
' data control and label is placed in the Data Admin security group, the same group Initialise
' checks. Each data control is also given a design permission, which
' Configuration.ApplyInitialPermissions later applies.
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

Namespace EventLog.Editor

Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property AppScreenID() As Integer? = 4015
    Public Property MainCancelButton As Button
    Public Property EventLogID As Integer? = Nothing
    ''' <summary>
    ''' Read by ApplyTrafficLight; Nothing leaves the status box in the None colours.
    ''' </summary>
    Public Property TrafficLightID As Integer? = Nothing

    Public Property CompositeEventStatusNameTextBox_Label As Label
    Public Property CompositeEventStatusNameTextBox As NonMaskedTextBox
    Public Property JobDisplayNameTextBox_Label As Label
    Public Property JobDisplayNameTextBox As NonMaskedTextBox
    Public Property NotesTextBox_Label As Label
    Public Property NotesTextBox As NonMaskedTextBox


    Public Sub New(configuration As Configuration)
        _cfg = configuration
        ' create screen controls
        ' set screen headers
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Event Log"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' --------------- button controls -----------------
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        ' --------------- text controls -----------------
        CompositeEventStatusNameTextBox = New NonMaskedTextBox() With {.Name = "CompositeEventStatusNameTextBox", .Height = 23}
        CompositeEventStatusNameTextBox.ControlPermissions.SecurityGroup = "Data Admin"
        ' The status box is ReadOnly by design, while the job and notes boxes below are only
        ' Visible.
        CompositeEventStatusNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        CompositeEventStatusNameTextBox_Label = New Label() With {.Caption = "Event Status:"}
        ' Labels get the security group but no design permission type of their own.
        CompositeEventStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
        JobDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "JobDisplayNameTextBox", .Height = 23}
        JobDisplayNameTextBox.ControlPermissions.SecurityGroup = "Data Admin"
        JobDisplayNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        JobDisplayNameTextBox_Label = New Label() With {.Caption = "Job:"}
        JobDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"
        NotesTextBox = New NonMaskedTextBox() With {.Name = "NotesTextBox", .IsMultiLine = True, .Height = 23}
        NotesTextBox.ControlPermissions.SecurityGroup = "Data Admin"
        NotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
        NotesTextBox_Label = New Label() With {.Caption = "Event Details:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Data Admin"

    End Sub
End Class
End Namespace
