' Holds the editor's controls and record IDs, and builds each control with its caption, size and
' security settings. DataBinder reads and fills these members. The SCREENDATA module keeps the
' record DataBinder last loaded, as one module-level copy rather than one per editor instance.
Imports GALROREN.Common.Helpers

Namespace TemplateFile.Editor

Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Defaults to a fixed number; nothing in this class changes it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5365

    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

    Public Property Main_SelectFileButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Plain IDs with no control of their own, filled by DataBinder from the loaded row and from
    ''' save results; TemplateFileID stays Nothing until a record is loaded or saved.
    ''' </summary>
    Public Property FileRefID As Integer? = Nothing
    Public Property TemplateFileID As Integer? = Nothing

    Public Property FileNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FileNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property TemplateDescTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TemplateDescTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property TemplateNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TemplateNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' Only the title label gets a caption here; the subtitle gets font and colour only, and
        ' the user-info label is not created in this constructor.
        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Template File"}
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
        ' Save, Delete and Select File are flagged as data actions and limited to the System
        ' security group; the Close button has neither setting.
        Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Height = 29, .Caption = "&Save", .IsDataAction = True, .DefaultTabStop = False}
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "System"
        Me.MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Height = 29, .Caption = "&Delete", .IsDataAction = True, .DefaultTabStop = False}
        Me.MainDeleteButton.ControlPermissions.SecurityGroup = "System"

        Me.Main_SelectFileButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Select &File", .Name = "SelectFile", .Height = 23, .IsDataAction = True}
        Me.Main_SelectFileButton.ControlPermissions.SecurityGroup = "System"

        ' The file name box uses permission type Never and has no required flag or length limit,
        ' unlike the description and name boxes.
        Me.FileNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "FileNameTextBox", .Height = 23}
        Me.FileNameTextBox.ControlPermissions.SecurityGroup = "System"
        Me.FileNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Never
        Me.FileNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "File Name:"}
        Me.FileNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' Required with a 200-character limit, matched by the asterisk in its label caption. The
        ' name box below follows the same pattern with a 50-character limit.
        Me.TemplateDescTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "TemplateDescTextBox", .IsRequired = True, .MaxLength = 200, .Height = 23}
        Me.TemplateDescTextBox.ControlPermissions.SecurityGroup = "System"
        Me.TemplateDescTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Existing
        Me.TemplateDescTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Description: *"}
        Me.TemplateDescTextBox_Label.ControlPermissions.SecurityGroup = "System"

        Me.TemplateNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "TemplateNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
        Me.TemplateNameTextBox.ControlPermissions.SecurityGroup = "System"
        Me.TemplateNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Existing
        Me.TemplateNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Template: *"}
        Me.TemplateNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

    End Sub

End Class

Friend Module SCREENDATA
    Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing

    ''' <summary>
    ''' True only when an item is cached, the data layer still reports its cache ID, and its expiry
    ''' is later than now. Both checks run because Or does not short-circuit, and either failing
    ''' clears the item before returning False. Example: an expiry of 10:00 checked at exactly 10:00
    ''' counts as expired, since the test is &lt;=.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If (APSV.DataLayer.TemplateFile.CacheExists(CacheItem.CacheItemID) = False) Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then CacheItem = Nothing : Return False

        Return True

    End Function

End Module

End Namespace
