Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security

Namespace RemoteServer.Editor
''' <summary>
''' The remote server editor's controls, one per column usp_System_SaveRemoteServer takes, all in the
''' System security group. Written after TemplateFile.Editor's fields.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Labels.Label
    Public Property HeaderPanelSubTitleLabel As Labels.Label
    Public Property HeaderPanelUserInfoLabel As Labels.Label
    Public Property AppScreenID As Integer?
    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button
    ''' <summary>
    ''' Nothing means a new row. DataBinder sets it from the spawn parameters on the first load and
    ''' from the returned ID after a successful save.
    ''' </summary>
    Public Property RemoteServerID As Integer? = Nothing
    ''' <summary>
    ''' This has no control. It is read from the loaded row and passed back unchanged on save, and
    ''' it stays Nothing for a new record.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property ServerTypeIDComboBox As ComboBoxes.ComboBox
    Public Property ServerTypeIDComboBox_Label As Labels.Label
    Public Property AdminNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property AdminNameTextBox_Label As Labels.Label
    Public Property DisplayNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property DisplayNameTextBox_Label As Labels.Label
    Public Property ServerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property ServerNameTextBox_Label As Labels.Label
    Public Property PortTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property PortTextBox_Label As Labels.Label
    Public Property IsSecureCheckBox As CheckBoxes.CheckBox
    Public Property IsSecureCheckBox_Label As Labels.Label
    Public Property UserNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property UserNameTextBox_Label As Labels.Label
    Public Property LoginPasswordTextBox As TextBoxes.NonMaskedTextBox
    Public Property LoginPasswordTextBox_Label As Labels.Label
    Public Property RootFolderTextBox As TextBoxes.NonMaskedTextBox
    Public Property RootFolderTextBox_Label As Labels.Label
    Public Property UNCFolderTextBox As TextBoxes.NonMaskedTextBox
    Public Property UNCFolderTextBox_Label As Labels.Label
    Public Property EmailSignatureTextBox As TextBoxes.NonMaskedTextBox
    Public Property EmailSignatureTextBox_Label As Labels.Label

    ''' <summary>The data controls with their labels, in the order the view places them.</summary>
    Friend ReadOnly Property DataControls As List(Of Base.BaseControl)

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        HeaderPanelTitleLabel = New Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Remote Server"}
        HeaderPanelSubTitleLabel = New Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' Configuration.IsCancelButtonActive compares the active control's Name with the string
        ' CancelButton, so renaming this button changes that result.
        MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
        MainSaveButton = New Buttons.Button With {.Height = 29, .Caption = "&Save", .IsDataAction = True, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "System"

        ' The five controls marked IsRequired, whose labels end in an asterisk, match the five
        ' checks in DataBinder.Main_PreSave. Making another field required means changing the
        ' flag, the label and that method together.
        ServerTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "ServerTypeIDComboBox", .IsRequired = True, .Height = 23}
        ServerTypeIDComboBox_Label = New Labels.Label With {.Caption = "Server Type: *"}
        AdminNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "AdminNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
        AdminNameTextBox_Label = New Labels.Label With {.Caption = "Admin Name: *"}
        DisplayNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "DisplayNameTextBox", .MaxLength = 100, .Height = 23}
        DisplayNameTextBox_Label = New Labels.Label With {.Caption = "Display Name:"}
        ServerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ServerNameTextBox", .IsRequired = True, .MaxLength = 200, .Height = 23}
        ServerNameTextBox_Label = New Labels.Label With {.Caption = "Server Name: *"}
        ' Port is held as an Integer between 0 and 65535 and shown with the d0 format, so 8080
        ' displays as 8080 with no separators or decimals. DataBinder passes it to the save as
        ' Integer?.
        PortTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "PortTextBox", .IsRequired = True, .FormatString = "d0", .MinValue = 0, .MaxValue = 65535, .Height = 23}
        PortTextBox_Label = New Labels.Label With {.Caption = "Port: *"}
        IsSecureCheckBox = New CheckBoxes.CheckBox With {.Name = "IsSecureCheckBox", .Height = 23}
        IsSecureCheckBox_Label = New Labels.Label With {.Caption = "Secure?:"}
        UserNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "UserNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
        UserNameTextBox_Label = New Labels.Label With {.Caption = "User Name: *"}
        LoginPasswordTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "LoginPasswordTextBox", .MaxLength = 100, .Height = 23}
        LoginPasswordTextBox_Label = New Labels.Label With {.Caption = "Password:"}
        RootFolderTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "RootFolderTextBox", .MaxLength = 200, .Height = 23}
        RootFolderTextBox_Label = New Labels.Label With {.Caption = "Root Folder:"}
        UNCFolderTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "UNCFolderTextBox", .MaxLength = 200, .Height = 23}
        UNCFolderTextBox_Label = New Labels.Label With {.Caption = "UNC Folder:"}
        ' This is the only multi-line field and the only text box without a MaxLength.
        ' View.GetMainPanel gives its row a height of 75 instead of 29 to fit this 69-high box.
        EmailSignatureTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "EmailSignatureTextBox", .IsMultiLine = True, .Height = 69}
        EmailSignatureTextBox_Label = New Labels.Label With {.Caption = "Email Signature:"}

        ' Entries must stay in label and control pairs, because View.GetMainPanel steps through
        ' the list by two, taking index i as the label and i + 1 as the control. For example,
        ' indexes 8 and 9 hold the Port label and box and become row 4. An unpaired entry would
        ' misplace every later row.
        DataControls = New List(Of Base.BaseControl) From {
            ServerTypeIDComboBox_Label, ServerTypeIDComboBox, AdminNameTextBox_Label, AdminNameTextBox, DisplayNameTextBox_Label, DisplayNameTextBox,
            ServerNameTextBox_Label, ServerNameTextBox, PortTextBox_Label, PortTextBox, IsSecureCheckBox_Label, IsSecureCheckBox,
            UserNameTextBox_Label, UserNameTextBox, LoginPasswordTextBox_Label, LoginPasswordTextBox, RootFolderTextBox_Label, RootFolderTextBox,
            UNCFolderTextBox_Label, UNCFolderTextBox, EmailSignatureTextBox_Label, EmailSignatureTextBox}
        ' Every entry is put in the System group, but only non-label controls get the Existing
        ' design permission type. Configuration.ApplyInitialPermissions later applies permissions
        ' over this same list.
        For Each control In DataControls
            control.ControlPermissions.SecurityGroup = "System"
            If Not TypeOf control Is Labels.Label Then control.ControlPermissions.DesignPermissionType = PermissionType.Existing
        Next
    End Sub
End Class

''' <summary>The loaded remote server row and the server types of the combo.</summary>
Friend Module SCREENDATA
    ''' <summary>
    ''' This module is shared by every editor instance. The value is Nothing for a new record, and
    ''' Configuration.ShowScreen clears it before the first Refresh.
    ''' </summary>
    Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing
    Public Property ServerTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

    ''' <summary>
    ''' A False result makes Configuration.Refresh reload the controls. A held row counts as valid
    ''' only while the data layer still has its cache entry and its expiry time is later than now,
    ''' so an expiry equal to now already fails. On failure the row is cleared, and the next call
    ''' returns False at once without asking the data layer.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' Or evaluates both tests, so CacheExists is always called. The colon keeps both the
        ' clearing and the Return inside the single-line If.
        If (APSV.DataLayer.RemoteServer.CacheExists(CacheItem.CacheItemID) = False) Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then CacheItem = Nothing : Return False
        Return True
    End Function
End Module

End Namespace
