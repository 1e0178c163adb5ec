' Creates the controls of the service contract list screen: header labels, a collapsible filter
' panel, two action buttons, filter inputs with caption labels, and a grid with its columns, all
' exposed as public properties for other code to use. All of it happens in the constructor, and
' only a few steps depend on order. The configuration is stored first. Every Grid_Columns property
' is assigned before the Grid is built from that type. GridTab exists before the TabStrip that
' holds it, and the strip exists before it receives the configuration. The column definitions are
' Shared, so they always hold what the most recently constructed instance assigned.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports System.Drawing
Imports RalnoRo.WinForms.Controls.Panels

Namespace ServiceContract.List

    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Configuration given to the constructor; in this class it is used only when it is handed
        ''' to Tabs.UseCustomKeyHandlers after the tab strip exists.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Screen Level Controls"
        ''' <summary>
        ''' Each of these stays Nothing until the constructor assigns it; the header and
        ''' filter-panel controls are created near the top of the constructor.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label

        Public Property HeaderPanelSubTitleLabel As Label

        Public Property HeaderPanelUserInfoLabel As Label

        Public Property FilterPanelClearButton As Button

        Public Property FilterPanelFilterButton As Button

        Public Property FilterPanelExpandedFilterLabel As Label

        Public Property FilterPanelCollapsedFilterLabel As Label

        Public Property FilterPanelCollapseButton As Button

        Public Property FilterPanelExpandButton As Button

        ''' <summary>
        ''' Created with an empty caption and a yellow colour, so it shows nothing until some other
        ''' code gives it text.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

#End Region

#Region "Screen Specific Controls"

        ''' <summary>
        ''' Nullable, with an initial value set for each instance; the constructor never changes it,
        ''' and the number is used as given.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4041

        ''' <summary>
        ''' Once the constructor finishes, it holds a single tab, GridTab.
        ''' </summary>
        Public Property Tabs As TabStrip

        Public Property GridTab As Tab

#Region "Buttons"
        Public Property AddServiceContractButton As Button

        Public Property ExportReportButton As Button

#End Region

#Region "Filters"
        ''' <summary>
        ''' Each filter input is paired with a label whose name adds an _Label suffix; keep the two
        ''' together when adding or removing a filter.
        ''' </summary>
        Public Property ClientIDFilterComboBox As ComboBox
        Public Property ClientIDFilterComboBox_Label As Label
        Public Property ServiceTypeIDFilterComboBox As ComboBox
        Public Property ServiceTypeIDFilterComboBox_Label As Label
        Public Property AssetTypeIDFilterComboBox As ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Label
        Public Property IsDefaultFilterCheckBox As CheckBox
        Public Property IsDefaultFilterCheckBox_Label As Label
        Public Property IsActiveFilterCheckBox As CheckBox
        Public Property IsActiveFilterCheckBox_Label As Label
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label

#End Region

        ''' <summary>
        ''' Never instantiated: it only carries Shared GridColumn properties so that
        ''' GetType(Grid_Columns) can be passed to the Grid. Because the properties are Shared,
        ''' constructing a second Fields replaces the columns the first one assigned.
        ''' </summary>
        Friend Structure Grid_Columns
#Region "VALIDATION COLUMNS"

            ''' <summary>
            ''' Bookkeeping columns for row state and errors; the constructor creates all six with
            ''' PermissionType.Hide.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

#End Region

#Region " Screen Specific "

            ''' <summary>
            ''' The id columns here are created as hidden numeric columns, while the name, count,
            ''' flag and status columns are created with View permission.
            ''' </summary>
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property ServiceContractID As GridColumn
            Public Shared Property ServiceTypeID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property ServiceTypeName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property ServiceContractRef As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property ServiceItemCount As GridColumn
            Public Shared Property ServiceContractItemActiveCount As GridColumn
            Public Shared Property ServiceContractAssignmentCount As GridColumn
            Public Shared Property StoreAfterDays As GridColumn
            Public Shared Property IsDefault As GridColumn
            Public Shared Property IsActive As GridColumn
            ''' <summary>
            ''' A layout-only column of type Separator, whose name is a literal string rather than a
            ''' field constant.
            ''' </summary>
            Public Shared Property PreSeparator104139 As GridColumn
            Public Shared Property ServiceContractStatusName As GridColumn
            Public Shared Property ViewServiceContractAssignmentButton As GridColumn
            Public Shared Property EditServiceContractButton As GridColumn

#End Region

        End Structure
        ''' <summary>
        ''' Created last among the controls, after every Grid_Columns property has been assigned.
        ''' </summary>
        Public Property Grid As Grid

