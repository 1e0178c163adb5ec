' Builds every control for a handling-unit details screen: header labels, four tabs, action
' buttons, a filter combo box, read-only detail fields and three grids with their column
' definitions. All of it is created in the constructor and exposed through public properties, so
' other code places, binds and enables these controls; the class itself adds no behaviour beyond
' the tab strip's key handlers. The column definitions are held in Shared properties of three
' nested structures. Each structure is filled before its grid is constructed from the structure's
' type. Most controls and columns carry the "Handling Units" security group, with a few deliberate
' exceptions noted where they occur.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace StockLocation_HandlingUnit.Details
''' <summary>
''' Holds the control set as plain properties; the constructor is the only code that creates
''' controls. Anything that lays out or binds the screen reads these properties after construction.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept only so the tab strip can receive it when UseCustomKeyHandlers is called at the end of
    ''' the constructor; nothing else in this class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The steps run in a fixed order: header, tabs, buttons and fields first, then for each grid
    ''' its columns before the grid itself, and finally the tab strip. Columns have to be assigned
    ''' before their grid is built, because the grid receives only the structure's type and the
    ''' Shared properties are empty until assigned. The dropdown menu items for the movement grid
    ''' likewise need their hidden checkbox columns to exist first. Settings.WFSV.CurrentUser must
    ''' already be set, since its members are read during construction.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' The title has a fixed caption and a 14-point font. The subtitle below gets a 12-point
        ' yellow font but no caption, so it stays empty until something assigns one.
        HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Handling Unit Details"}
        HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is concatenated once, here. For example, display name "Operator1" and role
        ' "Admin" give "Operator1 - Admin", and later changes to the current user do not update
        ' it. With AutoSize off the label keeps the size it is given, and the text sits at its
        ' top-right corner.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' The tab's Name "Main" must stay equal to the "Main" string passed as the second argument
        ' to the TabStrip at the end of the constructor.
        MainTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Main", .Caption = "Main Details"}
        MainTab.ControlPermissions.SecurityGroup = "Handling Units"

        ' Cancel is the only button without a SecurityGroup, so it is not tied to the "Handling
        ' Units" permissions that govern Save. Both use DefaultTabStop False, and the "&" in each
        ' caption marks its access key: Alt+C for Cancel, Alt+S for Save.
        MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Save is flagged IsDataAction True, unlike Print Label below, which is explicitly False.
        MainSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Handling Units"

        ' The Name strings of the three extra tabs repeat the names of the data they list, and the
        ' captions are what the user sees. All four tabs share the "Handling Units" security
        ' group.
        StockLocation_StockCageByHandlingUnitTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "StockLocation_StockCageByHandlingUnit", .Caption = "Stock Cages"}
        StockLocation_StockCageByHandlingUnitTab.ControlPermissions.SecurityGroup = "Handling Units"

        StockLocationMovement_HandlingUnitStockCageTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "StockLocationMovement_HandlingUnitStockCage", .Caption = "Stock Cage Movements"}
        StockLocationMovement_HandlingUnitStockCageTab.ControlPermissions.SecurityGroup = "Handling Units"
        ' This tab is captioned "Handling Unit Movements" while the one above is "Stock Cage
        ' Movements". Keep the Name strings unchanged if other code looks tabs up by name.
        StockLocationMovement_HandlingUnitTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "StockLocationMovement_HandlingUnit", .Caption = "Handling Unit Movements"}
        StockLocationMovement_HandlingUnitTab.ControlPermissions.SecurityGroup = "Handling Units"

        ' Alt+P through "&Print". The button is IsDataAction False and is 29 high, like Save and
        ' Cancel.
        PrintLabelButton = New Controls.Buttons.Button With {.Caption = "&Print Label", .Name = "PrintLabel", .Height = 29, .IsDataAction = False}
        PrintLabelButton.ControlPermissions.SecurityGroup = "Handling Units"

        ' This is the only control in the file whose SecurityGroup is "Stock Location Move" rather
        ' than "Handling Units", so its permissions are managed separately. It is also 23 high,
        ' matching the field controls rather than the 29-high buttons. Its access key is Alt+V,
        ' which is distinct from the C, S and P keys used by the other buttons.
        Main_EditStockLocation_MoveButton = New Controls.Buttons.Button With {.Caption = "Mo&ve >>", .Name = "EditStockLocation_Move", .Height = 23, .IsDataAction = True}
        Main_EditStockLocation_MoveButton.ControlPermissions.SecurityGroup = "Stock Location Move"

        ' IsFilter marks this combo box as a filter, and it uses DesignPermissionType HideControl.
        ' No SecurityGroup is set here, unlike the detail fields.
        StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl
        ' The label is flagged IsFilterLabel and is given the same HideControl design permission
        ' as its combo box, so the pair is configured alike.
        StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .Caption = "Item Stock Location:"}
        StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideControl

        ' Format "n0" is the standard .NET numeric format with group separators and no decimals.
        ' For example, 12345 shows as "12,345" under a culture that groups with commas. The
        ' generic type restricts the box to Integer values.
        AssetCountTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "AssetCountTextBox", .FormatString = "n0", .Height = 23}
        AssetCountTextBox.ControlPermissions.SecurityGroup = "Handling Units"
        ' ReadOnly is the design permission for every detail field in this block except
        ' IsActiveCheckBox, which uses HideControl instead.
        AssetCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        AssetCountTextBox_Label = New Controls.Labels.Label With {.Caption = "No of Assets:"}
        AssetCountTextBox_Label.ControlPermissions.SecurityGroup = "Handling Units"
        ' Each detail field is built as a control plus a caption label. Both members of the pair
        ' get the "Handling Units" group, while only the input control gets a
        ' DesignPermissionType.
        ConsignmentClientNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ConsignmentClientNameTextBox", .Height = 23}
        ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Handling Units"
        ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ConsignmentClientNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Consignment Client:"}
        ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Handling Units"
        ' IsActiveCheckBox is the one detail field set to HideControl rather than ReadOnly. The
        ' separate PrevIsActive property is a nullable Boolean that this class never fills.
        IsActiveCheckBox = New CheckBoxes.CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
        IsActiveCheckBox.ControlPermissions.SecurityGroup = "Handling Units"
        IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl
        IsActiveCheckBox_Label = New Controls.Labels.Label With {.Caption = "Active?:"}
        IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Handling Units"
        ' "Internal Use Only?" is shown read-only. The stock cage grid repeats the same flag per
        ' row in its IsInternal column.
        IsInternalCheckBox = New CheckBoxes.CheckBox With {.Name = "IsInternalCheckBox", .Height = 23}
        IsInternalCheckBox.ControlPermissions.SecurityGroup = "Handling Units"
        IsInternalCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        IsInternalCheckBox_Label = New Controls.Labels.Label With {.Caption = "Internal Use Only?:"}
        IsInternalCheckBox_Label.ControlPermissions.SecurityGroup = "Handling Units"
        LocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "LocationNameTextBox", .Height = 23}
        LocationNameTextBox.ControlPermissions.SecurityGroup = "Handling Units"
        LocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        LocationNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Location:"}
        LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Handling Units"
        ' Despite its name, this box is captioned "Stock Location:" on screen. The
        ' LocationNameTextBox above is captioned "Location:", so the two are easy to confuse when
        ' matching captions to properties.
        ParentStockLocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ParentStockLocationNameTextBox", .Height = 23}
        ParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Handling Units"
        ParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ParentStockLocationNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Stock Location:"}
        ParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Handling Units"
        ' Uses the same "n0" integer formatting as AssetCountTextBox. With the same culture, a
        ' count of 1500 cages would read "1,500".
        StockCageCountTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "StockCageCountTextBox", .FormatString = "n0", .Height = 23}
        StockCageCountTextBox.ControlPermissions.SecurityGroup = "Handling Units"
        StockCageCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        StockCageCountTextBox_Label = New Controls.Labels.Label With {.Caption = "No of Stock Cages:"}
        StockCageCountTextBox_Label.ControlPermissions.SecurityGroup = "Handling Units"
        ' The property is named StockLocationNameTextBox, but its label caption is "Handling
        ' Unit:". Go by the label when finding the on-screen field.
        StockLocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockLocationNameTextBox", .Height = 23}
        StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Handling Units"
        StockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        StockLocationNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Handling Unit:"}
        StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Handling Units"

        ' Each grid begins with the same six bookkeeping columns (COLUMN_ISVALID, HASCHANGED,
        ' ISDELETED, ERRORFLAG, ERRORBUTTON, ERRORTEXT). They all use the Hidden column permission
        ' and literal names instead of DAL field names. Only COLUMN_ERRORBUTTON differs, with a 21
        ' in the fourth argument and a left pin.
        StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only left-pinned column in the file; every other pinned column uses
        ' PinnedColumnPosition.Right.
        StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden integer ID columns take their names from the DAL list's Fields constants.
        ' StockLocationID is the same field constant that is passed as the third argument when
        ' this grid is constructed.
        StockLocation_StockCageByHandlingUnitGrid_Columns.HandlingUnitStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.HANDLINGUNITSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.StockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.STOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the first non-hidden column and is ReadOnly with the "Handling Units" group.
        ' Across the file, text columns pass Nothing as the fourth argument and a number as the
        ' eleventh (75 here). Integer, checkbox and separator columns do the reverse, with a
        ' number fourth and Nothing eleventh.
        StockLocation_StockCageByHandlingUnitGrid_Columns.StockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.STOCKLOCATIONNAME, ColumnType.Text, "Stock Cage Ref", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Separator columns use literal names with numeric suffixes rather than DAL field
        ' constants, so each name must stay unique within its structure. Each has a 5 in the
        ' fourth argument.
        StockLocation_StockCageByHandlingUnitGrid_Columns.PostSeparator124198 = New GridColumn("PostSeparator124198", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf puts a line break in the caption, giving "No of" and "Layers" on separate
        ' lines. Integer columns here are right-aligned and pass "n0" in two format positions near
        ' the end, so a layer count of 1200 would format as "1,200" under a comma-grouping
        ' culture.
        StockLocation_StockCageByHandlingUnitGrid_Columns.LayerCount = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.LAYERCOUNT, ColumnType.Integer, "No of" & vbCrLf & "Layers", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Checkbox columns are centre-aligned and use 60 in the fourth argument, as do the integer
        ' columns.
        StockLocation_StockCageByHandlingUnitGrid_Columns.IsActive = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.AssetCount = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.ASSETCOUNT, ColumnType.Integer, "No of" & vbCrLf & "Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.PostSeparator124199 = New GridColumn("PostSeparator124199", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.IsInternal = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.ISINTERNAL, ColumnType.CheckBox, "Internal" & vbCrLf & "Use Only?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Text columns from here to the pinned block differ only in field, caption and the
        ' eleventh-argument number (50 or 25). All remain ReadOnly under "Handling Units".
        StockLocation_StockCageByHandlingUnitGrid_Columns.ConsignmentClientName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.StockCageAssetTypeName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.STOCKCAGEASSETTYPENAME, ColumnType.Text, "Asset" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.StockCageServiceContractName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.STOCKCAGESERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.IsStockCageForeignAsset = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.ISSTOCKCAGEFOREIGNASSET, ColumnType.CheckBox, "Foreign" & vbCrLf & "Assets?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.StockCageAssetModelName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.STOCKCAGEASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.StockCageModelGroupName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.STOCKCAGEMODELGROUPNAME, ColumnType.Text, "Model" & vbCrLf & "Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.StockCageAssetStatusName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.STOCKCAGEASSETSTATUSNAME, ColumnType.Text, "Asset" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The caption reads "Critical Failure Category", split over two lines, although the field
        ' constant is STOCKCAGEFAILURECATEGORYNAME.
        StockLocation_StockCageByHandlingUnitGrid_Columns.StockCageFailureCategoryName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.STOCKCAGEFAILURECATEGORYNAME, ColumnType.Text, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The last four columns of this grid, namely this separator, AddedText,
        ' StockLocationStatusName and the edit button, are all pinned right. The separator in the
        ' movement grid below, by contrast, is not pinned.
        StockLocation_StockCageByHandlingUnitGrid_Columns.PreSeparator124212 = New GridColumn("PreSeparator124212", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.AddedText = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.ADDEDTEXT, ColumnType.Text, "Created By", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocation_StockCageByHandlingUnitGrid_Columns.StockLocationStatusName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.STOCKLOCATIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The button column's name is a long upper-case literal rather than a DAL field, and its
        ' caption is ">>". It is the only column here using HideControl, the only one with True in
        ' the first Boolean position and the only one in "Stock Cages" instead of "Handling
        ' Units". Code that handles its clicks has to match this exact name string.
        StockLocation_StockCageByHandlingUnitGrid_Columns.EditStockLocation_StockCageButton = New GridColumn("STOCKLOCATION_STOCKCAGEBYHANDLINGUNITGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.HideControl, True, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The grid receives the structure's Type rather than column instances, so it can only see
        ' the columns through the Shared properties assigned above. Compared with the two movement
        ' grids, this call differs only in passing True as the seventh and ninth arguments; every
        ' other argument except the name, the type and the field constant is the same.
        StockLocation_StockCageByHandlingUnitGrid = New Controls.Grids.Grid("StockLocation_StockCageByHandlingUnitGrid",
                                                                            GetType(StockLocation_StockCageByHandlingUnitGrid_Columns),
                                                                            GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList.Fields.STOCKLOCATIONID,
                                                                            PermissionType.HideControl, False, False, True, False, True, False, "Handling Units", False, Nothing, Nothing, Nothing, False, False)

        ' The second grid repeats the six bookkeeping columns with identical arguments, but into
        ' its own structure, so the two grids do not share column objects.
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' MovementID is the field constant passed as this grid's third constructor argument.
        ' ItemStockLocationID is the hidden column behind the movements that the item stock
        ' location filter combo box is named after.
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.HandlingUnitStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.HANDLINGUNITSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.ItemStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.ITEMSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.MovementID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.MOVEMENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Shown as "Stock Cage" across two lines, with 75 in the eleventh position, the same as
        ' the other location-name columns in this grid.
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.ItemStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.ITEMSTOCKLOCATIONNAME, ColumnType.Text, "Stock" & vbCrLf & "Cage", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.MovementTypeName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.MOVEMENTTYPENAME, ColumnType.Text, "Movement" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The From and To columns form matching triples (location, stock location, handling unit),
        ' using 50 for the plain location name and 75 for the other two. Keep the two triples
        ' symmetrical when adding a level.
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.FromLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.FROMLOCATIONNAME, ColumnType.Text, "From" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.FromStockLocationStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.FROMSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "From" & vbCrLf & "Stock Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.FromHandlingUnitStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.FROMHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "From" & vbCrLf & "Handling Unit", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.ToLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.TOLOCATIONNAME, ColumnType.Text, "To" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.ToStockLocationStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.TOSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "To" & vbCrLf & "Stock Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.ToHandlingUnitStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.TOHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "To" & vbCrLf & "Handling Unit", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This separator is unpinned, so it scrolls with the data, unlike the pinned separator in
        ' the stock cage grid.
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.PreSeparator124232 = New GridColumn("PreSeparator124232", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the last column of the grid. It is captioned "Movement By" rather than "Created
        ' By" as in the stock cage grid, with 53 in the eleventh position.
        StockLocationMovement_HandlingUnitStockCageGrid_Columns.AddedText = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.ADDEDTEXT, ColumnType.Text, "Movement By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 53, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This call and the StockLocationMovementGrid call share every setting except the name,
        ' the column structure and the source list's MOVEMENTID constant; all six Boolean flags
        ' after the permission are False.
        StockLocationMovement_HandlingUnitStockCageGrid = New Controls.Grids.Grid("StockLocationMovement_HandlingUnitStockCageGrid",
                                                                                  GetType(StockLocationMovement_HandlingUnitStockCageGrid_Columns),
                                                                                  GALROREN.Common.DAL.Silos.StockLocationMovement_HandlingUnitStockCageList.Fields.MOVEMENTID,
                                                                                  PermissionType.HideControl, False, False, False, False, False, False, "Handling Units", False, Nothing, Nothing, Nothing, False, False)

        ' The third grid takes its fields from StockLocationMovement_ItemStockLocationList and
        ' starts with the same six hidden bookkeeping columns as the other two.
        StockLocationMovementGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The hidden checkbox columns HasPickListID and HasStocktakeID are passed as the last
        ' argument of the two dropdown menu items below. They must therefore be assigned before
        ' those items are created; otherwise the items would receive Nothing.
        StockLocationMovementGrid_Columns.HasPickListID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.HASPICKLISTID, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.HasStocktakeID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.HASSTOCKTAKEID, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.ItemStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.ITEMSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.MovementID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.MOVEMENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' PickListID and StocktakeID are hidden integers alongside the visible reference columns
        ' PickListRef and StocktakeRef further down.
        StockLocationMovementGrid_Columns.PickListID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.PICKLISTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.StocktakeID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.STOCKTAKEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.MovementTypeName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.MOVEMENTTYPENAME, ColumnType.Text, "Movement" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.FromLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.FROMLOCATIONNAME, ColumnType.Text, "From" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This grid's From/To captions read "From Stock" over "Location", while the previous grid
        ' splits them as "From" over "Stock Location". The grid also has no handling unit From/To
        ' columns.
        StockLocationMovementGrid_Columns.FromStockLocationStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.FROMSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "From Stock" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.ToLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.TOLOCATIONNAME, ColumnType.Text, "To" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.ToStockLocationStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.TOSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "To Stock" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Separators bracket the two reference columns. PostSeparator129372 and PreSeparator124226
        ' are declared back to back, so two separators sit together before AddedText.
        StockLocationMovementGrid_Columns.PreSeparator129364 = New GridColumn("PreSeparator129364", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The caption is "Transfer List Ref" although the field is PICKLISTREF. Both reference
        ' columns use 5 in the eleventh position, the smallest value among the text columns.
        StockLocationMovementGrid_Columns.PickListRef = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.PICKLISTREF, ColumnType.Text, "Transfer List Ref", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 5, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.StocktakeRef = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.STOCKTAKEREF, ColumnType.Text, "Stocktake Ref", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 5, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.PostSeparator129372 = New GridColumn("PostSeparator129372", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.PreSeparator124226 = New GridColumn("PreSeparator124226", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        StockLocationMovementGrid_Columns.AddedText = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.ADDEDTEXT, ColumnType.Text, "Movement By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 53, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Each menu item names "GridDropdownButton" in its fourth argument, which is the Name of
        ' the dropdown column built next, and ends with the hidden checkbox column it is paired
        ' with. The items differ in security group ("Transfer Lists" versus "Stocktake") and in
        ' the Boolean that follows it, True for the transfer list item and False for the stocktake
        ' item.
        Dim editPickListItem As New DropDownButtonMenuItem("STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON", "Transfer List >>", Nothing, "GridDropdownButton", "Transfer Lists", True, False, DropDownButtonMenuItemType.Button, Nothing, StockLocationMovementGrid_Columns.HasPickListID)
        Dim editStocktakeItem As New DropDownButtonMenuItem("STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON", "Stocktake >>", Nothing, "GridDropdownButton", "Stocktake", False, False, DropDownButtonMenuItemType.Button, Nothing, StockLocationMovementGrid_Columns.HasStocktakeID)
        ' The dropdown column is right-pinned and uses HideControl. It is the only column under
        ' "Universal Full Access" rather than "Handling Units". The two menu items are supplied as
        ' a list in the twenty-second argument, in the order shown, with the transfer list item
        ' first.
        StockLocationMovementGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.HideControl, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {editPickListItem, editStocktakeItem}, Nothing, Nothing, Nothing)

        ' The grid is built last in its group, after the dropdown column exists, so every Shared
        ' property of StockLocationMovementGrid_Columns is set when the type is handed over.
        StockLocationMovementGrid = New Controls.Grids.Grid("StockLocationMovementGrid",
                                                            GetType(StockLocationMovementGrid_Columns),
                                                            GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.MOVEMENTID,
                                                            PermissionType.HideControl, False, False, False, False, False, False, "Handling Units", False, Nothing, Nothing, Nothing, False, False)

        ' The TabStrip receives a new list holding the four tab objects as they are at this
        ' moment. Assigning a different Tab to one of the tab properties later does not change the
        ' strip's list. The trailing "Main" matches MainTab's Name.
        Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({
                                                                        MainTab,
                                                                        StockLocation_StockCageByHandlingUnitTab,
                                                                        StockLocationMovement_HandlingUnitStockCageTab,
                                                                        StockLocationMovement_HandlingUnitTab
                                                                    }), "Main")
        ' Called only after the strip exists, and it is the single place that passes on the
        ' configuration received by the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Nullable and publicly settable, so a caller may replace the initial screen ID after
    ''' construction.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5560

    ''' <summary>
    ''' These three labels, and Tabs below, are declared Shadows. They are assigned in the
    ''' constructor like the other properties.
    ''' </summary>
    Public Shadows Property HeaderPanelTitleLabel As Controls.Labels.Label
    Public Shadows Property HeaderPanelSubTitleLabel As Controls.Labels.Label
    Public Shadows Property HeaderPanelUserInfoLabel As Controls.Labels.Label

    ''' <summary>
    ''' The four tab properties expose the same objects that were placed in Tabs. Changing a tab's
    ''' caption or permissions through them affects the strip, but replacing one does not.
    ''' </summary>
    Public Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property StockLocation_StockCageByHandlingUnitTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property StockLocationMovement_HandlingUnitStockCageTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property StockLocationMovement_HandlingUnitTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Shadows Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

    ''' <summary>
    ''' Save and Print Label are governed by "Handling Units", Move by "Stock Location Move", and
    ''' Cancel by no security group.
    ''' </summary>
    Public Property MainSaveButton As Controls.Buttons.Button
    Public Property MainCancelButton As Controls.Buttons.Button
    Public Property PrintLabelButton As Controls.Buttons.Button
    Public Property Main_EditStockLocation_MoveButton As Controls.Buttons.Button

    ''' <summary>
    ''' The filter pair is exposed separately from the detail fields because both controls carry the
    ''' HideControl design permission and are flagged as filter controls.
    ''' </summary>
    Public Property StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' These three nullable values start as Nothing and are never set inside this class. Anything
    ''' reading them must handle the unset case.
    ''' </summary>
    Public Property HandlingUnitStockLocationID As Integer? = Nothing
    Public Property PrevIsActive As Boolean? = Nothing
    Public Property StockLocationID As Integer? = Nothing

    ''' <summary>
    ''' The detail fields are declared as label and control pairs in alphabetical order, which
    ''' differs from the order in which the constructor creates them.
    ''' </summary>
    Public Property AssetCountTextBox_Label As Controls.Labels.Label
    Public Property AssetCountTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property ConsignmentClientNameTextBox_Label As Controls.Labels.Label
    Public Property ConsignmentClientNameTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property IsActiveCheckBox_Label As Controls.Labels.Label
    Public Property IsActiveCheckBox As Controls.CheckBoxes.CheckBox
    Public Property IsInternalCheckBox_Label As Controls.Labels.Label
    Public Property IsInternalCheckBox As Controls.CheckBoxes.CheckBox
    Public Property LocationNameTextBox_Label As Controls.Labels.Label
    Public Property LocationNameTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property ParentStockLocationNameTextBox_Label As Controls.Labels.Label
    Public Property ParentStockLocationNameTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property StockCageCountTextBox_Label As Controls.Labels.Label
    Public Property StockCageCountTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property StockLocationNameTextBox_Label As Controls.Labels.Label
    Public Property StockLocationNameTextBox As Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Each grid's columns live in the matching nested structure below, not on the grid properties
    ''' themselves.
    ''' </summary>
    Public Property StockLocation_StockCageByHandlingUnitGrid As Controls.Grids.Grid
    Public Property StockLocationMovement_HandlingUnitStockCageGrid As Controls.Grids.Grid
    Public Property StockLocationMovementGrid As Controls.Grids.Grid

