' Builds, in one constructor, every control and grid-column definition for a screen that lists
' users: header labels, a collapsible filter panel, filters on role, active state, use-case-4
' authorisation and free text, the Add User and Export buttons, a grid and a one-tab strip holding
' it. The constructor first assigns the shared Grid_Columns properties. It then builds the
' dropdown menu items that point at some of those columns, then the dropdown column itself, and
' only then the grid, which is handed the Grid_Columns type. The public properties expose the
' results, so nothing should read them before construction finishes.
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace DBUser.List
''' <summary>
''' Holds the screen's control definitions behind the IFields interface; the code here creates
''' controls and sets their properties but attaches no event handlers and loads no data.
''' </summary>
Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields
  
  #Region " Include Fields Code "
  ' Initialisations to go in Sub New of the screen 
  '
  Private ReadOnly _cfg As Configuration
  
  ''' <summary>
  ''' Order inside this constructor matters. _cfg must be stored before Tabs.UseCustomKeyHandlers
  ''' reads it at the end. Every column referenced by a menu item or by the dropdown column must
  ''' already be assigned, because the shared properties are Nothing until set.
  ''' </summary>
  Public Sub New(ByVal configuration As Configuration)
    ' Stored in a nullable property, but this constructor always fills it, so after construction
    ' it holds this value until other code reassigns it.
    AppScreenID = 4028
    _cfg = configuration
      
    '
    '(1) Add control initialisations
    '
    ' define the _screen header labels
    HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White, .Caption = "Users"}
    ' The subtitle gets a font and colour but no caption, so it shows no text until other code
    ' sets its Caption.
    HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Font = StyleHelper.GetFont(12, False, False),
      .ForeColor = Color.Yellow}
    ' The caption is concatenated once, here, from the current user's DisplayName and UserRole
    ' with " - " between them; afterwards it is a fixed string and will not follow a later change
    ' to those values.
    HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
      .AutoSize = False,
      .Font = StyleHelper.GetFont(8.25, False, False),
      .ForeColor = Color.White,
      .TextAlignment = ContentAlignment.TopRight}
    '
    ' Filter collapse button and label
    '
    FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "Filters",
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White}
    ' The expanded and collapsed "Filters" labels share caption, font and colour and differ only
    ' in TextOrientation, so a caption change has to be made in both.
    FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "Filters",
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .TextOrientation = Orientation.Vertical}
      
    ' The collapse (<<) and expand (>>) buttons use Height 29, the same as the Filter, Clear, Add
    ' User and Export buttons, while every filter control uses 23.
    FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .Caption = "<<",
      .Height = 29}
    FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .Caption = ">>",
      .Height = 29}
    
    FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .Caption = "&Filter",
      .Height = 29}
    FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .Caption = "C&lear",
      .Height = 29}
    
    ' This is the only label in the class whose font is requested with True as the second GetFont
    ' flag. Its colour is the RGB triple (255, 247, 91), a pale yellow next to the pure
    ' Color.Yellow of the subtitle.
    Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "",
      .Font = StyleHelper.GetFont(8, True, False),
      .ForeColor = Color.FromArgb(255, 247, 91)}

    ' The three filter-panel labels get an explicit AccessGranted design permission rather than a
    ' security group, unlike the tab and the two action buttons, which are tied to the "Users"
    ' group.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted

    '
    ' define the screen main and attached tabs
    '
    GridTab = New Tab With {.Name = "Grid", .Caption = "Users"}
    ' GridTab, AddDBUserButton and ExportReportButton all use the "Users" security group, the same
    ' string most visible grid columns pass as their fourteenth argument, so renaming the group
    ' means changing every occurrence.
    GridTab.ControlPermissions.SecurityGroup = "Users"

    ' IsDataAction is True for Add User and False for Export to Excel; these are the only two
    ' buttons in this class that set it at all.
    AddDBUserButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .Caption = "&Add User",
      .Name = "AddDBUser",
      .Height = 29,
      .IsDataAction = True}
    AddDBUserButton.ControlPermissions.SecurityGroup = "Users"
    ' Export shares the "Users" security group with Add User, so both buttons carry the same
    ' ControlPermissions setting; the IsDataAction flag set in the initialiser is all that
    ' distinguishes them here.
    ExportReportButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .Caption = "E&xport to Excel",
      .Name = "ExportReport",
      .Height = 29,
      .IsDataAction = False}
    ExportReportButton.ControlPermissions.SecurityGroup = "Users"
    ' Each filter control is paired with a _Label whose IsFilterLabel is True. The control sets
    ' IsFilter and Height 23, and both halves get AccessGranted as their design permission. The
    ' combo box is given no items here.
    UserRoleIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "UserRoleIDFilterComboBox",
      .IsFilter = True,
      .Height = 23}
    UserRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted

    UserRoleIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .IsFilterLabel = True,
      .ForeColor = Color.White,
      .Caption = "User Role:"}
    UserRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted
    
    ' The checkbox filters set only name, IsFilter and height, so their starting checked state is
    ' whatever the CheckBox class defaults to.
    IsCompositeActiveFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
      .Name = "IsCompositeActiveFilterCheckBox",
      .IsFilter = True,
      .Height = 23}
    IsCompositeActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted

    IsCompositeActiveFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .IsFilterLabel = True,
      .ForeColor = Color.White,
      .Caption = "Active Only?:"}
    IsCompositeActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted
    ' This filter matches the IsUseCase4Authorised grid column by name only; nothing in this class
    ' links the two.
    IsUseCase4AuthorisedFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
      .Name = "IsUseCase4AuthorisedFilterCheckBox",
      .IsFilter = True,
      .Height = 23}
    IsUseCase4AuthorisedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted

    IsUseCase4AuthorisedFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .IsFilterLabel = True,
      .ForeColor = Color.White,
      .Caption = "Use Case 4 Authorised Only?:"}
    IsUseCase4AuthorisedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted
    ' The search box is the only free-text filter and is a NonMaskedTextBox, which is also the
    ' declared type of its property at the end of the class.
    DBSearchTextFilterTextBox = New NonMaskedTextBox With {
      .Name = "DBSearchTextFilterTextBox",
      .IsFilter = True,
      .Height = 23}
    DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted

    DBSearchTextFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .IsFilterLabel = True,
      .ForeColor = Color.White,
      .Caption = "Search:"}
    DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AccessGranted
    '
    ' The primary grid columns
    ' 
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' COLUMN_ERRORBUTTON differs from its neighbours only in passing 21 as the fourth argument and
    ' in pinning to the left; it is the one left-pinned column here.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21,
      PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' From here to UserRoleID, the columns take their names from DBUser_List.Fields constants but
    ' stay Hidden. CanHaveAdminPasswordReset, IsNotVerified and HasDropdown are later passed to
    ' the menu items and the dropdown column, so these lines must run before those.
    Grid_Columns.CanHaveAdminPasswordReset = New GridColumn(DBUser_List.Fields.CANHAVEADMINPASSWORDRESET, ColumnType.CheckBox, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.DBUserID = New GridColumn(DBUser_List.Fields.DBUSERID, ColumnType.Numeric, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.HasDropdown = New GridColumn(DBUser_List.Fields.HASDROPDOWN, ColumnType.CheckBox, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsCompositeActive = New GridColumn(DBUser_List.Fields.ISCOMPOSITEACTIVE, ColumnType.CheckBox, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsNotSystem = New GridColumn(DBUser_List.Fields.ISNOTSYSTEM, ColumnType.CheckBox, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsNotVerified = New GridColumn(DBUser_List.Fields.ISNOTVERIFIED, ColumnType.CheckBox, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.TrafficLightID = New GridColumn(DBUser_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.UserRoleID = New GridColumn(DBUser_List.Fields.USERROLEID, ColumnType.Numeric, Nothing, Nothing,
      PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Visible columns switch to PermissionType.ViewOnly, give a caption as the third argument and
    ' a number as the eleventh. That number is 25 here, 30 for DisplayName, 4 for Initials and 100
    ' for EmailAddress. The checkbox and date columns leave the eleventh as Nothing and pass 60 or
    ' 140 as the fourth instead.
    Grid_Columns.UserName = New GridColumn(DBUser_List.Fields.USERNAME, ColumnType.Text, "Username", Nothing,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.DisplayName = New GridColumn(DBUser_List.Fields.DISPLAYNAME, ColumnType.Text, "Display Name", Nothing,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 30, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.UserInitials = New GridColumn(DBUser_List.Fields.USERINITIALS, ColumnType.Text, "Initials", Nothing,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 4, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.UserRoleName = New GridColumn(DBUser_List.Fields.USERROLENAME, ColumnType.Text, "User Role", Nothing,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ClientName = New GridColumn(DBUser_List.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.EmailAddress = New GridColumn(DBUser_List.Fields.EMAILADDRESS, ColumnType.Text, "Email Address", Nothing,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 100, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.OfficePhone = New GridColumn(DBUser_List.Fields.OFFICEPHONE, ColumnType.Text, "Office Phone", Nothing,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The vbCrLf inside the caption splits the header text into two lines, for example "Default"
    ' above "Location"; later checkbox captions use the same pattern.
    Grid_Columns.DefaultLocationName = New GridColumn(DBUser_List.Fields.DEFAULTLOCATIONNAME, ColumnType.Text, "Default" & vbCrLf & "Location", Nothing,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Checkbox columns from here on use ContentAlignment.MiddleCenter while text columns stay
    ' MiddleLeft; LastLoginDateTime is the only Text column that is centred.
    Grid_Columns.IsUseCase4Authorised = New GridColumn(DBUser_List.Fields.ISUSECASE4AUTHORISED, ColumnType.CheckBox, "Use Case 4" & vbCrLf & "Authorised?", 60,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsAutoCollapseFilterPanel = New GridColumn(DBUser_List.Fields.ISAUTOCOLLAPSEFILTERPANEL, ColumnType.CheckBox, "Auto-Collapse" & vbCrLf & "Filter Panel?", 60,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsAutoCollapseLeftMenu = New GridColumn(DBUser_List.Fields.ISAUTOCOLLAPSELEFTMENU, ColumnType.CheckBox, "Auto-Collapse" & vbCrLf & "Menu?", 60,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsWebUser = New GridColumn(DBUser_List.Fields.ISWEBUSER, ColumnType.CheckBox, "Web" & vbCrLf & "User?", 60,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.AddedText = New GridColumn(DBUser_List.Fields.ADDEDTEXT, ColumnType.Text, "Added By", Nothing,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsAllLocked = New GridColumn(DBUser_List.Fields.ISALLLOCKED, ColumnType.CheckBox, "Locked?", 60,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' IsTestSystemUser is the only column whose fourteenth argument is "System" instead of
    ' "Users".
    Grid_Columns.IsTestSystemUser = New GridColumn(DBUser_List.Fields.ISTESTSYSTEMUSER, ColumnType.CheckBox, "Test System User?", 60,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing,
      "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Typed as Text, but it supplies the custom format "dd MMM yyyy HH:mm" twice, as the
    ' twenty-third and twenty-fourth arguments. The format gives a two-digit day, abbreviated
    ' month name, four-digit year and 24-hour hours and minutes, with no seconds.
    Grid_Columns.LastLoginDateTime = New GridColumn(DBUser_List.Fields.LASTLOGINDATETIME, ColumnType.Text, "Last Login" & vbCrLf & "Date/Time", 140,
      PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
      Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
    ' A separator column pinned right, declared just before the other right-pinned columns:
    ' status, the edit button and the dropdown button.
    Grid_Columns.PreSeparator130380 = New GridColumn("PreSeparator130380", ColumnType.Separator, Nothing, 5,
      PinnedColumnPosition.Right, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing,
      Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.UserStatusName = New GridColumn(DBUser_List.Fields.USERSTATUSNAME, ColumnType.Text, "Status", Nothing,
      PinnedColumnPosition.Right, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The edit column is a Button column captioned ">>" with AccessGranted permission. It is the
    ' only column that passes True as its seventh argument, and its name is a literal string
    ' rather than a Fields constant.
    Grid_Columns.EditDBUserButton = New GridColumn("GRID_EDITDBUSERBUTTON", ColumnType.Button, ">>", 29,
      PinnedColumnPosition.Right, PermissionType.AccessGranted, True, False, False, False, Nothing, Nothing, Nothing,
      "Users", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    '
    ' Drop down button.
    ' 
    Dim menuItemResendVerificationEmail = New DropDownButtonMenuItem("GRID_EMAILVERIFYREQUESTBUTTON",
                                                            "Resend Verification Email",
                                                            Nothing,
                                                            "GridDropdownButton",
                                                            "Users",
                                                            False,
                                                            True,
                                                            DropDownButtonMenuItemType.Normal,
                                                            Nothing,
                                                            Grid_Columns.IsNotVerified)

    ' Both menu items pass "GridDropdownButton" as their fourth argument, the exact name given to
    ' the dropdown column below. Each ends with a hidden column: IsNotVerified for the resend item
    ' and CanHaveAdminPasswordReset for this one. Those columns are read as the current property
    ' values, so moving this block above their assignments would pass Nothing.
    Dim menuItemResetPassword = New DropDownButtonMenuItem("GRID_RESETPASSWORDBUTTON",
                                                            "Reset Password",
                                                            Nothing,
                                                            "GridDropdownButton",
                                                            "Users",
                                                            False,
                                                            True,
                                                            DropDownButtonMenuItemType.Normal,
                                                            Nothing,
                                                            Grid_Columns.CanHaveAdminPasswordReset)

    ' Takes the two menu items in a new list, resend first and reset second, with HasDropdown as
    ' its last argument and "Universal Full Access" rather than "Users" as its fourteenth. The
    ' grid created next receives GetType(Grid_Columns) and the DBUSERID constant, not a column
    ' list, so every column assignment above precedes it.
    Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton",
                                     ColumnType.DropDownButton,
                                     "View Related >>",
                                     100,
                                     PinnedColumnPosition.Right,
                                     PermissionType.AccessGranted,
                                     False, False, False, False,
                                     Nothing, Nothing, Nothing,
                                     "Universal Full Access",
                                     ColumnSummaryType.None,
                                     Nothing, False, Nothing,
                                     ContentAlignment.MiddleLeft,
                                     Nothing, Nothing,
                                     New List(Of DropDownButtonMenuItem) From {
                                         menuItemResendVerificationEmail,
                                         menuItemResetPassword},
                                     Nothing, Nothing,
                                     Grid_Columns.HasDropdown)

    '
    ' create the grid
    '
    Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), DBUser_List.Fields.DBUSERID, PermissionType.AccessGranted,
                                                        False, False, True, False, False, False, "Users", False,
                                                        Nothing, Nothing, Nothing, False, False)
    '
    ' now set defaults for the tabstrips
    '
    'now we add all those tabs to the tabstrip
    Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of Tab)({GridTab}), "Grid")
    
    ' this attribute is for when clicking in to the form
    Tabs.UseCustomKeyHandlers(_cfg)

  End Sub

  ''' <summary>
  ''' The column definitions live in Shared properties of a structure, so one set exists per
  ''' application domain, not per Fields instance. Constructing a second Fields replaces every
  ''' column object for anything that reads Grid_Columns. The structure has no instance members and
  ''' is used only through its type and its shared properties.
  ''' </summary>
  Friend Structure Grid_Columns
    ''' <summary>
    ''' Six bookkeeping columns with COLUMN_ prefixes, all created Hidden with ColumnType.Text.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Hidden data columns; CanHaveAdminPasswordReset, IsNotVerified and HasDropdown are also
    ''' handed to the dropdown menu items and column.
    ''' </summary>
    Public Shared Property CanHaveAdminPasswordReset As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property DBUserID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property HasDropdown As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsCompositeActive As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsNotSystem As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsNotVerified As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property UserRoleID As RalnoRo.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Visible ViewOnly columns, declared in the same order as they are assigned in the
    ''' constructor.
    ''' </summary>
    Public Shared Property UserName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property DisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property UserInitials As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property UserRoleName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property EmailAddress As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property OfficePhone As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property DefaultLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsUseCase4Authorised As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsAutoCollapseFilterPanel As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsAutoCollapseLeftMenu As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsWebUser As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AddedText As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsAllLocked As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsTestSystemUser As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property LastLoginDateTime As RalnoRo.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' The last four properties are the right-pinned columns: the separator, status, the edit
    ''' button and the dropdown button.
    ''' </summary>
    Public Shared Property PreSeparator130380 As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property UserStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property EditDBUserButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn
  End Structure

  ''' <summary>
  ''' Controls exposed to the screen; every property here except IsNotSystemFilter is assigned in
  ''' the constructor.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' Nullable, although the constructor always sets it.
  ''' </summary>
  Public Property AppScreenID As System.Nullable(Of Integer)
  ''' <summary>
  ''' A TabStrip over the single tab GridTab, built with "Grid" as its second argument, which equals
  ''' GridTab.Name.
  ''' </summary>
  Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
  Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
  Public Property AddDBUserButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property ExportReportButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property UserRoleIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
  Public Property UserRoleIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property IsCompositeActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
  Public Property IsCompositeActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property IsUseCase4AuthorisedFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
  Public Property IsUseCase4AuthorisedFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property DBSearchTextFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property DBSearchTextFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  ''' <summary>
  ''' Never assigned in this class, so it stays False unless other code sets it; nothing here
  ''' connects it to the hidden IsNotSystem column.
  ''' </summary>
  Public Property IsNotSystemFilter As Boolean
  ''' <summary>
  ''' Built last among the grid objects, after every Grid_Columns property and the dropdown column
  ''' exist, using the DBUSERID constant as its third argument.
  ''' </summary>
  Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
 
  #End Region

End Class
End Namespace