#End Region

        ''' <summary>
        ''' Order matters only where one object is handed to another: columns before Grid, GridTab
        ''' before Tabs, and _cfg before UseCustomKeyHandlers. No other step reads anything an
        ''' earlier step created.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

#Region "Screen Header"
            ' Fonts come from StyleHelper.GetFont, so this 14-point title uses the same call as
            ' the 14-point filter captions below.
            HeaderPanelTitleLabel = New Label() With {
                .Font = Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Service Contracts"
            }
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = Helpers.StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }
            ' The caption is read from the current user once, here, so a later change to the
            ' display name or role leaves this text as it was. With display name A and role R, the
            ' caption is "A - R". AutoSize is off, so the label keeps a set width for the
            ' top-right alignment to work within.
            HeaderPanelUserInfoLabel = New Label() With {
                .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = Helpers.StyleHelper.GetFont(8.25),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

#End Region

#Region "Screen Filters"

            ' Two captions for the same panel; by their names, the vertical one is for the
            ' collapsed state and the horizontal one for the expanded state.
            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White}
            FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
            ' All four panel buttons are 29 high, the same as the two action buttons created
            ' later.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            ' An ampersand marks the next letter of a caption as its keyboard access key, so these
            ' give F and L. The action buttons below use A and X, and no two captions share a
            ' letter.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            Filter_ValidationLabel = New Label() With {.Caption = "", .Font = Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}


            ' Only the two panel captions and the validation label get a design permission here;
            ' the four panel buttons are left with whatever the Button class sets by default.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
#End Region


#Region "Screen Tabs"
            ' The Name "Grid" is the same string Tabs receives at the end of the constructor, so
            ' renaming one means renaming the other.
            GridTab = New Tab() With {
                .Name = "Grid",
                .Caption = "Service Contracts"
            }
            ' The same "Service Contracts" string is used for the action buttons, the visible grid
            ' columns and the Grid, so all of them must change together if the group is renamed.
            GridTab.ControlPermissions.SecurityGroup = "Service Contracts"
#End Region

#Region "Controls"

#Region "Buttons"

            ' Apart from caption and name, IsDataAction is the only property that differs between
            ' this button and the export button: True here, False there.
            AddServiceContractButton = New Button() With {
                .Caption = "&Add Service Contract",
                .Name = "AddServiceContract",
                .Height = 29,
                .IsDataAction = True
            }
            AddServiceContractButton.ControlPermissions.SecurityGroup = "Service Contracts"

            ExportReportButton = New Button() With {
                .Caption = "E&xport to Excel",
                .Name = "ExportReport",
                .Height = 29,
                .IsDataAction = False
            }
            ExportReportButton.ControlPermissions.SecurityGroup = "Service Contracts"

#End Region

#Region "Filters"
            ' Every filter control is built the same way: a Name equal to its property name,
            ' IsFilter set, height 23 and Edit design permission, followed by a white label
            ' flagged with IsFilterLabel.
            ClientIDFilterComboBox = New ComboBox() With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client:"}
            ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ServiceTypeIDFilterComboBox = New ComboBox() With {.Name = "ServiceTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            ServiceTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ServiceTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Type:"}
            ServiceTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
            AssetTypeIDFilterComboBox = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            AssetTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
            IsDefaultFilterCheckBox = New CheckBox() With {.Name = "IsDefaultFilterCheckBox", .IsFilter = True, .Height = 23}
            IsDefaultFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            IsDefaultFilterCheckBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Default?:"}
            IsDefaultFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
            IsActiveFilterCheckBox = New CheckBox() With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            IsActiveFilterCheckBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Active Only?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ' The only free-text input among the filters; the other filters are combo boxes and
            ' checkboxes.
            DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            DBSearchTextFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

#End Region

