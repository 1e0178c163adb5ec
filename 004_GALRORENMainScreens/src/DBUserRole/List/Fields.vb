' Builds the controls and grid layout of a user-role list screen and exposes them as public
' properties, all created in one constructor. The constructor makes the header and filter-panel
' labels and buttons, one tab with save and cancel buttons, then fills the Shared column
' properties of Grid_Columns before passing that structure's type to the new Grid and wrapping the
' tab in a TabStrip. Because the column properties are Shared, every instance writes to the same
' slots, so building a second Fields replaces the columns set by the first. The stored
' configuration is needed by the tab strip's key handlers at the end of the constructor.
Imports System.ComponentModel
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.DAL.Silos

Namespace DBUserRole.List
    ''' <summary>
    ''' Acts as the IFields implementation for the user-role list, holding the controls as settable
    ''' properties that start out filled by the constructor.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only so the constructor can pass it to Tabs.UseCustomKeyHandlers; nothing else here
        ''' reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The steps run in a fixed order: labels and buttons first, then the tab, then every
        ''' column, then the Grid and finally the TabStrip, which takes GridTab and the stored
        ''' configuration.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' AppScreenID is a nullable Integer, and here it is given a fixed value for this
            ' screen.
            AppScreenID = 4030
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14,,),
                                                    .ForeColor = Color.White, .Caption = "User Roles"}
            HeaderPanelSubTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12,,),
                                                       .ForeColor = Color.Yellow}
            ' The user text is read once, when the object is built, as display name and role
            ' joined by " - ". A display name D with role R gives "D - R", and later changes to
            ' the current user do not reach this label.
            HeaderPanelUserInfoLabel = New Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                                                       .AutoSize = False,
                                                       .Font =
                RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25,,),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight}
            FilterPanelExpandedFilterLabel =
                New Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14,,),
                                .ForeColor = Color.White}
            ' The expanded and collapsed labels share the caption and the 14 point font and differ
            ' only in the vertical text orientation. That lets the collapsed panel show the same
            ' title turned on its side.
            FilterPanelCollapsedFilterLabel =
                New Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14,,),
                                .ForeColor = Color.White,
                                .TextOrientation = System.Windows.Forms.Orientation.Vertical}
            ' The collapse and expand buttons use "<<" and ">>" and the same height of 29 as the
            ' filter, clear, save and cancel buttons, so the buttons line up.
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

            Filter_ValidationLabel = (New Label With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True,),
                                                      .ForeColor = Color.FromArgb(255, 247, 91)})

            ' Only the two filter titles and the validation label get DesignPermissionType None in
            ' this constructor. The other labels and the buttons keep whatever the control classes
            ' give them.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType =
                RalnoRo.WinForms.Security.PermissionType.None
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType =
                RalnoRo.WinForms.Security.PermissionType.None
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType =
                RalnoRo.WinForms.Security.PermissionType.None

            ' The tab's Name "Grid" is the string repeated as the second TabStrip argument below,
            ' so a rename must change both.
            GridTab =
                New Tab With {.Name = "Grid", .Caption = "User Roles"}
            GridTab.ControlPermissions.SecurityGroup = "User Roles"

            'Save/Cancel Buttons
            GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Of the two buttons, only Save is marked as a data action and tied to the "User
            ' Roles" security group. Cancel gets a Name instead, and both opt out of the default
            ' tab stop.
            GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            GridSaveButton.ControlPermissions.SecurityGroup = "User Roles"

            ' The six COLUMN_ bookkeeping columns differ only in their names and all use
            ' PermissionType.Hidden. COLUMN_ERRORBUTTON is the one exception, taking 21 in the
            ' fourth slot and pinning to the left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' These three flag columns are check boxes bound to role fields but hidden, so they
            ' travel with each row without being shown. IsNotSystemFilter and IsNotAdminFilter
            ' below stay False unless set from outside.
            Grid_Columns.IsNotAdmin = New GridColumn(GALROREN.Common.DAL.Silos.DBUserRole.Fields.ISNOTADMIN, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsNotSystem = New GridColumn(GALROREN.Common.DAL.Silos.DBUserRole.Fields.ISNOTSYSTEM, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsWebServiceUser = New GridColumn(GALROREN.Common.DAL.Silos.DBUserRole.Fields.ISWEBSERVICEUSER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The role identifier is a hidden Number column. Its field name is also the third
            ' argument given to the Grid below.
            Grid_Columns.UserRoleID = New GridColumn(GALROREN.Common.DAL.Silos.DBUserRole.Fields.USERROLEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column alone passes DBUserRoleType.Standard in the slot where most columns pass
            ' Nothing. IsWindowsUser uses the same slot for True and IsWebUser uses it for False.
            Grid_Columns.UserRoleTypeID = New GridColumn(GALROREN.Common.DAL.Silos.DBUserRole.Fields.USERROLETYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None, Nothing, False, GALROREN.Common.DAL.Constants.Enums.DBUserRoleType.Standard, ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This is the only column with PermissionType.None that holds plain text. It also
            ' passes True twice in the flag slots and 25 in the eleventh slot, while the hidden
            ' columns pass False and Nothing there.
            Grid_Columns.UserRoleName = New GridColumn(GALROREN.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME, ColumnType.Text, "User Role", Nothing, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.None, False, False, True, True, 25, Nothing, Nothing, "User Roles",
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Windows access column is ReadOnly and centred, while the web access column just
            ' after it has PermissionType.None and a True flag in the ninth slot. So of the two
            ' check boxes, only the second is set up differently for editing.
            Grid_Columns.IsWindowsUser = New GridColumn(GALROREN.Common.DAL.Silos.DBUserRole.Fields.ISWINDOWSUSER, ColumnType.CheckBox, "Windows" & vbCrLf & "Access?", 60, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "User Roles",
                ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsWebUser = New GridColumn(GALROREN.Common.DAL.Silos.DBUserRole.Fields.ISWEBUSER, ColumnType.CheckBox, "Web" & vbCrLf & "Access?", 60, PinnedColumnPosition.None,
                RalnoRo.WinForms.Security.PermissionType.None, False, False, True, False, Nothing, Nothing, Nothing, "User Roles",
                ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The two button columns pin to the right, after the data columns. ViewDBUserButton
            ' uses the "Users" security group, while every other grouped column here uses "User
            ' Roles".
            Grid_Columns.ViewDBUserButton = New GridColumn("GRID_VIEWDBUSERBUTTON", ColumnType.Button, "Users >>", 68, PinnedColumnPosition.Right,
                RalnoRo.WinForms.Security.PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Users",
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' DeleteButton sets the eighth flag where ViewDBUserButton sets the seventh, so each
            ' button column has exactly one of those two slots True.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right,
                RalnoRo.WinForms.Security.PermissionType.None, False, True, False, False, Nothing, Nothing, Nothing, "User Roles",
                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Grid gets the Grid_Columns type instead of a list of column objects, and every
            ' Shared column above is assigned before this line runs.
            Grid = New Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.DBUserRole.Fields.USERROLEID,
                            RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, False, False,
                            "User Roles", True, Nothing, Nothing, Nothing, False, False)

            ' The strip holds a single tab, GridTab, named by the same "Grid" string.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' This call needs _cfg, which is why the field is set near the top of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button

        Public Property FilterPanelExpandedFilterLabel As Label

        Public Property FilterPanelCollapsedFilterLabel As Label


        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button

        Public Property Filter_ValidationLabel As Label


        ''' <summary>
        ''' The property is nullable, but this constructor always gives it a value.
        ''' </summary>
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button
        ''' <summary>
        ''' These two filter flags are not set in this class, so they start as False.
        ''' </summary>
        Public Property IsNotSystemFilter As Boolean
        Public Property IsNotAdminFilter As Boolean
        Public Property Grid As Grid

        ''' <summary>
        ''' Every member of this structure is a Shared property, so no instance of it is needed.
        ''' Every Fields instance also reads and writes the same columns, and the last constructor
        ''' to run decides what they hold.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property IsNotAdmin As GridColumn
            Public Shared Property IsNotSystem As GridColumn
            Public Shared Property IsWebServiceUser As GridColumn

            Public Shared Property UserRoleID As GridColumn
            Public Shared Property UserRoleTypeID As GridColumn

            Public Shared Property UserRoleName As GridColumn

            Public Shared Property IsWindowsUser As GridColumn
            Public Shared Property IsWebUser As GridColumn

            Public Shared Property ViewDBUserButton As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure


    End Class
End Namespace