#Region "Columns Structure"
    ''' <summary>
    ''' The structure holds only Shared properties, so it carries no per-instance data. Every Fields
    ''' instance writes to the same slots, which means constructing a second Fields replaces the
    ''' column objects assigned by the first. The properties are declared in the same order the
    ''' constructor assigns them.
    ''' </summary>
    Friend Structure StockLocation_StockCageByHandlingUnitGrid_Columns
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        Public Shared Property HandlingUnitStockLocationID As Controls.Grids.GridColumn
        Public Shared Property StockLocationID As Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As Controls.Grids.GridColumn
        Public Shared Property StockLocationName As Controls.Grids.GridColumn
        Public Shared Property PostSeparator124198 As Controls.Grids.GridColumn
        Public Shared Property LayerCount As Controls.Grids.GridColumn
        Public Shared Property IsActive As Controls.Grids.GridColumn
        Public Shared Property AssetCount As Controls.Grids.GridColumn
        Public Shared Property PostSeparator124199 As Controls.Grids.GridColumn
        Public Shared Property IsInternal As Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientName As Controls.Grids.GridColumn
        Public Shared Property StockCageAssetTypeName As Controls.Grids.GridColumn
        Public Shared Property StockCageServiceContractName As Controls.Grids.GridColumn
        Public Shared Property IsStockCageForeignAsset As Controls.Grids.GridColumn
        Public Shared Property StockCageAssetModelName As Controls.Grids.GridColumn
        Public Shared Property StockCageModelGroupName As Controls.Grids.GridColumn
        Public Shared Property StockCageAssetStatusName As Controls.Grids.GridColumn
        Public Shared Property StockCageFailureCategoryName As Controls.Grids.GridColumn
        Public Shared Property PreSeparator124212 As Controls.Grids.GridColumn
        Public Shared Property AddedText As Controls.Grids.GridColumn
        Public Shared Property StockLocationStatusName As Controls.Grids.GridColumn
        ''' <summary>
        ''' This is the last member declared, matching its position as the final right-pinned column
        ''' assigned in the constructor.
        ''' </summary>
        Public Shared Property EditStockLocation_StockCageButton As Controls.Grids.GridColumn
    End Structure

    ''' <summary>
    ''' This structure has the same Shared layout as the one above and is filled in the constructor
    ''' before StockLocationMovement_HandlingUnitStockCageGrid is built from its type.
    ''' </summary>
    Friend Structure StockLocationMovement_HandlingUnitStockCageGrid_Columns
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        Public Shared Property HandlingUnitStockLocationID As Controls.Grids.GridColumn
        Public Shared Property ItemStockLocationID As Controls.Grids.GridColumn
        Public Shared Property MovementID As Controls.Grids.GridColumn
        Public Shared Property ItemStockLocationName As Controls.Grids.GridColumn
        Public Shared Property MovementTypeName As Controls.Grids.GridColumn
        Public Shared Property FromLocationName As Controls.Grids.GridColumn
        Public Shared Property FromStockLocationStockLocationName As Controls.Grids.GridColumn
        Public Shared Property FromHandlingUnitStockLocationName As Controls.Grids.GridColumn
        Public Shared Property ToLocationName As Controls.Grids.GridColumn
        Public Shared Property ToStockLocationStockLocationName As Controls.Grids.GridColumn
        Public Shared Property ToHandlingUnitStockLocationName As Controls.Grids.GridColumn
        Public Shared Property PreSeparator124232 As Controls.Grids.GridColumn
        Public Shared Property AddedText As Controls.Grids.GridColumn
    End Structure

    ''' <summary>
    ''' Of the three structures, only this one contains a dropdown column and the hidden Has...
    ''' checkbox columns that the dropdown's menu items refer to.
    ''' </summary>
    Friend Structure StockLocationMovementGrid_Columns
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        ''' <summary>
        ''' HasPickListID and HasStocktakeID are read by the two DropDownButtonMenuItem instances at
        ''' construction time. Renaming or removing them also affects the View Related menu.
        ''' </summary>
        Public Shared Property HasPickListID As Controls.Grids.GridColumn
        Public Shared Property HasStocktakeID As Controls.Grids.GridColumn
        Public Shared Property ItemStockLocationID As Controls.Grids.GridColumn
        Public Shared Property MovementID As Controls.Grids.GridColumn
        Public Shared Property PickListID As Controls.Grids.GridColumn
        Public Shared Property StocktakeID As Controls.Grids.GridColumn
        Public Shared Property MovementTypeName As Controls.Grids.GridColumn
        Public Shared Property FromLocationName As Controls.Grids.GridColumn
        Public Shared Property FromStockLocationStockLocationName As Controls.Grids.GridColumn
        Public Shared Property ToLocationName As Controls.Grids.GridColumn
        Public Shared Property ToStockLocationStockLocationName As Controls.Grids.GridColumn
        Public Shared Property PreSeparator129364 As Controls.Grids.GridColumn
        Public Shared Property PickListRef As Controls.Grids.GridColumn
        Public Shared Property StocktakeRef As Controls.Grids.GridColumn
        Public Shared Property PostSeparator129372 As Controls.Grids.GridColumn
        Public Shared Property PreSeparator124226 As Controls.Grids.GridColumn
        Public Shared Property AddedText As Controls.Grids.GridColumn
        ''' <summary>
        ''' Declared last, matching the constructor, where it is assigned only after both of its
        ''' menu items have been created.
        ''' </summary>
        Public Shared Property GridDropdownButton As Controls.Grids.GridColumn
    End Structure
#End Region

End Class
End Namespace
