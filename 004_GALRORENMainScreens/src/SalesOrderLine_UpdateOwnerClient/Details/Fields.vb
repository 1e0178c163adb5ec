Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.NumericUpDowns
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SalesOrderLine_UpdateOwnerClient.Details
    ''' <summary>
    ''' Fields has no logic beyond its constructor. It creates the screen's labels, buttons, combo
    ''' boxes, grid columns, grid and tab strip, and exposes each through a public read-write
    ''' property for the IFields contract it implements. Nothing in this class reads these
    ''' properties back after the constructor returns, so it does not notice code that later
    ''' replaces a control through a setter.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region " Class Setup "
        ''' <summary>
        ''' This is kept for the UseCustomKeyHandlers call at the end of the constructor. It is
        ''' assigned near the start so it is set before that call runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' This builds every control, grid column and tab of the screen in one pass. Every property
        ''' is assigned once the constructor returns, though some captions are never set here.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' AppScreenID is typed Nullable(Of Integer), but this constructor always assigns it. A
            ' Fields object therefore never reports Nothing here unless other code clears it
            ' afterwards. The number is fixed in this line, and nothing in this class changes it.
            AppScreenID = 5839
            ' Whatever is passed, Nothing included, reaches UseCustomKeyHandlers unchanged,
            ' because nothing between this line and that call reads or tests it.
            _cfg = configuration

            'Setup Panel
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Change Repat Owner (Decision In Progress)"}
            ' No caption is set here, so the sub-title stays blank until something else assigns
            ' one.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is composed once, from the user signed in when the screen is built.
            ' Nothing in this class updates it later.
            HeaderPanelUserInfoLabel = New Label With {.Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}", .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            'Setup Filter Panel
            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' The collapsed label repeats the expanded label's caption, font and colour, and
            ' differs only in its vertical text. A caption change has to be made on both lines to
            ' keep the two panel states in step.
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' Collapse and expand are separate buttons, and both are created here. Nothing in this
            ' class shows, hides or wires either one.
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            ' This caption mirrors the collapse button's. Both buttons share the height of 29 used
            ' by Filter, Clear, Save and Cancel. Select All alone is built at 23, the same height
            ' given to every combo box.
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' Filter and Clear sit in the filter panel; Save and Cancel are built separately under
            ' the main tab section.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            ' The ampersands across this screen's buttons pick distinct letters: F for Filter, l
            ' for Clear, C for Cancel, S for Save and A for Select All. A new button whose caption
            ' marks one of these letters would share it with an existing button.
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' The caption starts empty, and nothing in this class writes a message to it. Unlike
            ' the other filter-panel labels, this one takes an 8 point font with True as the first
            ' flag passed to GetFont. Its colour is given as explicit RGB values rather than a
            ' named colour.
            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            'Security
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            ' Only the three filter-panel labels get DesignPermissionType None in this block. The
            ' two Filters labels and the validation label are treated alike.
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            ' The expand, collapse, Filter and Clear buttons receive no permission setting
            ' anywhere in this constructor.
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

            'Setup the Main Tab
            MainTab = New Tab With {.Name = "Main", .Caption = "Change Repat Owner (Decision In Progress)"}
            ' This group name is repeated as a literal on several controls: the Save and Select
            ' All buttons, the new-owner combo box and its label, every visible grid column and
            ' the grid itself. Renaming it here without the others leaves those controls under a
            ' different group from the tab.
            MainTab.ControlPermissions.SecurityGroup = "Asset Repatriation Change Owner"

            'Dimm the Main Buttons
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Save has no Name, unlike Cancel, and is the data action for the screen. Its group
            ' literal must match the tab's.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' Cancel is given no security group. Among the buttons, only Save and Select All carry
            ' the shared group literal.
            MainSaveButton.ControlPermissions.SecurityGroup = "Asset Repatriation Change Owner"

            'Setup select all button
            Main_SelectAllButton = New Button With {.Caption = "Select &All", .Name = "SelectAll", .Height = 23}
            ' This is marked as a data action like Save and put in the same security group.
            Main_SelectAllButton.IsDataAction = True
            ' IsDataAction is set after the With block here, rather than inside it as Save does.
            ' The property ends with the same value either way.
            Main_SelectAllButton.ControlPermissions.SecurityGroup = "Asset Repatriation Change Owner"

            'Dimm the Main Combo Boxes
            OwnerClientIDFilterComboBox = New ComboBox With {.Name = "OwnerClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            ' The current-owner filter is the only combo box that is both IsRequired and IsFilter.
            ' Its label below ends in an asterisk to match.
            OwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            ' IsFilterLabel and a White ForeColor are set on all four filter labels. The new-owner
            ' label built further down has neither.
            OwnerClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Current Owner: *"}
            ' Each filter combo box and its label are set to None as a pair. Adding another filter
            ' in the same style takes both permission lines.
            OwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Asset type, model and action text are optional filters with no IsRequired. Like the
            ' owner filter, they and their labels get DesignPermissionType None and no security
            ' group.
            AssetTypeIDFilterComboBox = New ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            ' The caption has no asterisk because the asset type combo box above it is not
            ' required.
            AssetTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Model is a separate optional filter from Asset Type. Nothing in this class links the
            ' two combo boxes or fills either list.
            AssetModelIDFilterComboBox = New ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            AssetModelIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
            AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None


            ' Each combo box's Name string repeats its property name exactly. Renaming a property
            ' without also changing its Name literal makes the two differ.
            RepatAssetActionTextIDFilterComboBox = New ComboBox With {.Name = "RepatAssetActionTextIDFilterComboBox", .IsFilter = True, .Height = 23}
            RepatAssetActionTextIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            ' Action Text is also the header of the ShortRepatAssetActionText grid column, so the
            ' filter and the column carry the same words on screen.
            RepatAssetActionTextIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Action Text:"}
            RepatAssetActionTextIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' This is required but, unlike the four combo boxes above, it is not a filter. Its
            ' label also ends in an asterisk to match IsRequired.
            NewOwnerClientIDComboBox = New ComboBox With {.Name = "NewOwnerClientIDComboBox", .IsRequired = True, .Height = 23}
            ' This is the only combo box given a security group. The four filter combo boxes have
            ' none.
            NewOwnerClientIDComboBox.ControlPermissions.SecurityGroup = "Asset Repatriation Change Owner"
            ' The combo box carries both the security group and DesignPermissionType None. Its
            ' label below carries only the group.
            NewOwnerClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            ' This label gets none of the filter labels' settings: no IsFilterLabel, ForeColor or
            ' font, and no DesignPermissionType. It receives only the group set on the next line.
            NewOwnerClientIDComboBox_Label = New Label With {.Caption = "New Owner: *"}
            NewOwnerClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation Change Owner"

            'Setup the Grid Columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These bookkeeping columns are hidden Text columns named by literals rather than list
            ' fields. Each literal is identical to its Grid_Columns property name, so renaming one
            ' means renaming the other.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error button is the only hidden column with a value in the fourth argument, 21.
            ' It is also the only hidden column that is pinned, to the left.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Error text stays unpinned and has no fourth-argument value, unlike the error button
            ' column just above it.
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Data columns take their names from
            ' SalesOrderLine_RepatAssetDecisionInProgressList.Fields rather than literals, so a
            ' renamed list field renames the column with it. The ID columns are Hidden, so each
            ' row carries its IDs without showing them.
            Grid_Columns.AssetModelID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETMODELID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The four hidden ID columns share their names with the four filter combo boxes:
            ' AssetType, AssetModel, OwnerClient and RepatAssetActionText. All four are Integer
            ' columns.
            Grid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column matches the current-owner filter. The new owner has no grid column of
            ' its own in this class.
            Grid_Columns.OwnerClientID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.OWNERCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RepatAssetActionTextID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.REPATASSETACTIONTEXTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same SALESORDERLINEID field is passed to the Grid constructor as its third
            ' argument, so this column and that argument name the same list field.
            Grid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SALESORDERLINEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Serial No and the separator after it are pinned left, so they stay in view while the
            ' middle columns scroll.
            Grid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The separator is named by a literal with a numeric suffix. It passes 5 in the fourth
            ' argument, the same value as the right-hand separator.
            Grid_Columns.PostSeparator131311 = New GridColumn("PostSeparator131311", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible data columns are ViewOnly, and their fourteenth argument repeats the tab's
            ' group literal. The eleventh argument is 25 here and for Serial No, and it varies
            ' from column to column.
            Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Model, Manufacturer, Badge, Label and both Current columns pass 50 in the eleventh
            ' argument.
            Grid_Columns.AssetModelName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BadgeClientName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.BADGECLIENTNAME, ColumnType.Text, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LabelClientName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.LABELCLIENTNAME, ColumnType.Text, "Label", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header text over two lines. The two "Current" headers below do the
            ' same.
            Grid_Columns.AssetMatchTypeName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETMATCHTYPENAME, ColumnType.Text, "Check In" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 40, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This header is split by vbCrLf, like Check In. Check In alone passes 40 in the
            ' eleventh argument; this column passes 50.
            Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Current" & vbCrLf & "Consignment Client", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceContractName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Current" & vbCrLf & "Service Contract", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Action Text passes 103 in the eleventh argument, the largest value given to any
            ' column.
            Grid_Columns.ShortRepatAssetActionText = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SHORTREPATASSETACTIONTEXT, ColumnType.Text, "Action Text", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 103, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This separator and the Selected? column are pinned right, so the tick box stays at
            ' the right edge while the middle columns scroll.
            Grid_Columns.PreSeparator131323 = New GridColumn("PreSeparator131323", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only visible column that is neither ViewOnly nor Hidden, and the only
            ' one centred. It is a CheckBox column with a fixed width of 60.
            Grid_Columns.IsSelected = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ISSELECTED, ColumnType.CheckBox, "Selected?", 60, PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation Change Owner", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            'Setup the Grid
            Grid = New Grid("Grid", GetType(Grid_Columns), SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SALESORDERLINEID, PermissionType.None, False, False, False, False, False, False, "Asset Repatriation Change Owner", False, Nothing, Nothing, Nothing, False, False)

            'Add All Controls to Tabs
            Tabs = New TabStrip(New List(Of Tab) From {MainTab}, MainTab.Name)

            'Tell VB.Net to use in house key handlers instead of the SCBF
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#End Region

#Region " Basic Properties "

        'Use these properties to identify the screen
        Public Property AppScreenID As System.Nullable(Of Integer)

#Region " Panel Header Fields "

        ''' <summary>
        ''' The title caption is the same text as MainTab's caption. Renaming the screen means
        ''' changing both literals.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
#End Region

#Region " Filter Panel Fields "
        ''' <summary>
        ''' The filter-panel properties are assigned only in the constructor. This class neither
        ''' places them in a panel nor handles their clicks.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label

#End Region

#Region " Tabs "

        ''' <summary>
        ''' Tabs is built from a list with MainTab as its only entry. That tab's Name, Main, is also
        ''' passed to the TabStrip constructor as the second argument.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab

#End Region

#Region " Filters "

        ''' <summary>
        ''' Save, Cancel and Select All are declared in the Filters region, although the constructor
        ''' builds them under the main tab section and none is marked IsFilter.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property Main_SelectAllButton As Button

        ''' <summary>
        ''' Each combo box and its label are separate properties that the constructor assigns
        ''' together.
        ''' </summary>
        Public Property OwnerClientIDFilterComboBox As ComboBox
        Public Property OwnerClientIDFilterComboBox_Label As Label

        Public Property AssetTypeIDFilterComboBox As ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Label

        Public Property AssetModelIDFilterComboBox As ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Label

        Public Property RepatAssetActionTextIDFilterComboBox As ComboBox
        Public Property RepatAssetActionTextIDFilterComboBox_Label As Label

        ''' <summary>
        ''' The new-owner label is declared before its combo box, the reverse of the four filter
        ''' pairs. Declaration order has no bearing on the order the constructor assigns them.
        ''' </summary>
        Public Property NewOwnerClientIDComboBox_Label As Label
        Public Property NewOwnerClientIDComboBox As ComboBox

#End Region

#Region " Grid "

        ''' <summary>
        ''' The Grid is created only after every Grid_Columns property has been set. Before the
        ''' first Fields object is built, all of those Shared properties are Nothing.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' Every column lives only in Shared properties, so there is one set per process, not one
        ''' per Fields object. Each run of the Fields constructor replaces all of them, and any
        ''' other Fields built earlier then sees the new column objects. The grid is handed only
        ''' GetType of this structure, so it can reach the columns only through these members.
        ''' </summary>
        Friend Structure Grid_Columns


            ''' <summary>
            ''' Each column pairs a Shared backing field with a Shared property whose getter and
            ''' setter only read and write that field. There is no check, so assigning Nothing
            ''' clears the column.
            ''' </summary>
            Private Shared _COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_ISVALID() As GridColumn
                Get
                    Return _COLUMN_ISVALID
                End Get
                Set
                    _COLUMN_ISVALID = Value
                End Set
            End Property


            Private Shared _COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_HASCHANGED() As GridColumn
                Get
                    Return _COLUMN_HASCHANGED
                End Get
                Set
                    _COLUMN_HASCHANGED = Value
                End Set
            End Property


            Private Shared _COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ISDELETED() As GridColumn
                Get
                    Return _COLUMN_ISDELETED
                End Get
                Set
                    _COLUMN_ISDELETED = Value
                End Set
            End Property


            Private Shared _COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORFLAG() As GridColumn
                Get
                    Return _COLUMN_ERRORFLAG
                End Get
                Set
                    _COLUMN_ERRORFLAG = Value
                End Set
            End Property


            ''' <summary>
            ''' The setter stores Value as given. The constructor's error button column, with its 21
            ''' and left pin, is what lands in this field.
            ''' </summary>
            Private Shared _COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON() As GridColumn
                Get
                    Return _COLUMN_ERRORBUTTON
                End Get
                Set
                    _COLUMN_ERRORBUTTON = Value
                End Set
            End Property


            Private Shared _COLUMN_ERRORTEXT As GridColumn
            Public Shared Property COLUMN_ERRORTEXT() As GridColumn
                Get
                    Return _COLUMN_ERRORTEXT
                End Get
                Set
                    _COLUMN_ERRORTEXT = Value
                End Set
            End Property


            ''' <summary>
            ''' The ID column fields start as Nothing like all the others, and only the constructor
            ''' fills them.
            ''' </summary>
            Private Shared _AssetModelID As GridColumn
            Public Shared Property AssetModelID() As GridColumn
                Get
                    Return _AssetModelID
                End Get
                Set
                    _AssetModelID = Value
                End Set
            End Property


            Private Shared _AssetTypeID As GridColumn
            Public Shared Property AssetTypeID() As GridColumn
                Get
                    Return _AssetTypeID
                End Get
                Set
                    _AssetTypeID = Value
                End Set
            End Property


            Private Shared _OwnerClientID As GridColumn
            Public Shared Property OwnerClientID() As GridColumn
                Get
                    Return _OwnerClientID
                End Get
                Set
                    _OwnerClientID = Value
                End Set
            End Property


            Private Shared _RepatAssetActionTextID As GridColumn
            Public Shared Property RepatAssetActionTextID() As GridColumn
                Get
                    Return _RepatAssetActionTextID
                End Get
                Set
                    _RepatAssetActionTextID = Value
                End Set
            End Property


            ''' <summary>
            ''' This is the column whose field name the Grid also receives as its third argument.
            ''' </summary>
            Private Shared _SalesOrderLineID As GridColumn
            Public Shared Property SalesOrderLineID() As GridColumn
                Get
                    Return _SalesOrderLineID
                End Get
                Set
                    _SalesOrderLineID = Value
                End Set
            End Property


            Private Shared _AssetSerialNo As GridColumn
            Public Shared Property AssetSerialNo() As GridColumn
                Get
                    Return _AssetSerialNo
                End Get
                Set
                    _AssetSerialNo = Value
                End Set
            End Property


            ''' <summary>
            ''' The numeric suffix appears in four places: the column name string, the constructor's
            ''' assignment, this field and the property. All four must change together.
            ''' </summary>
            Private Shared _PostSeparator131311 As GridColumn
            Public Shared Property PostSeparator131311() As GridColumn
                Get
                    Return _PostSeparator131311
                End Get
                Set
                    _PostSeparator131311 = Value
                End Set
            End Property


            Private Shared _AssetTypeName As GridColumn
            Public Shared Property AssetTypeName() As GridColumn
                Get
                    Return _AssetTypeName
                End Get
                Set
                    _AssetTypeName = Value
                End Set
            End Property


            Private Shared _AssetModelName As GridColumn
            Public Shared Property AssetModelName() As GridColumn
                Get
                    Return _AssetModelName
                End Get
                Set
                    _AssetModelName = Value
                End Set
            End Property


            Private Shared _ManufacturerName As GridColumn
            Public Shared Property ManufacturerName() As GridColumn
                Get
                    Return _ManufacturerName
                End Get
                Set
                    _ManufacturerName = Value
                End Set
            End Property


            Private Shared _BadgeClientName As GridColumn
            Public Shared Property BadgeClientName() As GridColumn
                Get
                    Return _BadgeClientName
                End Get
                Set
                    _BadgeClientName = Value
                End Set
            End Property


            Private Shared _LabelClientName As GridColumn
            Public Shared Property LabelClientName() As GridColumn
                Get
                    Return _LabelClientName
                End Get
                Set
                    _LabelClientName = Value
                End Set
            End Property


            Private Shared _AssetMatchTypeName As GridColumn
            Public Shared Property AssetMatchTypeName() As GridColumn
                Get
                    Return _AssetMatchTypeName
                End Get
                Set
                    ' VB is not case-sensitive, so lower-case value is the same implicit setter
                    ' parameter as Value in the other properties.
                    _AssetMatchTypeName = value
                End Set
            End Property

            ''' <summary>
            ''' The Consignment Client and Service Contract columns both carry Current in their
            ''' headers. This class holds no grid column for a new consignment client or service
            ''' contract.
            ''' </summary>
            Private Shared _ConsignmentClientName As GridColumn
            Public Shared Property ConsignmentClientName() As GridColumn
                Get
                    Return _ConsignmentClientName
                End Get
                Set
                    _ConsignmentClientName = Value
                End Set
            End Property


            Private Shared _ServiceContractName As GridColumn
            Public Shared Property ServiceContractName() As GridColumn
                Get
                    Return _ServiceContractName
                End Get
                Set
                    _ServiceContractName = Value
                End Set
            End Property


            Private Shared _ShortRepatAssetActionText As GridColumn
            Public Shared Property ShortRepatAssetActionText() As GridColumn
                Get
                    Return _ShortRepatAssetActionText
                End Get
                Set
                    _ShortRepatAssetActionText = Value
                End Set
            End Property


            ''' <summary>
            ''' The right-hand separator is replaced on each constructor run, like every other
            ''' member, and the Grid reaches it only through this structure type.
            ''' </summary>
            Private Shared _PreSeparator131323 As GridColumn
            Public Shared Property PreSeparator131323() As GridColumn
                Get
                    Return _PreSeparator131323
                End Get
                Set
                    _PreSeparator131323 = Value
                End Set
            End Property


            ''' <summary>
            ''' IsSelected backs the only visible column whose permission is None rather than
            ''' ViewOnly. Its setter replaces the shared column for every Fields object at once.
            ''' </summary>
            Private Shared _IsSelected As GridColumn
            Public Shared Property IsSelected() As GridColumn
                Get
                    Return _IsSelected
                End Get
                Set
                    ' Grid_Columns is Friend, so any code in the same assembly can assign here.
                    ' Doing so swaps the Selected? column for every Fields object already built.
                    _IsSelected = Value
                End Set
            End Property


        End Structure

#End Region

#End Region

    End Class
End Namespace
