Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.NumericTextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.DAL.Constants
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Base

Namespace SalesOrderLine_DispatchApproval.Details
''' <summary>
''' Builds and holds every control of the dispatch approval screen for the IFields contract. Each
''' control property is assigned in the constructor, so none is Nothing once New returns unless it
''' is replaced through its public setter.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Setup order: header and filter-panel controls, then the tab and action buttons, then the
    ''' filter fields with their labels, then the grid columns, then the grid, and last the tab
    ''' strip. The grid depends on the columns being set first, and the tab strip depends on _cfg.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        ' _cfg is ReadOnly, so the constructor is the only place it can be set. It must be set
        ' before the key handlers are attached at 208.
        _cfg = configuration

        ' The title is the only header label given a fixed caption. It uses the same GetFont(14,
        ' False, False) call as the two "Filters" labels, so those three labels share size and
        ' style, while the subtitle uses 12 and the user line uses 8.25.
        HeaderPanelTitleLabel = New Controls.Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Dispatch Approval"}
        ' The subtitle label is created without a caption, unlike the title label above it.
        HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
        ' The caption is built from WFSV.CurrentUser only once, when Fields is constructed, and
        ' does not follow a later change of user. AutoSize is off so the label keeps a fixed
        ' width, which gives the TopRight alignment space to work in.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = System.Drawing.Color.White, .TextAlignment = ContentAlignment.TopRight}
        ' This label and the collapsed one that follows differ only in TextOrientation. Caption,
        ' font and colour are written out separately in each initializer, so a change to any of
        ' them has to be made in both statements.
        FilterPanelExpandedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White}
        ' The expanded and collapsed filter panels each have their own "Filters" label. Only the
        ' collapsed one is drawn vertically.
        FilterPanelCollapsedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .TextOrientation = Orientation.Vertical}
        ' The collapse and expand buttons get neither a Name nor any permission setting. Their
        ' "<<" and ">>" captions contain no ampersand, so unlike the Filter and Clear buttons they
        ' take no access key.
        FilterPanelCollapseButton = New Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
        ' Height 29 is used by every button in this class except two. Approve All is created at
        ' 23, and the consignment order selector button is given no height at all.
        FilterPanelExpandButton = New Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
        ' An ampersand in a caption marks the access-key letter. The letters taken on this screen
        ' are F (Filter), L (Clear), C (Cancel), S (Save), P (Dispatch Order Details), A (Undo
        ' Dispatch Approval) and D (Approve for Dispatch). A new button needs a letter not in that
        ' list.
        FilterPanelFilterButton = New Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        ' The ampersand sits before the l, so this button's access key is L. The letter C is
        ' already taken by the &Cancel button created further down.
        FilterPanelClearButton = New Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
        ' The validation label starts with an empty caption.
        Filter_ValidationLabel = New Controls.Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' A VB With initializer can set members of the new object only, not a member of one of its
        ' properties. For that reason every ControlPermissions setting in this constructor is made
        ' in a separate statement after the object exists.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        ' The three filter-panel labels get design permission None, like the filter controls
        ' below.
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

        ' The tab is created here but is placed into a TabStrip only in the last steps of the
        ' constructor, after the grid has been built. Until then no code here reads it.
        SalesOrderLine_DispatchApprovalTab = New Tab() With {.Name = "SalesOrderLine_DispatchApproval", .Caption = "Dispatch Approval"}
        ' The tab, Save, Undo Dispatch Approval and Approve All share the security group "Dispatch
        ' Approval". Only the dispatch order button at 56 uses "Dispatch Order Detail". Group
        ' names are plain strings, so the compiler does not catch a misspelling.
        SalesOrderLine_DispatchApprovalTab.ControlPermissions.SecurityGroup = "Dispatch Approval"
        ' Cancel has a Name but no security group, unlike Save and the three edit-style buttons
        ' below. No group setting in this class therefore applies to it.
        SalesOrderLine_DispatchApprovalCancelButton = New Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Save is the only button marked IsDataAction. Cancel and Save are both created with
        ' DefaultTabStop False.
        SalesOrderLine_DispatchApprovalSaveButton = New Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' Save shares the "Dispatch Approval" group with the tab, the Undo button and Approve All.
        ' Within this class, EditDispatchOrderButton is the only button assigned to a different
        ' group.
        SalesOrderLine_DispatchApprovalSaveButton.ControlPermissions.SecurityGroup = "Dispatch Approval"
        ' Each of the three edit-style buttons states IsDataAction False explicitly and carries a
        ' Name string that is shorter than its property name. For this button the Name is
        ' "EditDispatchOrder".
        EditDispatchOrderButton = New Controls.Buttons.Button() With {.Caption = "Dis&patch Order Details >>", .Name = "EditDispatchOrder", .Height = 29, .IsDataAction = False}
        ' The group string is singular, while the caption reads "Details". These are two unrelated
        ' literals, and only the SecurityGroup text is handed to ControlPermissions, so editing
        ' one does not change the other.
        EditDispatchOrderButton.ControlPermissions.SecurityGroup = "Dispatch Order Detail"
        ' The ampersand before the a in "Dispatch" makes A the access key for this button. That
        ' leaves D free for the Approve All button, which marks the D of "Dispatch" instead.
        EditSalesOrderLine_UndoDispatchApprovalButton = New Controls.Buttons.Button() With {.Caption = "Undo Disp&atch Approval >>", .Name = "EditSalesOrderLine_UndoDispatchApproval", .Height = 29, .IsDataAction = False}
        ' The group is assigned after construction, as with Save, because the initializer cannot
        ' reach ControlPermissions.
        EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.SecurityGroup = "Dispatch Approval"
        ' Approve All is 23 high, matching the filter fields, not the 29 of the panel buttons.
        SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton = New Controls.Buttons.Button() With {.Caption = "Approve for &Dispatch (All)", .Name = "ApproveAllForDispatch", .Height = 23, .IsDataAction = False}
        ' Approve All is the last button built before the filter fields. Its height of 23 matches
        ' the filter rows rather than the other buttons, and its Name "ApproveAllForDispatch"
        ' drops the screen prefix used in the property name.
        SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton.ControlPermissions.SecurityGroup = "Dispatch Approval"
        ' Filter controls set IsFilter, take the same Name as their property, and carry design
        ' permission None unless noted otherwise.
        ConsignmentClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' Each filter is built in four statements: the control, its permission line, its label,
        ' and the label's permission line. A new filter should repeat all four so that both
        ' objects end up with the same design permission.
        ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ' Filter labels are marked IsFilterLabel instead of IsFilter. None of them gets a Name or
        ' a font, so apart from the white text and the caption they keep the values Label was
        ' constructed with.
        ConsignmentClientIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Consignment Client:"}
        ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' Owner and consignment client are separate filters, each with its own hidden id column in
        ' the grid. The class also declares nullable OwnerClientID and ConsignmentClientID
        ' properties, and nothing in this constructor assigns them.
        OwnerClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "OwnerClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        OwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        OwnerClientIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Owner:"}
        OwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' AssetTypeID is the only filter marked IsRequired. The " *" in its label caption at 71 is
        ' the visible sign of that, so change the flag and the caption together.
        AssetTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        ' The required asset type filter still gets design permission None, exactly like the
        ' optional filters. IsRequired and DesignPermissionType are set independently of each
        ' other.
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ' This is the one filter label with text after the colon. Every other filter caption ends
        ' in a plain colon.
        AssetTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Asset Type: *"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' The model, workflow, service contract, model group and location filters that follow
        ' carry no extra flags. They differ only in Name, property and caption.
        AssetModelIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        AssetModelIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Model:"}
        AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        WorkflowTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "WorkflowTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        WorkflowTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        WorkflowTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Workflow:"}
        WorkflowTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' The filter caption "Service Contract:" and the visible column header "Service Contract"
        ' are separate literals. Renaming the field on screen means changing both.
        ServiceContractIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}
        ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ServiceContractIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Service Contract:"}
        ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ModelGroupIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ModelGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        ModelGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ModelGroupIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Model Group:"}
        ModelGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' Location filters by id through a combo box. The two text boxes that follow filter by
        ' typed text instead, and the grid keeps LocationID hidden while LocationName is shown.
        LocationIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        LocationIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Location:"}
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' This is the first free-text filter. NonMaskedTextBox is built with the same IsFilter
        ' flag and 23 height as the combo boxes above, and its Name matches its property, as the
        ' other filters' Names do.
        HandlingUnitStockLocationNameFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "HandlingUnitStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
        ' Design permission None is set before the instance check. Under Hampshire the box
        ' therefore ends up with a design value of None and an app-instance value of Write at the
        ' same time.
        HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ' The Hampshire instance sets an app-instance permission of Write on the handling unit
        ' filter. The Handling Unit grid column at 182 has no instance condition, so it shows the
        ' same way in every instance.
        If APSV.AppInstance = Enums.DBAppInstance.Hampshire Then HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.AppInstancePermissionType = PermissionType.Write
        ' The label gets no app-instance setting even when its text box does. Under Hampshire the
        ' box and its label therefore carry different AppInstancePermissionType values.
        HandlingUnitStockLocationNameFilterTextBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Handling Unit:"}
        HandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' The "Stock Item Ref" filter is named after StockLocationName, which the grid keeps only
        ' as a hidden column. The visible column with a similar header is StockLocationFullName,
        ' "Stock Item Ref & Layer".
        StockLocationNameFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "StockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
        StockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
        StockLocationNameFilterTextBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Stock Item Ref:"}
        StockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' The consignment order filter is a text box paired with a ">>" button rather than a combo
        ' box. The class also declares a nullable SalesOrderID property, which this constructor
        ' leaves as Nothing.
        SalesOrderIDFilterSelector = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
        ' Unlike every other filter, the consignment order selector and its label carry design
        ' permission Write instead of None. The ">>" button at 106 gets no permission setting at
        ' all.
        SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Write
        ' The label keeps IsFilterLabel like the other filter labels, even though its permission
        ' type differs from theirs.
        SalesOrderIDFilterSelector_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Consignment Order:"}
        SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        ' This is the only button in the class created with just a caption. It has no Name, no
        ' Height and no permission or group setting.
        SalesOrderIDFilterSelector_Button = New Controls.Buttons.Button() With {.Caption = ">>"}
        ' Check In Status filters on FilterAssetMatchTypeID, which matches the hidden column of
        ' that name. The visible column carrying the "Check In Status" header is
        ' AssetMatchTypeName, so the two names do not line up.
        FilterAssetMatchTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "FilterAssetMatchTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        FilterAssetMatchTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Check In Status:"}
        FilterAssetMatchTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' Asset Status follows the same split. The filter and its hidden column use
        ' FilterAssetStatusID, while the visible column is AssetStatusName.
        FilterAssetStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "FilterAssetStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        FilterAssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        FilterAssetStatusIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Asset Status:"}
        FilterAssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' Return Reason is the only combo box whose permissions depend on the instance. Under
        ' TordaLor, this filter is raised to Write, and the ReturnReasonName grid column is set to
        ' Hidden.
        ReturnReasonIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ReturnReasonIDFilterComboBox", .IsFilter = True, .Height = 23}
        ReturnReasonIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ' Only the TordaLor instance sets an app-instance permission on this filter. In other
        ' instances AppInstancePermissionType keeps whatever value it was constructed with. The
        ' matching grid column gets its own TordaLor rule at 190.
        If APSV.AppInstance = Enums.DBAppInstance.TordaLor Then ReturnReasonIDFilterComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.Write
        ' Like the handling unit label, this label gets no app-instance rule, so under TordaLor it
        ' differs from its own combo box.
        ReturnReasonIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Return Reason:"}
        ReturnReasonIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' The manufacturer, failure category and repat decision filters have no instance rules and
        ' follow the plain four-statement pattern.
        ManufacturerIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}
        ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ManufacturerIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Manufacturer:"}
        ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        FailureCategoryIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "FailureCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
        FailureCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ' This caption matches the two-line grid header on FailureCategoryName, which splits the
        ' same words after "Critical".
        FailureCategoryIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Critical Failure Category:"}
        FailureCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        RepatAssetDecisionIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "RepatAssetDecisionIDFilterComboBox", .IsFilter = True, .Height = 23}
        RepatAssetDecisionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
        RepatAssetDecisionIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Repat Decision:"}
        RepatAssetDecisionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' Serial number is the last text filter. Its visible column, AssetSerialNo, sits inside
        ' the left-pinned block of the grid.
        AssetSerialNoFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
        AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
        AssetSerialNoFilterTextBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Serial No:"}
        AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' The check boxes share the Name, IsFilter and Height 23 pattern of the text and combo
        ' filters. Their labels follow the same four-statement layout.
        IsInStorageFilterCheckBox = New Controls.CheckBoxes.CheckBox() With {.Name = "IsInStorageFilterCheckBox", .IsFilter = True, .Height = 23}
        IsInStorageFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
        IsInStorageFilterCheckBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "In Storage?:"}
        IsInStorageFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
        ' This is the last filter field built. The grid columns are created after it, starting
        ' with the bookkeeping set.
        IsNotInStorageFilterCheckBox = New Controls.CheckBoxes.CheckBox() With {.Name = "IsNotInStorageFilterCheckBox", .IsFilter = True, .Height = 23}
        IsNotInStorageFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
        IsNotInStorageFilterCheckBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Not In Storage?:"}
        IsNotInStorageFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ' The bookkeeping columns come first and are always Hidden. Their names are literal
        ' strings, not list field constants, so renaming one means editing both the string and the
        ' matching property in the structure.
        SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Like the other bookkeeping columns, COLUMN_HASCHANGED is a Text column with every
        ' optional argument Nothing. Only the name string and the Shared property it is stored in
        ' differ between them.
        SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The error flag, button and text are three separate columns. Of the three, only the
        ' button column is sized and pinned.
        SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only bookkeeping column with a size argument (21) and a left pin. Its design
        ' permission is still Hidden.
        SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the last bookkeeping column. All of them use ContentAlignment.MiddleLeft, as
        ' does every column in the grid except In Storage? and Selected?.
        SalesOrderLine_DispatchApprovalGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Id and flag columns take their names from SalesOrderLine_DispatchApprovalList.Fields
        ' constants, and all are Hidden. Each ID filter above has a hidden column of the same base
        ' name here; for example, OwnerClientIDFilterComboBox pairs with OwnerClientID and
        ' FilterAssetStatusIDFilterComboBox with FilterAssetStatusID.
        SalesOrderLine_DispatchApprovalGrid_Columns.AssetID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ASSETID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Id columns are typed Integer, while the name columns later in the grid are Text. A new
        ' hidden id column should use Integer to match the others.
        SalesOrderLine_DispatchApprovalGrid_Columns.AssetModelID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ASSETMODELID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ASSETTYPEID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.CONSIGNMENTCLIENTID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' DispatchOrderID has no filter control. The class keeps its own nullable DispatchOrderID
        ' property, which is separate from this Shared column.
        SalesOrderLine_DispatchApprovalGrid_Columns.DispatchOrderID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.DISPATCHORDERID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.FailureCategoryID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.FAILURECATEGORYID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.FilterAssetMatchTypeID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.FILTERASSETMATCHTYPEID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.FilterAssetStatusID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.FILTERASSETSTATUSID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' IsNotInStorage stays hidden while its opposite, IsInStorage, is shown at 198. Each flag
        ' has its own filter check box at 136 and 140, and the two controls are independent of
        ' each other.
        SalesOrderLine_DispatchApprovalGrid_Columns.IsNotInStorage = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ISNOTINSTORAGE, Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' IsRepatriation is a hidden CheckBox column with no filter. It matches the Boolean?
        ' IsRepatriation property on Fields by name only, and no code here links the two.
        SalesOrderLine_DispatchApprovalGrid_Columns.IsRepatriation = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ISREPATRIATION, Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.LocationID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.LOCATIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.ManufacturerID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.MANUFACTURERID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.ModelGroupID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.MODELGROUPID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.OwnerClientID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.OWNERCLIENTID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.RepatAssetDecisionID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.REPATASSETDECISIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.ReturnReasonID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.RETURNREASONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' SalesOrderID backs the consignment order selector. It is the only hidden id column whose
        ' filter is a text box rather than a combo box.
        SalesOrderLine_DispatchApprovalGrid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.SALESORDERID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The same SALESORDERLINEID constant is also passed as the third argument of the Grid
        ' constructor, so this column and that argument both depend on it.
        SalesOrderLine_DispatchApprovalGrid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.SALESORDERLINEID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.ServiceContractID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.SERVICECONTRACTID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' StockLocationName is the only hidden list-field column typed Text. The ids are Integer,
        ' and the two storage and repatriation flags are CheckBox columns.
        SalesOrderLine_DispatchApprovalGrid_Columns.StockLocationName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.STOCKLOCATIONNAME, Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' TrafficLightID has no filter control and no visible counterpart anywhere in this class.
        SalesOrderLine_DispatchApprovalGrid_Columns.TrafficLightID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' WorkflowTypeID is the last hidden column. The hidden list-field columns are assigned in
        ' alphabetical order of their property names.
        SalesOrderLine_DispatchApprovalGrid_Columns.WorkflowTypeID = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.WORKFLOWTYPEID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The left-pinned block runs from here through StockLocationFullName and stays in view
        ' during horizontal scrolling. A vbCrLf in a header text breaks the header onto two lines.
        ' Every visible column names "Dispatch Approval" as its group, the same as the tab and the
        ' grid.
        SalesOrderLine_DispatchApprovalGrid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.CONSIGNMENTCLIENTNAME, Controls.Grids.ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Each separator follows the pin of the block it closes. This one and 184 are pinned left,
        ' 194 is unpinned, and 199 is pinned right. The name string repeats the property name.
        SalesOrderLine_DispatchApprovalGrid_Columns.PostSeparator134289 = New GridColumn("PostSeparator134289", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible data columns pass Nothing as the size argument and give a number after the four
        ' False flags instead, 25 here. The separators, In Storage?, Selected? and View Related do
        ' the reverse, passing a size and Nothing in that later position.
        SalesOrderLine_DispatchApprovalGrid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ASSETTYPENAME, Controls.Grids.ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Model and Model Group both pass 50 in that later argument, which is twice the value
        ' given to Asset Type and Serial No.
        SalesOrderLine_DispatchApprovalGrid_Columns.AssetModelName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ASSETMODELNAME, Controls.Grids.ColumnType.Text, "Model", Nothing, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.ModelGroupName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.MODELGROUPNAME, Controls.Grids.ColumnType.Text, "Model Group", Nothing, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Serial No stays within the left-pinned block, so its pin must remain Left if it is to
        ' stay beside Consignment Client and Asset Type.
        SalesOrderLine_DispatchApprovalGrid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ASSETSERIALNO, Controls.Grids.ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.LocationName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.LOCATIONNAME, Controls.Grids.ColumnType.Text, "Location", Nothing, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.HandlingUnitStockLocationName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, Controls.Grids.ColumnType.Text, "Handling" & vbCrLf & "Unit", Nothing, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, 75, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' StockLocationFullName closes the left-pinned block. Its value of 154 is the largest
        ' number passed in that later argument by any column.
        SalesOrderLine_DispatchApprovalGrid_Columns.StockLocationFullName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.STOCKLOCATIONFULLNAME, Controls.Grids.ColumnType.Text, "Stock Item" & vbCrLf & "Ref & Layer", Nothing, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, 154, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Each separator uses the Separator column type with a size of 5. Its name is a literal
        ' that repeats its property name, so a new separator needs a new matching name string and
        ' Shared property.
        SalesOrderLine_DispatchApprovalGrid_Columns.PostSeparator103734 = New GridColumn("PostSeparator103734", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' From here on, columns are unpinned and scroll with the grid.
        SalesOrderLine_DispatchApprovalGrid_Columns.AssetMatchTypeName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ASSETMATCHTYPENAME, Controls.Grids.ColumnType.Text, "Check In" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 40, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unpinned columns keep the same "Dispatch Approval" group and Write permission as the
        ' left block. Only their pin differs.
        SalesOrderLine_DispatchApprovalGrid_Columns.ServiceContractName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.SERVICECONTRACTNAME, Controls.Grids.ColumnType.Text, "Service Contract", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.AssetStatusName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ASSETSTATUSNAME, Controls.Grids.ColumnType.Text, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.WorkFlowTypeName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.WORKFLOWTYPENAME, Controls.Grids.ColumnType.Text, "Workflow", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.ReturnReasonName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.RETURNREASONNAME, Controls.Grids.ColumnType.Text, "Return" & vbCrLf & "Reason", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Under TordaLor this column becomes Hidden while the ReturnReasonIDFilterComboBox becomes
        ' Write, so the filter and the visible column move in opposite directions in that
        ' instance. Other instances leave both untouched.
        If APSV.AppInstance = Enums.DBAppInstance.TordaLor Then SalesOrderLine_DispatchApprovalGrid_Columns.ReturnReasonName.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
        ' The header splits after "Critical", while the matching filter caption keeps all three
        ' words on one line.
        SalesOrderLine_DispatchApprovalGrid_Columns.FailureCategoryName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.FAILURECATEGORYNAME, Controls.Grids.ColumnType.Text, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.RepatAssetDecisionName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.REPATASSETDECISIONNAME, Controls.Grids.ColumnType.Text, "Repat" & vbCrLf & "Decision", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 35, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' WeighbridgeTicketName appears as "Receipt Ref No". It has no filter control and no
        ' hidden id column in this class.
        SalesOrderLine_DispatchApprovalGrid_Columns.WeighbridgeTicketName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.WEIGHBRIDGETICKETNAME, Controls.Grids.ColumnType.Text, "Receipt" & vbCrLf & "Ref No", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 20, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This separator sits inside the unpinned block and parts Manufacturer, Badge, Label and
        ' In Storage? from the columns before it.
        SalesOrderLine_DispatchApprovalGrid_Columns.PostSeparator103739 = New GridColumn("PostSeparator103739", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.MANUFACTURERNAME, Controls.Grids.ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Badge and Label are client-name columns like Consignment Client, but neither has a
        ' filter or a hidden id column here.
        SalesOrderLine_DispatchApprovalGrid_Columns.BadgeClientName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.BADGECLIENTNAME, Controls.Grids.ColumnType.Text, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_DispatchApprovalGrid_Columns.LabelClientName = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.LABELCLIENTNAME, Controls.Grids.ColumnType.Text, "Label", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' In Storage? is the only visible flag column, and it is centred like Selected?.
        SalesOrderLine_DispatchApprovalGrid_Columns.IsInStorage = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ISINSTORAGE, Controls.Grids.ColumnType.CheckBox, "In Storage?", 60, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This separator, Selected? and View Related are pinned right, so they stay at the right
        ' edge while the unpinned middle columns scroll.
        SalesOrderLine_DispatchApprovalGrid_Columns.PreSeparator103743 = New GridColumn("PreSeparator103743", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Selected? has design permission None, where the other visible columns have Write. It is
        ' also the only column with a Count summary.
        SalesOrderLine_DispatchApprovalGrid_Columns.IsSelected = New GridColumn(SalesOrderLine_DispatchApprovalList.Fields.ISSELECTED, Controls.Grids.ColumnType.CheckBox, "Selected?", 60, PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval", Controls.Grids.ColumnSummaryType.Count, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Both menu items pass "GridDropdownButton" as the fourth argument, the same string as the
        ' column name at 204. Rename them together.
        Dim GridButton1 As New DropDownButtonMenuItem("SALESORDERLINE_DISPATCHAPPROVALGRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", True, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing)
        ' The two menu items differ in their fifth argument, "Assets" against "Consignment Order
        ' Details", and the second passes False where the first passes True in the sixth. Each
        ' first argument is an upper-case identifier built from the grid and button names.
        Dim GridButton2 As New DropDownButtonMenuItem("SALESORDERLINE_DISPATCHAPPROVALGRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing)
        ' View Related uses the group "Universal Full Access" instead of "Dispatch Approval",
        ' unlike every other visible column. Its menu items are listed in order, Asset Details
        ' first.
        SalesOrderLine_DispatchApprovalGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", Controls.Grids.ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {GridButton1, GridButton2}, Nothing, Nothing, Nothing)

        ' The grid is given the column structure's type rather than the column objects, so every
        ' shared column property above has to be assigned before this line runs. A column moved
        ' below it would still be Nothing at this point.
        SalesOrderLine_DispatchApprovalGrid = New Controls.Grids.Grid("SalesOrderLine_DispatchApprovalGrid", GetType(Fields.SalesOrderLine_DispatchApprovalGrid_Columns), SalesOrderLine_DispatchApprovalList.Fields.SALESORDERLINEID, PermissionType.None, False, False, True, False, False, False, "Dispatch Approval", False, Nothing, Nothing, Nothing, False, False)
        ' The strip holds this single tab, and its name repeats the tab name
        ' "SalesOrderLine_DispatchApproval".
        Tabs = New TabStrip(New List(Of Tab)({SalesOrderLine_DispatchApprovalTab}), "SalesOrderLine_DispatchApproval")
        ' This call needs _cfg, so it runs after Tabs is created and relies on _cfg having been
        ' set at 33.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' The subtitle label is created without a caption. The class also holds a separate
    ''' SubtitleText string, and no code here copies it into the label.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Controls.Labels.Label

    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label

    ''' <summary>
    ''' The caption is a fixed string taken from WFSV.CurrentUser during New. Assigning another
    ''' Label through this setter replaces the control and drops that caption.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label

    ''' <summary>
    ''' Every filter-panel control has a public setter, so a caller may swap one after construction.
    ''' A replacement does not receive the permission settings that New applies.
    ''' </summary>
    Public Property FilterPanelClearButton As Controls.Buttons.Button
    Public Property FilterPanelFilterButton As Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label
    Public Property FilterPanelCollapseButton As Controls.Buttons.Button
    Public Property FilterPanelExpandButton As Controls.Buttons.Button

    ''' <summary>
    ''' It starts with an empty caption and bold yellow text, and nothing in this class writes to it
    ''' after construction.
    ''' </summary>
    Public Property Filter_ValidationLabel As Controls.Labels.Label
    ''' <summary>
    ''' This is the only property initialised in its declaration to something other than Nothing, so
    ''' every new Fields starts with 4100.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4100
    ''' <summary>
    ''' Tabs is assigned last in New, and UseCustomKeyHandlers is called on it immediately
    ''' afterwards. A TabStrip assigned later through this setter would not get that call.
    ''' </summary>
    Public Property Tabs As TabStrip

    Public Property SalesOrderLine_DispatchApprovalTab As Tab

    Public Property SalesOrderLine_DispatchApprovalSaveButton As Controls.Buttons.Button

    Public Property SalesOrderLine_DispatchApprovalCancelButton As Controls.Buttons.Button

    Public Property EditDispatchOrderButton As Controls.Buttons.Button
    Public Property EditSalesOrderLine_UndoDispatchApprovalButton As Controls.Buttons.Button
    Public Property SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton As Controls.Buttons.Button

    ''' <summary>
    ''' Each filter property is paired with a _Label property by name alone. No member of this class
    ''' links a control to its label object.
    ''' </summary>
    Public Property ConsignmentClientIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As Controls.Labels.Label
    Public Property OwnerClientIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property OwnerClientIDFilterComboBox_Label As Controls.Labels.Label
    Public Property AssetTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Controls.Labels.Label
    Public Property AssetModelIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property AssetModelIDFilterComboBox_Label As Controls.Labels.Label
    Public Property WorkflowTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property WorkflowTypeIDFilterComboBox_Label As Controls.Labels.Label
    Public Property ServiceContractIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ServiceContractIDFilterComboBox_Label As Controls.Labels.Label
    Public Property ModelGroupIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ModelGroupIDFilterComboBox_Label As Controls.Labels.Label
    Public Property LocationIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property LocationIDFilterComboBox_Label As Controls.Labels.Label
    Public Property HandlingUnitStockLocationNameFilterTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property HandlingUnitStockLocationNameFilterTextBox_Label As Controls.Labels.Label
    Public Property StockLocationNameFilterTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property StockLocationNameFilterTextBox_Label As Controls.Labels.Label
    Public Property SalesOrderIDFilterSelector As Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' This sits between the selector and its button but is a plain nullable integer, not a
    ''' control, and nothing in this class assigns it.
    ''' </summary>
    Public Property SalesOrderID As Integer?
    Public Property SalesOrderIDFilterSelector_Button As Controls.Buttons.Button
    Public Property SalesOrderIDFilterSelector_Label As Controls.Labels.Label
    Public Property FilterAssetMatchTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property FilterAssetMatchTypeIDFilterComboBox_Label As Controls.Labels.Label
    Public Property FilterAssetStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property FilterAssetStatusIDFilterComboBox_Label As Controls.Labels.Label
    Public Property ReturnReasonIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ReturnReasonIDFilterComboBox_Label As Controls.Labels.Label
    Public Property ManufacturerIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property ManufacturerIDFilterComboBox_Label As Controls.Labels.Label
    Public Property FailureCategoryIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property FailureCategoryIDFilterComboBox_Label As Controls.Labels.Label
    Public Property RepatAssetDecisionIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property RepatAssetDecisionIDFilterComboBox_Label As Controls.Labels.Label
    Public Property AssetSerialNoFilterTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property AssetSerialNoFilterTextBox_Label As Controls.Labels.Label
    Public Property IsInStorageFilterCheckBox As Controls.CheckBoxes.CheckBox
    Public Property IsInStorageFilterCheckBox_Label As Controls.Labels.Label
    Public Property IsNotInStorageFilterCheckBox As Controls.CheckBoxes.CheckBox
    Public Property IsNotInStorageFilterCheckBox_Label As Controls.Labels.Label


    ''' <summary>
    ''' These are nullable, so an unset value (Nothing) stays distinct from 0 or False.
    ''' </summary>
    Public Property ConsignmentClientID As Integer? = Nothing
    ''' <summary>
    ''' None of these values is set in New, so each starts as Nothing for every new Fields.
    ''' </summary>
    Public Property DispatchApprovedAssetCount As Integer? = Nothing
    ''' <summary>
    ''' This instance property shares its name with the hidden DispatchOrderID grid column, which is
    ''' a Shared GridColumn on the nested structure instead.
    ''' </summary>
    Public Property DispatchOrderID As Integer? = Nothing
    Public Property IsComplete As Boolean? = Nothing
    Public Property IsMixedRepatStockCage As Boolean? = Nothing
    Public Property IsRepatriation As Boolean? = Nothing
    Public Property IsSingle As Boolean? = Nothing
    Public Property IsSpecifiedSerialNo As Boolean? = Nothing
    Public Property OwnerClientID As Integer? = Nothing
    ''' <summary>
    ''' SubtitleText is a plain String. HeaderPanelSubTitleLabel is not bound to it, so setting one
    ''' leaves the other unchanged.
    ''' </summary>
    Public Property SubtitleText As String = Nothing

    ''' <summary>
    ''' Built from the column structure's type in New. Replacing the grid through this setter leaves
    ''' the Shared column objects in place.
    ''' </summary>
    Public Property SalesOrderLine_DispatchApprovalGrid As Controls.Grids.Grid

    ''' <summary>
    ''' The configuration handed to New. In this class it is used only for the
    ''' Tabs.UseCustomKeyHandlers call.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every column is a Shared property, so there is one set per type, not one per screen. Each
    ''' new Fields replaces the column objects that an earlier instance's grid may still reach
    ''' through this type. The structure is never instantiated here; only its type is passed to the
    ''' grid at 206.
    ''' </summary>
    Friend Structure SalesOrderLine_DispatchApprovalGrid_Columns
        ''' <summary>
        ''' The column objects live only in these Shared properties. Fields declares no instance
        ''' field for any column.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn

        ''' <summary>
        ''' The hidden id and flag columns are declared in the same alphabetical order in which New
        ''' assigns them.
        ''' </summary>
        Public Shared Property AssetID As Controls.Grids.GridColumn
        Public Shared Property AssetModelID As Controls.Grids.GridColumn
        Public Shared Property AssetTypeID As Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientID As Controls.Grids.GridColumn
        Public Shared Property DispatchOrderID As Controls.Grids.GridColumn
        Public Shared Property FailureCategoryID As Controls.Grids.GridColumn
        Public Shared Property FilterAssetMatchTypeID As Controls.Grids.GridColumn
        Public Shared Property FilterAssetStatusID As Controls.Grids.GridColumn
        Public Shared Property IsNotInStorage As Controls.Grids.GridColumn
        Public Shared Property IsRepatriation As Controls.Grids.GridColumn
        Public Shared Property LocationID As Controls.Grids.GridColumn
        Public Shared Property ManufacturerID As Controls.Grids.GridColumn
        Public Shared Property ModelGroupID As Controls.Grids.GridColumn
        Public Shared Property OwnerClientID As Controls.Grids.GridColumn
        Public Shared Property RepatAssetDecisionID As Controls.Grids.GridColumn
        Public Shared Property ReturnReasonID As Controls.Grids.GridColumn
        Public Shared Property SalesOrderID As Controls.Grids.GridColumn
        Public Shared Property SalesOrderLineID As Controls.Grids.GridColumn
        Public Shared Property ServiceContractID As Controls.Grids.GridColumn
        Public Shared Property StockLocationName As Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As Controls.Grids.GridColumn
        Public Shared Property WorkflowTypeID As Controls.Grids.GridColumn

        ''' <summary>
        ''' Visible columns are declared in the order New creates them: the left-pinned block first,
        ''' then the unpinned block, then the right-pinned block.
        ''' </summary>
        Public Shared Property ConsignmentClientName As GridColumn
        ''' <summary>
        ''' Each separator property sits among the visible columns at the point where New builds
        ''' that separator.
        ''' </summary>
        Public Shared Property PostSeparator134289 As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property ModelGroupName As GridColumn
        Public Shared Property AssetSerialNo As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property HandlingUnitStockLocationName As GridColumn
        Public Shared Property StockLocationFullName As GridColumn
        Public Shared Property PostSeparator103734 As GridColumn
        Public Shared Property AssetMatchTypeName As GridColumn
        Public Shared Property ServiceContractName As GridColumn
        Public Shared Property AssetStatusName As GridColumn
        Public Shared Property WorkFlowTypeName As GridColumn
        Public Shared Property ReturnReasonName As GridColumn
        Public Shared Property FailureCategoryName As GridColumn
        Public Shared Property RepatAssetDecisionName As GridColumn
        Public Shared Property WeighbridgeTicketName As GridColumn
        Public Shared Property PostSeparator103739 As GridColumn
        Public Shared Property ManufacturerName As GridColumn
        Public Shared Property BadgeClientName As GridColumn
        Public Shared Property LabelClientName As GridColumn
        Public Shared Property IsInStorage As GridColumn
        ''' <summary>
        ''' This is the one separator with a Pre prefix. It opens the right-pinned block rather than
        ''' closing a block as the Post separators do.
        ''' </summary>
        Public Shared Property PreSeparator103743 As GridColumn
        ''' <summary>
        ''' IsSelected is the only list-field column in the right-pinned block. The column next to
        ''' it is named by a literal string.
        ''' </summary>
        Public Shared Property IsSelected As GridColumn
        ''' <summary>
        ''' Declared last, this is the only column that holds a list of menu items, and it is built
        ''' from the two DropDownButtonMenuItem locals in New.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn
    End Structure
End Class

End Namespace
