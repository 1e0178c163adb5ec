' Builds every control for an API testing screen in the constructor and exposes each one through a
' public property, as the IFields interface requires. The controls group by name into login,
' conveyor mode, asset check-in and re-sort sets, plus header labels and two buttons tagged with
' the API Calls security group. Each set has a Post or Get button, a Clear button and a multi-line
' response box, and most sets also have input boxes with matching labels. Every control is fully
' configured before the tab strip is assembled. The stored configuration is used only at the very
' end, to set up key handling on that strip.
Imports RalnoRo

Namespace ConveyorTestHarness.Details
Public Class Fields : Implements WinForms.Interfaces.IFields
  ''' <summary>
  ''' Kept only so the constructor's final step can pass it to the tab strip's key handler setup; no
  ''' other member of this class reads it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' The title label gets a fixed caption. The subtitle label gets only its font and colour here,
  ''' so its caption stays unset. The user-info label's caption is built once from the current user.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label
  Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label
  Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label

  ''' <summary>
  ''' Nullable and pre-set by the property initializer, which runs before the constructor body.
  ''' Because the setter is public, callers can overwrite it or set it to Nothing at any time.
  ''' </summary>
  Public Property AppScreenID As Integer? = 6013

  ''' <summary>
  ''' Built last in the constructor from the four tab properties below. The strip keeps the Tab
  ''' instances that existed at that moment, so assigning a new Tab to one of those properties
  ''' afterwards does not change the strip's contents.
  ''' </summary>
  Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
  ''' <summary>
  ''' Each tab's Name matches its Caption apart from spacing, except the re-sort tab: its Name is
  ''' ConveyorLane_ByAssetSerialNo but its caption reads Re-Sort. Code that finds a tab by Name must
  ''' use those Name values.
  ''' </summary>
  Public Property LoginTab As WinForms.Layout.Tabs.Tab
  Public Property ConveyorModeTab As WinForms.Layout.Tabs.Tab
  Public Property AssetCheckInTab As WinForms.Layout.Tabs.Tab
  Public Property ConveyorLane_ByAssetSerialNoTab As WinForms.Layout.Tabs.Tab

  ''' <summary>
  ''' These two buttons are the only controls placed in the API Calls security group. They are also
  ''' 29 high, where every per-tab button is 23.
  ''' </summary>
  Public Property ViewAssetCheckInButton As WinForms.Controls.Buttons.Button
  Public Property ViewConveyorAssetButton As WinForms.Controls.Buttons.Button

  ''' <summary>
  ''' Per-tab action buttons. The Name values repeat, with Post used three times and Clear four
  ''' times. A Name alone therefore does not show which tab a button belongs to; only the property
  ''' holding it does.
  ''' </summary>
  Public Property Login_PostButton As WinForms.Controls.Buttons.Button
  Public Property Login_ClearButton As WinForms.Controls.Buttons.Button
  Public Property ConveyorMode_GetButton As WinForms.Controls.Buttons.Button
  Public Property ConveyorMode_ClearButton As WinForms.Controls.Buttons.Button
  Public Property AssetCheckIn_PostButton As WinForms.Controls.Buttons.Button
  Public Property AssetCheckIn_ClearButton As WinForms.Controls.Buttons.Button
  Public Property ConveyorLane_ByAssetSerialNo_PostButton As WinForms.Controls.Buttons.Button
  Public Property ConveyorLane_ByAssetSerialNo_ClearButton As WinForms.Controls.Buttons.Button

  ''' <summary>
  ''' Response boxes are multi-line and get the View permission type, while input boxes get Design.
  ''' Each input has a matching _Label property for its caption, but response boxes have no label.
  ''' </summary>
  Public Property LoginResponseTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property PasswordTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property PasswordTextBox_Label As WinForms.Controls.Labels.Label
  Public Property UsernameTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property UsernameTextBox_Label As WinForms.Controls.Labels.Label
  Public Property ConveyorModeResponseTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property AssetCheckInResponseTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property AssetModelTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property AssetModelTextBox_Label As WinForms.Controls.Labels.Label
  Public Property AssetSerialNoTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property AssetSerialNoTextBox_Label As WinForms.Controls.Labels.Label
  Public Property BadgeTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property BadgeTextBox_Label As WinForms.Controls.Labels.Label
  ''' <summary>
  ''' The only check box input. Like the text boxes, it gets its caption from a separate label
  ''' control.
  ''' </summary>
  Public Property HasAttachedAssetCheckBox As WinForms.Controls.CheckBoxes.CheckBox
  Public Property HasAttachedAssetCheckBox_Label As WinForms.Controls.Labels.Label
  Public Property LabelTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property LabelTextBox_Label As WinForms.Controls.Labels.Label
  Public Property ManufacturerTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property ManufacturerTextBox_Label As WinForms.Controls.Labels.Label
  Public Property ManufacturerSerialNoTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property ManufacturerSerialNoTextBox_Label As WinForms.Controls.Labels.Label
  Public Property ManufactureYearTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property ManufactureYearTextBox_Label As WinForms.Controls.Labels.Label
  Public Property ModuleSerialNoTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property ModuleSerialNoTextBox_Label As WinForms.Controls.Labels.Label
  Public Property UniqueIdentifierTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property UniqueIdentifierTextBox_Label As WinForms.Controls.Labels.Label
  ''' <summary>
  ''' The re-sort inputs repeat two check-in fields as separate controls. Their labels reuse the
  ''' check-in captions AssetSerialNo: and UniqueIdentifier:, so the captions alone don't
  ''' distinguish the two pairs.
  ''' </summary>
  Public Property ReSortAssetSerialNoTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property ReSortAssetSerialNoTextBox_Label As WinForms.Controls.Labels.Label
  Public Property ReSortResponseTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property ReSortUniqueIdentifierTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property ReSortUniqueIdentifierTextBox_Label As WinForms.Controls.Labels.Label

  ''' <summary>
  ''' WFSV.CurrentUser must already be set when this runs, because the header caption reads
  ''' DisplayName and UserRole from it. If CurrentUser is Nothing, that member access throws a
  ''' NullReferenceException and no Fields instance is produced.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration

    ' Header fonts differ only in point size: 14 for the title, 12 for the subtitle and 8.25 for
    ' the user info. The two Boolean arguments are False throughout.
    HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {
        .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False),
        .ForeColor = Color.White,
        .Caption = "API Testing"}
    HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {
        .Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False),
        .ForeColor = Color.Yellow}
    ' The caption is joined once, as the display name, a spaced hyphen, then the role. If the
    ' current user changes later, this text is not updated. AutoSize is off, so the text keeps its
    ' TopRight alignment inside the label's given size instead of the label shrinking to fit.
    HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label With {
        .Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & WinForms.Settings.WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
        .ForeColor = Color.White,
        .TextAlignment = ContentAlignment.TopRight}

    ' Every tab is put in the System security group. This is done in its own statement because a
    ' Visual Basic object initializer can assign only direct members, not a property of the nested
    ' ControlPermissions object.
    LoginTab = New WinForms.Layout.Tabs.Tab With {.Name = "Login", .Caption = "Login"}
    LoginTab.ControlPermissions.SecurityGroup = "System"
    ConveyorModeTab = New WinForms.Layout.Tabs.Tab With {.Name = "ConveyorMode", .Caption = "Conveyor Mode"}
    ConveyorModeTab.ControlPermissions.SecurityGroup = "System"
    AssetCheckInTab = New WinForms.Layout.Tabs.Tab With {.Name = "AssetCheckIn", .Caption = "Asset Check In"}
    AssetCheckInTab.ControlPermissions.SecurityGroup = "System"
    ' The Name differs from the Caption here. A lookup by Name must use
    ' ConveyorLane_ByAssetSerialNo; Re-Sort will not match.
    ConveyorLane_ByAssetSerialNoTab = New WinForms.Layout.Tabs.Tab With {.Name = "ConveyorLane_ByAssetSerialNo", .Caption = "Re-Sort"}
    ConveyorLane_ByAssetSerialNoTab.ControlPermissions.SecurityGroup = "System"

    ' Both navigation buttons have IsDataAction set to False, as do all eight per-tab buttons.
    ' None of the ten buttons on this screen is flagged as a data action.
    ViewAssetCheckInButton = New WinForms.Controls.Buttons.Button With {.Caption = "Chec&k In API Calls >>", .Name = "ViewAssetCheckIn", .Height = 29, .IsDataAction = False}
    ViewAssetCheckInButton.ControlPermissions.SecurityGroup = "API Calls"

    ViewConveyorAssetButton = New WinForms.Controls.Buttons.Button With {.Caption = "Re-Sort API Ca&lls >>", .Name = "ViewConveyorAsset", .Height = 29, .IsDataAction = False}
    ViewConveyorAssetButton.ControlPermissions.SecurityGroup = "API Calls"

    ' In the usual WinForms way, the ampersand marks the access-key letter. Every Post caption
    ' uses P and every Clear caption uses a. Those keys repeat across tabs.
    Login_PostButton = New WinForms.Controls.Buttons.Button With {.Caption = "&Post", .Name = "Post", .Height = 23, .IsDataAction = False}
    Login_PostButton.ControlPermissions.SecurityGroup = "System"
    Login_ClearButton = New WinForms.Controls.Buttons.Button With {.Caption = "Cle&ar", .Name = "Clear", .Height = 23, .IsDataAction = False}
    Login_ClearButton.ControlPermissions.SecurityGroup = "System"
    ' Get is the only per-tab button whose caption has no ampersand, so it has no access-key
    ' marker.
    ConveyorMode_GetButton = New WinForms.Controls.Buttons.Button With {.Caption = "Get", .Name = "Get", .Height = 23, .IsDataAction = False}
    ConveyorMode_GetButton.ControlPermissions.SecurityGroup = "System"
    ConveyorMode_ClearButton = New WinForms.Controls.Buttons.Button With {.Caption = "Cle&ar", .Name = "Clear", .Height = 23, .IsDataAction = False}
    ConveyorMode_ClearButton.ControlPermissions.SecurityGroup = "System"
    AssetCheckIn_PostButton = New WinForms.Controls.Buttons.Button With {.Caption = "&Post", .Name = "Post", .Height = 23, .IsDataAction = False}
    AssetCheckIn_PostButton.ControlPermissions.SecurityGroup = "System"
    AssetCheckIn_ClearButton = New WinForms.Controls.Buttons.Button With {.Caption = "Cle&ar", .Name = "Clear", .Height = 23, .IsDataAction = False}
    AssetCheckIn_ClearButton.ControlPermissions.SecurityGroup = "System"
    ConveyorLane_ByAssetSerialNo_PostButton = New WinForms.Controls.Buttons.Button With {.Caption = "&Post", .Name = "Post", .Height = 23, .IsDataAction = False}
    ConveyorLane_ByAssetSerialNo_PostButton.ControlPermissions.SecurityGroup = "System"
    ConveyorLane_ByAssetSerialNo_ClearButton = New WinForms.Controls.Buttons.Button With {.Caption = "Cle&ar", .Name = "Clear", .Height = 23, .IsDataAction = False}
    ConveyorLane_ByAssetSerialNo_ClearButton.ControlPermissions.SecurityGroup = "System"

    ' This box is multi-line but gets the same 23 height as the single-line inputs. It takes the
    ' View permission type, where the inputs take Design.
    LoginResponseTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "LoginResponseTextBox", .IsMultiLine = True, .Height = 23}
    LoginResponseTextBox.ControlPermissions.SecurityGroup = "System"
    LoginResponseTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.View
    ' IsPassword is set only on this box. The username box next to it is a plain input with the
    ' same height and permission settings.
    PasswordTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PasswordTextBox", .IsPassword = True, .Height = 23}
    PasswordTextBox.ControlPermissions.SecurityGroup = "System"
    PasswordTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    PasswordTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Password:"}
    PasswordTextBox_Label.ControlPermissions.SecurityGroup = "System"
    UsernameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UsernameTextBox", .Height = 23}
    UsernameTextBox.ControlPermissions.SecurityGroup = "System"
    UsernameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    UsernameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Username:"}
    UsernameTextBox_Label.ControlPermissions.SecurityGroup = "System"
    ' Built like the login response box: multi-line, height 23, View permission. The conveyor mode
    ' group has no input boxes, only this response box and its Get and Clear buttons.
    ConveyorModeResponseTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ConveyorModeResponseTextBox", .IsMultiLine = True, .Height = 23}
    ConveyorModeResponseTextBox.ControlPermissions.SecurityGroup = "System"
    ConveyorModeResponseTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.View
    AssetCheckInResponseTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AssetCheckInResponseTextBox", .IsMultiLine = True, .Height = 23}
    AssetCheckInResponseTextBox.ControlPermissions.SecurityGroup = "System"
    AssetCheckInResponseTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.View
    AssetModelTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AssetModelTextBox", .Height = 23}
    AssetModelTextBox.ControlPermissions.SecurityGroup = "System"
    AssetModelTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    AssetModelTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "AssetModel:"}
    AssetModelTextBox_Label.ControlPermissions.SecurityGroup = "System"
    AssetSerialNoTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AssetSerialNoTextBox", .Height = 23}
    AssetSerialNoTextBox.ControlPermissions.SecurityGroup = "System"
    AssetSerialNoTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    AssetSerialNoTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "AssetSerialNo:"}
    AssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "System"
    BadgeTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "BadgeTextBox", .Height = 23}
    BadgeTextBox.ControlPermissions.SecurityGroup = "System"
    BadgeTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    BadgeTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Badge:"}
    BadgeTextBox_Label.ControlPermissions.SecurityGroup = "System"
    ' Gets the same Height and Design permission type as the text inputs. Its label, like theirs,
    ' only gets a caption and the System security group.
    HasAttachedAssetCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {.Name = "HasAttachedAssetCheckBox", .Height = 23}
    HasAttachedAssetCheckBox.ControlPermissions.SecurityGroup = "System"
    HasAttachedAssetCheckBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    HasAttachedAssetCheckBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "HasAttachedAsset:"}
    HasAttachedAssetCheckBox_Label.ControlPermissions.SecurityGroup = "System"
    LabelTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "LabelTextBox", .Height = 23}
    LabelTextBox.ControlPermissions.SecurityGroup = "System"
    LabelTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    LabelTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Label:"}
    LabelTextBox_Label.ControlPermissions.SecurityGroup = "System"
    ManufacturerTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ManufacturerTextBox", .Height = 23}
    ManufacturerTextBox.ControlPermissions.SecurityGroup = "System"
    ManufacturerTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    ManufacturerTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Manufacturer:"}
    ManufacturerTextBox_Label.ControlPermissions.SecurityGroup = "System"
    ManufacturerSerialNoTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ManufacturerSerialNoTextBox", .Height = 23}
    ManufacturerSerialNoTextBox.ControlPermissions.SecurityGroup = "System"
    ManufacturerSerialNoTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    ManufacturerSerialNoTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "ManufacturerSerialNo:"}
    ManufacturerSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "System"
    ManufactureYearTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ManufactureYearTextBox", .Height = 23}
    ManufactureYearTextBox.ControlPermissions.SecurityGroup = "System"
    ManufactureYearTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    ManufactureYearTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "ManufactureYear:"}
    ManufactureYearTextBox_Label.ControlPermissions.SecurityGroup = "System"
    ModuleSerialNoTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ModuleSerialNoTextBox", .Height = 23}
    ModuleSerialNoTextBox.ControlPermissions.SecurityGroup = "System"
    ModuleSerialNoTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    ModuleSerialNoTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "ModuleSerialNo:"}
    ModuleSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "System"
    UniqueIdentifierTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UniqueIdentifierTextBox", .Height = 23}
    UniqueIdentifierTextBox.ControlPermissions.SecurityGroup = "System"
    UniqueIdentifierTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    UniqueIdentifierTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "UniqueIdentifier:"}
    UniqueIdentifierTextBox_Label.ControlPermissions.SecurityGroup = "System"
    ' Separate control from AssetSerialNoTextBox, with its own Name, so the two serial number
    ' inputs can hold different values.
    ReSortAssetSerialNoTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ReSortAssetSerialNoTextBox", .Height = 23}
    ReSortAssetSerialNoTextBox.ControlPermissions.SecurityGroup = "System"
    ReSortAssetSerialNoTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    ' The caption is identical to the check-in serial number label's. Only the property name shows
    ' that this label belongs to the re-sort inputs.
    ReSortAssetSerialNoTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "AssetSerialNo:"}
    ReSortAssetSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "System"
    ' The fourth multi-line response box. Like the others it is 23 high and has the View
    ' permission type.
    ReSortResponseTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ReSortResponseTextBox", .IsMultiLine = True, .Height = 23}
    ReSortResponseTextBox.ControlPermissions.SecurityGroup = "System"
    ReSortResponseTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.View
    ReSortUniqueIdentifierTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ReSortUniqueIdentifierTextBox", .Height = 23}
    ReSortUniqueIdentifierTextBox.ControlPermissions.SecurityGroup = "System"
    ReSortUniqueIdentifierTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Design
    ReSortUniqueIdentifierTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "UniqueIdentifier:"}
    ReSortUniqueIdentifierTextBox_Label.ControlPermissions.SecurityGroup = "System"

    ' This must come after all four tab properties are assigned. The array is filled from their
    ' current values, so building it earlier would put Nothing in the list. The array order is
    ' Login, Conveyor Mode, Asset Check In, Re-Sort, and the second argument, Login, matches
    ' LoginTab's Name, which is also its caption.
    Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab)(New WinForms.Layout.Tabs.Tab() {LoginTab, ConveyorModeTab, AssetCheckInTab, ConveyorLane_ByAssetSerialNoTab}), "Login")
    ' This is the final step and the only use of _cfg. It runs on the strip once its tab list is
    ' in place.
    Tabs.UseCustomKeyHandlers(_cfg)
  End Sub
End Class
End Namespace