#Region "Grid"

            ' The first arguments are the column name, column type, caption, width, pin position
            ' and permission; Nothing leaves a setting to the GridColumn defaults. These six
            ' validation columns use literal names rather than field constants.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The only validation column with a width and a pin: 21 wide and pinned left, so it
            ' stays in view when the grid scrolls sideways.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' Data columns take their names from the ServiceContract_List.Fields constants, so a
            ' renamed field has to be changed there, not here.
            Grid_Columns.AssetTypeID = New GridColumn(ServiceContract_List.Fields.ASSETTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ClientID = New GridColumn(ServiceContract_List.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ServiceContractID = New GridColumn(ServiceContract_List.Fields.SERVICECONTRACTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ServiceTypeID = New GridColumn(ServiceContract_List.Fields.SERVICETYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.TrafficLightID = New GridColumn(ServiceContract_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' From here on, the data columns use PermissionType.View and the "Service Contracts"
            ' string, the same value set as SecurityGroup on the tab and buttons.
            Grid_Columns.ClientName = New GridColumn(ServiceContract_List.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The vbCrLf in a caption splits the header over two lines, so "Service" sits above
            ' "Type"; the Client header needs no split.
            Grid_Columns.ServiceTypeName = New GridColumn(ServiceContract_List.Fields.SERVICETYPENAME, ColumnType.Text, "Service" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.AssetTypeName = New GridColumn(ServiceContract_List.Fields.ASSETTYPENAME, ColumnType.Text, "Asset" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ServiceContractRef = New GridColumn(ServiceContract_List.Fields.SERVICECONTRACTREF, ColumnType.Text, "Service Contract" & vbCrLf & "Ref", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 12, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The field SERVICECONTRACTNAME is shown under the header "Service Contract Account";
            ' users see the caption, not the field name.
            Grid_Columns.ServiceContractName = New GridColumn(ServiceContract_List.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service Contract" & vbCrLf & "Account", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Count columns are 60 wide, right-aligned and formatted with "n0", which shows whole
            ' numbers with group separators, so 1234 appears as 1,234 under an English culture.
            Grid_Columns.ServiceItemCount = New GridColumn(ServiceContract_List.Fields.SERVICEITEMCOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Service Steps", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            With Grid_Columns.ServiceItemCount
                ' On the BRIDGE instance, the column is hidden through AppInstancePermissionType
                ' while its base permission stays View. On any other instance nothing is set and
                ' the column shows. The check runs once, when this constructor runs.
                If APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.BRIDGE Then
                    .ControlPermissions.AppInstancePermissionType = PermissionType.Hide
                End If
            End With

            ' The only column with ColumnSummaryType.Sum and a summary format, so it alone gets a
            ' total: rows of 3, 0 and 12 give a total shown as 15.
            Grid_Columns.ServiceContractItemActiveCount = New GridColumn(ServiceContract_List.Fields.SERVICECONTRACTITEMACTIVECOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Quarantine Assets", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

            Grid_Columns.ServiceContractAssignmentCount = New GridColumn(ServiceContract_List.Fields.SERVICECONTRACTASSIGNMENTCOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Assignments", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

            Grid_Columns.StoreAfterDays = New GridColumn(ServiceContract_List.Fields.STOREAFTERDAYS, ColumnType.Numeric, "Store" & vbCrLf & "After Days", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Same BRIDGE rule as ServiceItemCount; any other column that should be hidden on that
            ' instance needs its own check like this one.
            With Grid_Columns.StoreAfterDays
                If APSV.AppInstance = Common.DAL.Constants.Enums.DBAppInstance.BRIDGE Then
                    .ControlPermissions.AppInstancePermissionType = PermissionType.Hide
                End If
            End With

            ' Flag columns use ColumnType.CheckBox with centred content, and they mirror the
            ' IsDefault and IsActive filter checkboxes above.
            Grid_Columns.IsDefault = New GridColumn(ServiceContract_List.Fields.ISDEFAULT, ColumnType.CheckBox, "Default?", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.IsActive = New GridColumn(ServiceContract_List.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' From this separator on, every column is pinned right, so the status and the two
            ' buttons stay at the grid's right edge, with this 5-wide separator leaving a gap
            ' before them.
            Grid_Columns.PreSeparator104139 = New GridColumn("PreSeparator104139", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ServiceContractStatusName = New GridColumn(ServiceContract_List.Fields.SERVICECONTRACTSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Button columns use literal GRID_ names instead of field constants, and Edit
            ' permission instead of the View used by the data columns.
            Grid_Columns.ViewServiceContractAssignmentButton = New GridColumn("GRID_VIEWSERVICECONTRACTASSIGNMENTBUTTON", ColumnType.Button, "Assignments >>", 108, PinnedColumnPosition.Right, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Differs from the assignments button in its seventh argument, True rather than False,
            ' and in its width of 29, the same figure used for the screen's button heights.
            Grid_Columns.EditServiceContractButton = New GridColumn("GRID_EDITSERVICECONTRACTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' GetType(Grid_Columns) gives the grid the column set, so every Shared property above
            ' has to be assigned first. SERVICECONTRACTID, the field of the hidden
            ' ServiceContractID column, is passed as the third argument.
            Grid = New Grid("Grid", GetType(Grid_Columns), ServiceContract_List.Fields.SERVICECONTRACTID, PermissionType.Edit, False, False, True, False, True, False, "Service Contracts", False, Nothing, Nothing, Nothing, False, False)
#End Region

#End Region

            ' The list holds GridTab alone, and the "Grid" string matches GridTab.Name.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")

            ' Must come after Tabs is assigned, because calling it on Nothing would throw. It
            ' passes on the configuration stored at the start of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class
End Namespace
