Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_RepatAssetDecisionReview.List


    ''' <summary>
    ''' Implements IFields for the read-only repatriation decision review list. Filters, tab, grid
    ''' columns and the related-record menu are all defined in the constructor.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Kept only for the key handler setup at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The constructor creates every control and column for the screen, so all of them exist as
        ''' soon as the object exists.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' The argument is stored without any check. Nothing else in the constructor reads it
            ' until the tab strip has been built at the very end, so moving that key handler call
            ' earlier would hand it a tab strip that does not exist yet.
            _cfg = configuration
            ' This caption is the same literal as GridTab.Caption further down, so renaming the
            ' screen means changing both strings. The font helper is called here with size 14 and
            ' two False flags, the same call used for both "Filters" labels.
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Repat Decision Review"}
            ' Only the font and the yellow colour are set here. No caption is assigned to the
            ' subtitle anywhere in this class, so any text it shows has to be set from outside
            ' Fields.
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is built once, when Fields is constructed, from the user current at that
            ' moment. It does not follow later changes to Settings.WFSV.CurrentUser.
            HeaderPanelUserInfoLabel = New Label() With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' The expanded and collapsed labels have the same caption, font and colour, and differ
            ' only in TextOrientation. A change to one caption should normally be made to the
            ' other as well.
            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' Every button in this class gets Height 29, and every filter input gets Height 23.
            ' Using the same values keeps a new button or filter the same size as the existing
            ' ones.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            ' In "&Filter", "C&lear" and "Ex&port to Excel" the ampersand comes before the
            ' access-key letter (F, l and p), following the usual Windows caption convention. A
            ' new button that marks one of these letters would share that key.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption, and no text is set for it in this class.
            Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
            ' These filter panel labels are marked ReadOnly in their design permissions, like the
            ' filter controls further down.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The validation label gets the same ReadOnly design permission as the two "Filters"
            ' labels, even though its caption is still empty when the object is built.
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The Name "Grid" is the same string given as the Grid control's name and as the
            ' second argument of the TabStrip at the end. The Caption has no such tie and only
            ' repeats the header title text.
            GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Repat Decision Review"}
            ' "Asset Repatriation" is repeated as a literal on the tab, the export button, every
            ' visible column and the grid. Renaming the group means changing every occurrence, or
            ' those parts fall under a different group from the rest.
            GridTab.ControlPermissions.SecurityGroup = "Asset Repatriation"

            ' IsDataAction is False on this button, and the button sits under the same security
            ' group as the grid tab.
            ExportRepatAssedDecisionReviewButton = New Button() With {.Caption = "Ex&port to Excel", .Name = "ExportRepatAssedDecisionReview", .Height = 29, .IsDataAction = False}
            ' The button and the grid tab get their security group through ControlPermissions
            ' after they are constructed. The grid columns and the Grid itself get the same group
            ' as a constructor argument instead.
            ExportRepatAssedDecisionReviewButton.ControlPermissions.SecurityGroup = "Asset Repatriation"

            ' Each filter control has the same Name as its property and IsFilter set to True. Each
            ' also has a companion "_Label" with IsFilterLabel set to True. Keep the pair together
            ' when adding or removing a filter.
            OwnerClientIDFilterComboBox = New ComboBox() With {.Name = "OwnerClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' Each filter input and each filter label gets the ReadOnly design permission on the
            ' line after it is created. The pattern of create control, mark it, create label, mark
            ' it repeats for all ten filters down to the serial number box.
            OwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The label has no Name of its own and holds no reference to its combo box. Its only
            ' link to the control is the property name with the _Label suffix plus IsFilterLabel,
            ' so rename both properties together.
            OwnerClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Owner:"}
            OwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' Each combo box filter is named after a hidden ID column followed by
            ' "FilterComboBox". OwnerClientID, AssetTypeID, CompositeRepatAssetDecisionID,
            ' CompositeRepatAssetDecisionByUID, AssetModelID, LocationID and AssetStatusID each
            ' have a matching Number column below, and keeping that naming makes the pairing easy
            ' to follow.
            AssetTypeIDFilterComboBox = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AssetTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The hidden column for this filter is CompositeRepatAssetDecisionID. The visible
            ' column for the same data is CompositeRepatAssetDecisionName, captioned "Repat
            ' Decision".
            CompositeRepatAssetDecisionIDFilterComboBox = New ComboBox() With {.Name = "CompositeRepatAssetDecisionIDFilterComboBox", .IsFilter = True, .Height = 23}
            CompositeRepatAssetDecisionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CompositeRepatAssetDecisionIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Repat Asset Decision:"}
            CompositeRepatAssetDecisionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The hidden column for this filter is CompositeRepatAssetDecisionByUID. The text
            ' shown in the grid for this field comes from CompositeRepatAssetDecisionText,
            ' captioned "Repat Decision By".
            CompositeRepatAssetDecisionByUIDFilterComboBox = New ComboBox() With {.Name = "CompositeRepatAssetDecisionByUIDFilterComboBox", .IsFilter = True, .Height = 23}
            CompositeRepatAssetDecisionByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CompositeRepatAssetDecisionByUIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Repat Asset Decision By:"}
            CompositeRepatAssetDecisionByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' CDate parses these strings with the current culture. Because day and month are both
            ' 01, each string gives 1 January under either day-first or month-first order. A value
            ' such as "31/12/2049" would not parse the same way under both cultures.
            CompositeRepatAssetDecisionDateFilterDatePicker = New DatePicker() With {.Name = "CompositeRepatAssetDecisionDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            ' FormatString "dd/MM/yyyy" shows the day first whatever the culture, so 5 March 2024
            ' shows as "05/03/2024". MaxValue is 1 January 2050 itself, so any later day in 2050
            ' is outside the range the picker accepts.
            CompositeRepatAssetDecisionDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CompositeRepatAssetDecisionDateFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Repat Asset Decision Date:"}
            CompositeRepatAssetDecisionDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' This check box filter matches the hidden CheckBox column
            ' IsCompositeLastRepatAssetDecision. That column has no visible text column in this
            ' class, so on this screen the flag is seen only through this filter.
            IsCompositeLastRepatAssetDecisionFilterCheckBox = New CheckBox() With {.Name = "IsCompositeLastRepatAssetDecisionFilterCheckBox", .IsFilter = True, .Height = 23}
            IsCompositeLastRepatAssetDecisionFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            IsCompositeLastRepatAssetDecisionFilterCheckBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Last Repat Asset Decision?:"}
            IsCompositeLastRepatAssetDecisionFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The model filter's hidden column is AssetModelID. The visible name appears in the
            ' "Model" column, whose caption matches this label apart from the colon.
            AssetModelIDFilterComboBox = New ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AssetModelIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
            AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' Location follows the same pattern: a hidden LocationID column, and a visible
            ' LocationName column captioned "Location".
            LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            LocationIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The hidden counterpart of this filter is AssetStatusID, and its visible column is
            ' AssetStatusName, captioned "Asset Status" like this label.
            AssetStatusIDFilterComboBox = New ComboBox() With {.Name = "AssetStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AssetStatusIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Status:"}
            AssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The serial number is the only free-text filter, typed into a NonMaskedTextBox rather
            ' than chosen from a list. Its column, AssetSerialNo, is the one data column pinned
            ' left.
            AssetSerialNoFilterTextBox = New NonMaskedTextBox() With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
            AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AssetSerialNoFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
            AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' These housekeeping columns are all NoAccess with no caption. COLUMN_ERRORBUTTON
            ' differs from the rest: it is 21 wide and pinned left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The housekeeping, separator and drop-down columns use literal names. The data
            ' columns take their names from the SalesOrderLine_RepatAssetDecisionReviewList.Fields
            ' constants, so keep each literal distinct from those constants and from the other
            ' literals.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Of all the hidden columns, only this one sets a width (21) and a pin. The others
            ' leave the width as Nothing and use PinnedColumnPosition.None.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The ID columns carry PermissionType.NoAccess and no caption, so their values stay in
            ' each row without being shown. HasSalesOrderID, for example, is read by the
            ' related-order menu item below.
            Grid_Columns.AssetID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The hidden ID columns are typed Number, with three exceptions:
            ' CompositeRepatAssetDecisionDate is Text, and HasSalesOrderID and
            ' IsCompositeLastRepatAssetDecision are CheckBox.
            Grid_Columns.AssetModelID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETMODELID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetStatusID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETSTATUSID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETTYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CompositeRepatAssetDecisionByUID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.COMPOSITEREPATASSETDECISIONBYUID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The decision date column is typed Text even though its filter is a DatePicker. The
            ' column therefore has no date formatting of its own here.
            Grid_Columns.CompositeRepatAssetDecisionDate = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.COMPOSITEREPATASSETDECISIONDATE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CompositeRepatAssetDecisionID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.COMPOSITEREPATASSETDECISIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Because this column is typed CheckBox, each row carries a true or false value for
            ' it. No filter in this class is tied to it.
            Grid_Columns.HasSalesOrderID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.HASSALESORDERID, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsCompositeLastRepatAssetDecision = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ISCOMPOSITELASTREPATASSETDECISION, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.LOCATIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The hidden owner ID pairs with the "Owner:" filter and with the visible
            ' OwnerClientName column captioned "Owner".
            Grid_Columns.OwnerClientID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.OWNERCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' SalesOrderID has no filter and no visible column of its own. The order numbers shown
            ' to the user come from the SalesOrderNo fields further down.
            Grid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.SALESORDERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same SALESORDERLINEID constant is passed to the Grid constructor as its key
            ' field, so a change to this constant affects both this column and the grid's key.
            Grid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.SALESORDERLINEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TrafficLightID has no filter and no visible counterpart in this class, so it is only
            ' carried in each row.
            Grid_Columns.TrafficLightID = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible columns appear in the order they are assigned here. Serial No is the
            ' only data column pinned left.
            Grid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.FullAccess, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This separator is pinned left together with AssetSerialNo, so it stays next to the
            ' frozen serial column. The later separators are not pinned and scroll with the rest.
            Grid_Columns.PostSeparator125141 = New GridColumn("PostSeparator125141", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' For visible text columns the width argument is left as Nothing, and a number goes in
            ' the eleventh position instead: 50 here, 103 for Action Text and 25 for Serial No.
            ' The three order-number columns do the opposite, setting width 60 and leaving the
            ' eleventh position as Nothing.
            Grid_Columns.LocationName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The owner name is the visible side of the hidden OwnerClientID column and of the
            ' "Owner:" combo box filter.
            Grid_Columns.OwnerClientName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.OWNERCLIENTNAME, ColumnType.Text, "Owner", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The value 103 is the largest used in the eleventh position by any column in this
            ' class.
            Grid_Columns.ShortRepatAssetActionText = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.SHORTREPATASSETACTIONTEXT, ColumnType.Text, "Action Text", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 103, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column shows the data behind the "Repat Asset Decision:" filter, and uses 35 in
            ' the eleventh position rather than the more common 50.
            Grid_Columns.CompositeRepatAssetDecisionName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.COMPOSITEREPATASSETDECISIONNAME, ColumnType.Text, "Repat Decision", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 35, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The vbCrLf splits the header into two lines, so a narrow column can still show a
            ' long caption. The same is done for the consignment and transfer headers.
            Grid_Columns.AssetMatchTypeName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETMATCHTYPENAME, ColumnType.Text, "Check In" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 40, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The caption "Asset Status" matches the filter label, and the hidden AssetStatusID
            ' column holds the ID for the same field.
            Grid_Columns.AssetStatusName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Each separator is a ColumnType.Separator column, 5 wide, with no caption and
            ' FullAccess. Together they split the visible columns into five groups: serial number;
            ' location to asset status; consignment and transfer; asset type to label; and
            ' decision by.
            Grid_Columns.PostSeparator125142 = New GridColumn("PostSeparator125142", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The consignment client has no filter in this class. Its two-line caption starts the
            ' group that runs to the transfer columns.
            Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This caption fits on one line, so it has no vbCrLf, unlike its neighbours in the
            ' same group.
            Grid_Columns.ServiceContractName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service Contract", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' In the custom format "################0", only the last digit is required, and it
            ' has no group separator. So 1234567 shows as "1234567" and 0 shows as "0", not as an
            ' empty cell.
            Grid_Columns.SalesOrderNo = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.SALESORDERNO, ColumnType.Number, "Consignment" & vbCrLf & "Order", 60, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' The order-number columns are the only Number columns with a caption, and they are
            ' right-aligned. Both format strings give the same text for a whole number, so 42
            ' shows as "42" under either one; keep the two strings consistent when changing one.
            Grid_Columns.TransferFromSalesOrderNo = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.TRANSFERFROMSALESORDERNO, ColumnType.Number, "Transfer From" & vbCrLf & "Consignment", 60, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' This uses the same width, alignment and format strings as the two order columns
            ' before it, so all three consignment order numbers line up.
            Grid_Columns.TransferToSalesOrderNo = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.TRANSFERTOSALESORDERNO, ColumnType.Number, "Transfer To" & vbCrLf & "Consignment", 60, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' The third separator is not pinned, and it closes the consignment and transfer group.
            Grid_Columns.PostSeparator125177 = New GridColumn("PostSeparator125177", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Asset Type uses 25 in the eleventh position, the same value as Serial No and Repat
            ' Decision By.
            Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The model name is the visible side of the AssetModelID column and of the "Model:"
            ' filter.
            Grid_Columns.AssetModelName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The manufacturer, badge and label columns have no filter and no hidden ID column in
            ' this class.
            Grid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BadgeClientName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.BADGECLIENTNAME, ColumnType.Text, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LabelClientName = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.LABELCLIENTNAME, ColumnType.Text, "Label", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This separator, like the others, only needs a unique name. It sets off the
            ' decision-by column from the asset group before it.
            Grid_Columns.PreSeparator125152 = New GridColumn("PreSeparator125152", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the last data column. The only column assigned after it is the drop-down
            ' menu column pinned right.
            Grid_Columns.CompositeRepatAssetDecisionText = New GridColumn(SalesOrderLine_RepatAssetDecisionReviewList.Fields.COMPOSITEREPATASSETDECISIONTEXT, ColumnType.Text, "Repat Decision By", Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The asset item passes Nothing as its last argument, whereas the consignment order
            ' item below passes the HasSalesOrderID column there.
            Dim assetDetailsItem As New DropDownButtonMenuItem("GRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", True, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
            ' This item takes Grid_Columns.HasSalesOrderID as its last argument, while the asset
            ' item passes Nothing there. That column must therefore be assigned earlier in this
            ' constructor, or the argument is Nothing when the item is built.
            Dim salesOrderDetailsItem As New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasSalesOrderID)
            ' This column is pinned right, so the related-record menu stays in view while the
            ' other columns scroll. Its security group is "Universal Full Access", unlike the
            ' "Asset Repatriation" group on the data columns.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {assetDetailsItem, salesOrderDetailsItem}, Nothing, Nothing, Nothing)

            ' The grid receives the Grid_Columns type, not a list of columns. Any property added
            ' to the structure must be assigned above this line, or it is still Nothing when the
            ' grid is created. SALESORDERLINEID is passed as the grid's key field, so each row is
            ' one sales order line.
            Grid = New Grid("Grid", GetType(Grid_Columns), SalesOrderLine_RepatAssetDecisionReviewList.Fields.SALESORDERLINEID, PermissionType.ReadOnly, False, False, True, False, False, False, "Asset Repatriation", False, Nothing, Nothing, Nothing, False, False)

            ' The second argument "Grid" matches GridTab.Name, and that is the only tab in the
            ' strip.
            Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {GridTab}, "Grid")

            ' This runs after Tabs is created, because it is a call on the strip itself. It is
            ' also the only place the stored configuration is used in this class.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Every property of this class except AppScreenID is first assigned in the constructor, so
        ''' all of them are set when New returns. They all stay publicly settable afterwards.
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
        Public Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' This is the only property given its value by an initializer rather than in the
        ''' constructor. Because it is Integer?, it can also be set to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5595

        ''' <summary>
        ''' Tabs is built from a list that holds only GridTab, and it is created after Grid, just
        ''' before the key handler setup.
        ''' </summary>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' The constructor creates this button and puts it in the "Asset Repatriation" group, but
        ''' does not add it to Tabs or Grid. Code outside this class reaches it only through this
        ''' property.
        ''' </summary>
        Public Property ExportRepatAssedDecisionReviewButton As Button

        ''' <summary>
        ''' The filter controls and their labels are declared in the same order as they are created
        ''' in the constructor.
        ''' </summary>
        Public Property OwnerClientIDFilterComboBox As ComboBox
        Public Property OwnerClientIDFilterComboBox_Label As Label
        Public Property AssetTypeIDFilterComboBox As ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Label
        Public Property CompositeRepatAssetDecisionIDFilterComboBox As ComboBox
        Public Property CompositeRepatAssetDecisionIDFilterComboBox_Label As Label
        Public Property CompositeRepatAssetDecisionByUIDFilterComboBox As ComboBox
        Public Property CompositeRepatAssetDecisionByUIDFilterComboBox_Label As Label
        ''' <summary>
        ''' This is the only filter typed as a DatePicker. Its range and display format are set in
        ''' the constructor.
        ''' </summary>
        Public Property CompositeRepatAssetDecisionDateFilterDatePicker As DatePicker
        Public Property CompositeRepatAssetDecisionDateFilterDatePicker_Label As Label
        Public Property IsCompositeLastRepatAssetDecisionFilterCheckBox As CheckBox
        Public Property IsCompositeLastRepatAssetDecisionFilterCheckBox_Label As Label
        Public Property AssetModelIDFilterComboBox As ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Label
        Public Property LocationIDFilterComboBox As ComboBox
        Public Property LocationIDFilterComboBox_Label As Label
        Public Property AssetStatusIDFilterComboBox As ComboBox
        Public Property AssetStatusIDFilterComboBox_Label As Label
        ''' <summary>
        ''' This is the only filter typed as a NonMaskedTextBox. All the others are combo boxes, a
        ''' date picker or a check box.
        ''' </summary>
        Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
        Public Property AssetSerialNoFilterTextBox_Label As Label
        ''' <summary>
        ''' The grid is built from GetType(Grid_Columns), with SALESORDERLINEID as its key and
        ''' ReadOnly permission, so every column property must be assigned before this object is
        ''' created.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' The column definitions are Shared, so they belong to the type rather than to one Fields
        ''' instance. Building a second Fields reassigns every column, and any screen still holding
        ''' the first instance then sees the new GridColumn objects.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The structure is Friend, so code anywhere in the same assembly can read or replace
            ''' these Shared columns, not only Fields. The housekeeping columns come first here, as
            ''' in the constructor.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' The hidden columns are declared in alphabetical order, which is the same order in
            ''' which the constructor assigns them.
            ''' </summary>
            Public Shared Property AssetID As GridColumn
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property AssetStatusID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property CompositeRepatAssetDecisionByUID As GridColumn
            Public Shared Property CompositeRepatAssetDecisionDate As GridColumn
            Public Shared Property CompositeRepatAssetDecisionID As GridColumn
            Public Shared Property HasSalesOrderID As GridColumn
            Public Shared Property IsCompositeLastRepatAssetDecision As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property OwnerClientID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            ''' <summary>
            ''' The visible columns and separators are declared in the order they are assigned in
            ''' the constructor, and that order is the order they appear in the grid.
            ''' </summary>
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property PostSeparator125141 As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property OwnerClientName As GridColumn
            Public Shared Property ShortRepatAssetActionText As GridColumn
            Public Shared Property CompositeRepatAssetDecisionName As GridColumn
            Public Shared Property AssetMatchTypeName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property PostSeparator125142 As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property TransferFromSalesOrderNo As GridColumn
            Public Shared Property TransferToSalesOrderNo As GridColumn
            Public Shared Property PostSeparator125177 As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property BadgeClientName As GridColumn
            Public Shared Property LabelClientName As GridColumn
            Public Shared Property PreSeparator125152 As GridColumn
            Public Shared Property CompositeRepatAssetDecisionText As GridColumn
            ''' <summary>
            ''' The drop-down column is declared last and assigned last in the constructor, after
            ''' the two menu items it holds have been built.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure
    End Class

End Namespace
