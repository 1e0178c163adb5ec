' Builds the controls for a filterable list screen of uncaged assets: header labels, a collapsible
' filter panel with date, combo and text filters, an export button, and a grid whose column
' definitions sit in a shared structure. All of the work happens in the constructor, the class's
' only method. The remaining members are properties that hand the finished controls to whatever
' consumes this IFields implementation. The constructor fills every Grid_Columns property before
' the Grid is built from that structure's type. It then wraps the single grid tab in a TabStrip,
' whose key handlers use the stored configuration. The return reason filter and grid column are
' the only pieces that change with the application instance, and that is checked once, at
' construction.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.Fields
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Asset_MissingStockLocationID.List

''' <summary>
''' Exposes each control as a public read-write property. The constructor assigns every one of them,
''' and nothing else in the class reassigns them, so any replacement has to come from outside code.
''' Filter inputs are paired with a property of the same name plus _Label that holds their caption
''' label.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Screen Setup"

    ''' <summary>
    ''' Title shown in the header panel; its caption is the same text used for the grid tab and the
    ''' security group below.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label

    ''' <summary>
    ''' Gets a font and a yellow colour but no caption here, so its text has to be set elsewhere
    ''' before anything shows.
    ''' </summary>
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
    ''' The property initializer sets 4112 before the constructor body runs. Because the property is
    ''' nullable and settable, a caller can replace or clear it after construction.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4112

    Public Property Tabs As TabStrip

    ''' <summary>
    ''' Creates the controls in a fixed order: header labels, filter panel chrome, the grid tab, the
    ''' export button, fourteen filter inputs with their labels (two date pickers, eleven combo
    ''' boxes, one text box), then the grid columns, the Grid and finally the TabStrip. The columns
    ''' must be assigned before the Grid is constructed, because the Grid receives only
    ''' GetType(Grid_Columns) and not the column objects themselves.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        ' Stored first even though it is read only at the very end, when the TabStrip's key
        ' handlers are attached.
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Uncaged Assets"
        }

        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
        }

        ' The caption is built once from the current user's display name and role, with " - "
        ' between them. If the user changes later, the text stays as it was at construction.
        ' AutoSize is off so the TopRight alignment applies within the label's fixed bounds.
        HeaderPanelUserInfoLabel = New Label() With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        FilterPanelExpandedFilterLabel = New Label() With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White
        }

        ' Same caption and font as the expanded label, but drawn vertically, so it can sit in the
        ' narrow strip the panel shows while collapsed.
        FilterPanelCollapsedFilterLabel = New Label() With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }
        ' Every filter-panel button is given a height of 29, matching the export button created
        ' further down.
        Dim btnCollapse = New Button() With {.Caption = "<<"}
        btnCollapse.Height = 29

        FilterPanelCollapseButton = btnCollapse

        Dim btnExpand = New Button() With {.Caption = ">>"}
        btnExpand.Height = 29

        FilterPanelExpandButton = btnExpand

        Dim btnFilter = New Button() With {.Caption = "&Filter"}
        btnFilter.Height = 29

        FilterPanelFilterButton = btnFilter

        Dim btnClear = New Button() With {.Caption = "C&lear"}
        btnClear.Height = 29

        FilterPanelClearButton = btnClear

        ' FromArgb with three arguments takes red, green and blue with full opacity, so this
        ' yields a pale yellow that differs from the named Yellow on the subtitle.
        Filter_ValidationLabel = New Label With {
            .Caption = "",
            .Font = StyleHelper.GetFont(fontSize:=8, isBold:=True),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' The three panel labels are marked Editable at design level, like every filter input and
        ' filter label below. The header labels and the panel buttons get no design permission
        ' here.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable

        'Tabs

        GridTab = New Tab() With {.Name = "Grid", .Caption = "Uncaged Assets"}
        ' The tab, the export button and every visible data column share the "Uncaged Assets"
        ' security group, so access to all of them goes through that one group name.
        GridTab.ControlPermissions.SecurityGroup = "Uncaged Assets"

        'Filter Controls

        Dim btnExport = New Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport"}
        btnExport.Height = 29
        ' Set to False, unlike the grid's EditAssetButton column, which is created with
        ' isDataAction True.
        btnExport.IsDataAction = False

        ExportReportButton = btnExport
        ExportReportButton.ControlPermissions.SecurityGroup = "Uncaged Assets"

        ' The display format puts the day first. Both bound strings use the same number for day
        ' and month, so CDate's culture-dependent parsing order doesn't change their values.
        Dim dtpLastProcessedDateFrom = New DatePicker() With {.Name = "LastProcessedDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
        ' Marks the picker as a filter input. Its paired label below carries IsFilterLabel
        ' instead, and each filter input and label in this constructor follows the same pair of
        ' flags.
        dtpLastProcessedDateFrom.IsFilter = True
        dtpLastProcessedDateFrom.Height = 23

        ' The picker's Name string matches this property's name exactly. Every filter input keeps
        ' that match, so rename both together.
        LastProcessedDateFromFilterDatePicker = dtpLastProcessedDateFrom
        LastProcessedDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblLastProcessedDateFrom = New Label()
        lblLastProcessedDateFrom.IsFilterLabel = True
        lblLastProcessedDateFrom.ForeColor = Color.White
        lblLastProcessedDateFrom.Caption = "Last Processed Date From:"

        LastProcessedDateFromFilterDatePicker_Label = lblLastProcessedDateFrom
        LastProcessedDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ' Same configuration as the From picker; only the name and label caption differ.
        Dim dtpLastProcessedDateTo = New DatePicker() With {.Name = "LastProcessedDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
        dtpLastProcessedDateTo.IsFilter = True
        dtpLastProcessedDateTo.Height = 23

        LastProcessedDateToFilterDatePicker = dtpLastProcessedDateTo
        LastProcessedDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblLastProcessedDateTo = New Label()
        lblLastProcessedDateTo.IsFilterLabel = True
        lblLastProcessedDateTo.ForeColor = Color.White
        lblLastProcessedDateTo.Caption = "Last Processed Date To:"

        LastProcessedDateToFilterDatePicker_Label = lblLastProcessedDateTo
        LastProcessedDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ' From here on each combo box follows the same steps: create it with a Name equal to its
        ' property name, flag it IsFilter, set the height to 23, assign it, then mark it Editable.
        ' Only its label's caption varies.
        Dim cboLastProcessedByUID = New ComboBox() With {.Name = "LastProcessedByUIDFilterComboBox"}
        cboLastProcessedByUID.IsFilter = True
        cboLastProcessedByUID.Height = 23

        LastProcessedByUIDFilterComboBox = cboLastProcessedByUID
        LastProcessedByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblLastProcessedByUID = New Label()
        lblLastProcessedByUID.IsFilterLabel = True
        lblLastProcessedByUID.ForeColor = Color.White
        lblLastProcessedByUID.Caption = "Last Processed By:"

        LastProcessedByUIDFilterComboBox_Label = lblLastProcessedByUID
        LastProcessedByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim cboLocationID = New ComboBox() With {.Name = "LocationIDFilterComboBox"}
        cboLocationID.IsFilter = True
        cboLocationID.Height = 23

        LocationIDFilterComboBox = cboLocationID
        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblLocationID = New Label()
        lblLocationID.IsFilterLabel = True
        lblLocationID.ForeColor = Color.White
        lblLocationID.Caption = "Location:"

        LocationIDFilterComboBox_Label = lblLocationID
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim cboAssetTypeID = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox"}
        cboAssetTypeID.IsFilter = True
        cboAssetTypeID.Height = 23

        AssetTypeIDFilterComboBox = cboAssetTypeID
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblAssetTypeID = New Label()
        lblAssetTypeID.IsFilterLabel = True
        lblAssetTypeID.ForeColor = Color.White
        lblAssetTypeID.Caption = "Asset Type:"

        AssetTypeIDFilterComboBox_Label = lblAssetTypeID
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim cboAssetModelID = New ComboBox() With {.Name = "AssetModelIDFilterComboBox"}
        cboAssetModelID.IsFilter = True
        cboAssetModelID.Height = 23

        AssetModelIDFilterComboBox = cboAssetModelID
        AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblAssetModelID = New Label()
        lblAssetModelID.IsFilterLabel = True
        lblAssetModelID.ForeColor = Color.White
        lblAssetModelID.Caption = "Model:"

        AssetModelIDFilterComboBox_Label = lblAssetModelID
        AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim cboConsignmentClientID = New ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox"}
        cboConsignmentClientID.IsFilter = True
        cboConsignmentClientID.Height = 23

        ConsignmentClientIDFilterComboBox = cboConsignmentClientID
        ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblConsignmentClientID = New Label()
        lblConsignmentClientID.IsFilterLabel = True
        lblConsignmentClientID.ForeColor = Color.White
        lblConsignmentClientID.Caption = "Consignment Client:"

        ConsignmentClientIDFilterComboBox_Label = lblConsignmentClientID
        ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim cboOwnerClientID = New ComboBox() With {.Name = "OwnerClientIDFilterComboBox"}
        cboOwnerClientID.IsFilter = True
        cboOwnerClientID.Height = 23

        OwnerClientIDFilterComboBox = cboOwnerClientID
        OwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblOwnerClientID = New Label()
        lblOwnerClientID.IsFilterLabel = True
        lblOwnerClientID.ForeColor = Color.White
        lblOwnerClientID.Caption = "Owner:"

        OwnerClientIDFilterComboBox_Label = lblOwnerClientID
        OwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim cboServiceContractID = New ComboBox() With {.Name = "ServiceContractIDFilterComboBox"}
        cboServiceContractID.IsFilter = True
        cboServiceContractID.Height = 23

        ServiceContractIDFilterComboBox = cboServiceContractID
        ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblServiceContractID = New Label()
        lblServiceContractID.IsFilterLabel = True
        lblServiceContractID.ForeColor = Color.White
        lblServiceContractID.Caption = "Service Contract:"

        ServiceContractIDFilterComboBox_Label = lblServiceContractID
        ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim cboWorkflowTypeID = New ComboBox() With {.Name = "WorkflowTypeIDFilterComboBox"}
        cboWorkflowTypeID.IsFilter = True
        cboWorkflowTypeID.Height = 23

        WorkflowTypeIDFilterComboBox = cboWorkflowTypeID
        WorkflowTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblWorkflowTypeID = New Label()
        lblWorkflowTypeID.IsFilterLabel = True
        lblWorkflowTypeID.ForeColor = Color.White
        lblWorkflowTypeID.Caption = "Workflow:"

        WorkflowTypeIDFilterComboBox_Label = lblWorkflowTypeID
        WorkflowTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim cboModelGroupID = New ComboBox() With {.Name = "ModelGroupIDFilterComboBox"}
        cboModelGroupID.IsFilter = True
        cboModelGroupID.Height = 23

        ModelGroupIDFilterComboBox = cboModelGroupID
        ModelGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblModelGroupID = New Label()
        lblModelGroupID.IsFilterLabel = True
        lblModelGroupID.ForeColor = Color.White
        lblModelGroupID.Caption = "Model Group:"

        ModelGroupIDFilterComboBox_Label = lblModelGroupID
        ModelGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ' The property, control name and grid column all carry the Filter prefix. By contrast, the
        ' visible column for the status text is AssetStatusName.
        Dim cboFilterAssetStatusID = New ComboBox() With {.Name = "FilterAssetStatusIDFilterComboBox"}
        cboFilterAssetStatusID.IsFilter = True
        cboFilterAssetStatusID.Height = 23

        FilterAssetStatusIDFilterComboBox = cboFilterAssetStatusID
        FilterAssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblFilterAssetStatusID = New Label()
        lblFilterAssetStatusID.IsFilterLabel = True
        lblFilterAssetStatusID.ForeColor = Color.White
        lblFilterAssetStatusID.Caption = "Asset Status:"

        FilterAssetStatusIDFilterComboBox_Label = lblFilterAssetStatusID
        FilterAssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim cboReturnReasonID = New ComboBox() With {.Name = "ReturnReasonIDFilterComboBox"}
        cboReturnReasonID.IsFilter = True
        cboReturnReasonID.Height = 23

        ReturnReasonIDFilterComboBox = cboReturnReasonID
        ReturnReasonIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ' On the secondary instance this filter is made read-only through the app-instance
        ' permission. Its design permission stays Editable and its label is left unchanged.
        ' Because the check runs only here, changing APSV.AppInstance after construction has no
        ' effect on this control.
        If APSV.AppInstance = DBAppInstance.Secondary Then
            ReturnReasonIDFilterComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.[ReadOnly]
        End If

        Dim lblReturnReasonID = New Label()
        lblReturnReasonID.IsFilterLabel = True
        lblReturnReasonID.ForeColor = Color.White
        lblReturnReasonID.Caption = "Return Reason:"

        ReturnReasonIDFilterComboBox_Label = lblReturnReasonID
        ReturnReasonIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ' The one free-text filter; it uses a NonMaskedTextBox, while every other filter input is
        ' a picker or a combo box.
        Dim txtAssetSerialNo = New NonMaskedTextBox() With {.Name = "AssetSerialNoFilterTextBox"}
        txtAssetSerialNo.IsFilter = True
        txtAssetSerialNo.Height = 23

        AssetSerialNoFilterTextBox = txtAssetSerialNo
        AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

        Dim lblAssetSerialNo = New Label()
        lblAssetSerialNo.IsFilterLabel = True
        lblAssetSerialNo.ForeColor = Color.White
        lblAssetSerialNo.Caption = "Serial No:"

        AssetSerialNoFilterTextBox_Label = lblAssetSerialNo
        AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        'Grid

        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, permissionType:=PermissionType.Hidden)

        ' This and the other COLUMN_ state columns around it are hidden String columns named by
        ' literal strings, not by the constants that name the data columns.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, permissionType:=PermissionType.Hidden)

        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, permissionType:=PermissionType.Hidden)

        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, permissionType:=PermissionType.Hidden)

        ' Positional arguments put 21 in the fourth slot and pin this column to the left. It is
        ' still Hidden, so the pinning matters only if its permission is changed later.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, , 21, PinnedColumnPosition.Left, PermissionType.Hidden)

        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, permissionType:=PermissionType.Hidden)

        ' The data-column names come from constants imported from the Asset_MissingStockLocationID
        ' Fields silo namespace. ASSETID is also passed to the Grid constructor below, so this
        ' hidden column must keep that name.
        Grid_Columns.AssetID = New GridColumn(ASSETID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.AssetModelID = New GridColumn(ASSETMODELID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.AssetTypeID = New GridColumn(ASSETTYPEID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.ConsignmentClientID = New GridColumn(CONSIGNMENTCLIENTID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.FilterAssetStatusID = New GridColumn(FILTERASSETSTATUSID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.LastProcessedByUID = New GridColumn(LASTPROCESSEDBYUID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        ' Each ID column is an Integer column hidden from view. The matching Name columns further
        ' down are the visible String counterparts of several of them.
        Grid_Columns.LocationID = New GridColumn(LOCATIONID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.ModelGroupID = New GridColumn(MODELGROUPID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.OwnerClientID = New GridColumn(OWNERCLIENTID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.ReturnReasonID = New GridColumn(RETURNREASONID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.SalesOrderLineID = New GridColumn(SALESORDERLINEID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.ServiceContractID = New GridColumn(SERVICECONTRACTID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.TrafficLightID = New GridColumn(TRAFFICLIGHTID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        Grid_Columns.WorkflowTypeID = New GridColumn(WORKFLOWTYPEID, ColumnType.Integer, permissionType:=PermissionType.Hidden)

        ' Visible columns pass the header text third and a number in the eleventh position: 25
        ' here, 50 for most names, 40 and 20 for two others. These are positional, so inserting an
        ' argument shifts every later value.
        Grid_Columns.AssetSerialNo = New GridColumn(ASSETSERIALNO, ColumnType.String, "Serial No", , , , , , , , 25, securityGroup:="Uncaged Assets")

        ' Separator columns take 5 in the fourth position. Each one is named with a Pre or Post
        ' prefix plus a number, and that name is the literal passed as the column's Name.
        Grid_Columns.PostSeparator104010 = New GridColumn("PostSeparator104010", ColumnType.Separator, , 5)

        Grid_Columns.LocationName = New GridColumn(LOCATIONNAME, ColumnType.String, "Location", , , , , , , , 50, securityGroup:="Uncaged Assets")

        ' vbCrLf splits the header text over two lines. The same is done for Check In Status,
        ' Consignment Client, Receipt Ref No and Model Group.
        Grid_Columns.ServiceContractName = New GridColumn(SERVICECONTRACTNAME, ColumnType.String, "Service" & vbCrLf & "Contract", , , , , , , , 50, securityGroup:="Uncaged Assets")

        Grid_Columns.AssetMatchTypeName = New GridColumn(ASSETMATCHTYPENAME, ColumnType.String, "Check In" & vbCrLf & "Status", , , , , , , , 40, securityGroup:="Uncaged Assets")

        Grid_Columns.AssetStatusName = New GridColumn(ASSETSTATUSNAME, ColumnType.String, "Asset Status", , , , , , , , 50, securityGroup:="Uncaged Assets")

        Grid_Columns.WorkflowTypeName = New GridColumn(WORKFLOWTYPENAME, ColumnType.String, "Workflow", , , , , , , , 25, securityGroup:="Uncaged Assets")

        Grid_Columns.ReturnReasonName = New GridColumn(RETURNREASONNAME, ColumnType.String, "Return Reason", , , , , , , , 25, securityGroup:="Uncaged Assets")

        ' On the secondary instance the return reason text column is hidden, in step with the
        ' read-only return reason filter set earlier in the constructor.
        If APSV.AppInstance = DBAppInstance.Secondary Then
            Grid_Columns.ReturnReasonName.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
        End If

        Grid_Columns.PreSeparator104014 = New GridColumn("PreSeparator104014", ColumnType.Separator, , 5)

        Grid_Columns.ConsignmentClientName = New GridColumn(CONSIGNMENTCLIENTNAME, ColumnType.String, "Consignment" & vbCrLf & "Client", , , , , , , , 50, securityGroup:="Uncaged Assets")

        Grid_Columns.WeighbridgeTicketName = New GridColumn(WEIGHBRIDGETICKETNAME, ColumnType.String, "Receipt" & vbCrLf & "Ref No", , , , , , , , 20, securityGroup:="Uncaged Assets")

        ' Passes the width 90 and centre alignment by name, and uses the same "dd MMM yyyy"
        ' pattern for display and export so both show the same text.
        Grid_Columns.CompositeDeliveryDate = New GridColumn(COMPOSITEDELIVERYDATE, ColumnType.String, "Arrival Date", 90, securityGroup:="Uncaged Assets", alignment:=ContentAlignment.MiddleCenter, formatString:="dd MMM yyyy", exportFormatString:="dd MMM yyyy")

        Grid_Columns.PostSeparator104214 = New GridColumn("PostSeparator104214", ColumnType.Separator, , 5)

        Grid_Columns.OwnerClientName = New GridColumn(OWNERCLIENTNAME, ColumnType.String, "Owner", , , , , , , , 50, securityGroup:="Uncaged Assets")

        Grid_Columns.AssetTypeName = New GridColumn(ASSETTYPENAME, ColumnType.String, "Asset Type", , , , , , , , 25, securityGroup:="Uncaged Assets")

        Grid_Columns.AssetModelName = New GridColumn(ASSETMODELNAME, ColumnType.String, "Model", , , , , , , , 50, securityGroup:="Uncaged Assets")

        Grid_Columns.ModelGroupName = New GridColumn(MODELGROUPNAME, ColumnType.String, "Model" & vbCrLf & "Group", , , , , , , , 50, securityGroup:="Uncaged Assets")

        Grid_Columns.ManufacturerName = New GridColumn(MANUFACTURERNAME, ColumnType.String, "Manufacturer", , , , , , , , 50, securityGroup:="Uncaged Assets")

        Grid_Columns.BadgeClientName = New GridColumn(BADGECLIENTNAME, ColumnType.String, "Badge", , , , , , , , 50, securityGroup:="Uncaged Assets")

        Grid_Columns.LabelClientName = New GridColumn(LABELCLIENTNAME, ColumnType.String, "Label", , , , , , , , 50, securityGroup:="Uncaged Assets")

        ' Pinned right together with the columns after it, so the gap stays next to that block
        ' when the unpinned columns scroll.
        Grid_Columns.PreSeparator104033 = New GridColumn("PreSeparator104033", ColumnType.Separator, , 5, PinnedColumnPosition.Right)

        ' Only the combined text is visible. The initials and date-time columns that follow are
        ' loaded but hidden.
        Grid_Columns.LastProcessedText = New GridColumn(LASTPROCESSEDTEXT, ColumnType.String, "Last Processed", , PinnedColumnPosition.Right, , , , , , 25, securityGroup:="Uncaged Assets")

        Grid_Columns.LastProcessedUserInitials = New GridColumn(LASTPROCESSEDUSERINITIALS, ColumnType.String, permissionType:=PermissionType.Hidden)

        Grid_Columns.LastProcessedDateTime = New GridColumn(LASTPROCESSEDDATETIME, ColumnType.String, permissionType:=PermissionType.Hidden)

        ' This button column and the next one use the "Assets" security group instead of "Uncaged
        ' Assets", so their availability is controlled separately from the rest of the screen.
        ' Both are pinned right and marked Editable.
        Grid_Columns.EditSalesOrderLine_StockLayerStockLocationIDButton = New GridColumn("GRID_EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON", ColumnType.Button, "Move To Stock Cage >>", 154, PinnedColumnPosition.Right, PermissionType.Editable, securityGroup:="Assets")

        ' Its width of 29 matches the height given to the panel buttons. This is the only column
        ' created with isDataAction True.
        Grid_Columns.EditAssetButton = New GridColumn("GRID_EDITASSETBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Editable, isDataAction:=True, securityGroup:="Assets")

        ' Builds the grid from the Grid_Columns type with ASSETID as the key column, Editable
        ' permission and the "Uncaged Assets" security group. The remaining Boolean and Nothing
        ' arguments are positional, so keep their order when editing.
        Grid = New Grid("Grid", GetType(Grid_Columns), ASSETID, PermissionType.Editable, False, False, True, False, False, False, "Uncaged Assets", False, Nothing, Nothing, Nothing, False, False)

        ' The second argument is the same string as GridTab's Name. Renaming the tab means
        ' changing both.
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        ' The last step of the constructor, and the only use of _cfg. It needs the tab list
        ' already in place, which is why it comes after the TabStrip is created.
        Tabs.UseCustomKeyHandlers(_cfg)


    End Sub

#End Region

#Region "Tabs"


    ''' <summary>
    ''' Set once in the constructor. It is also the only tab placed in the TabStrip.
    ''' </summary>
    Property GridTab As Tab

#End Region

#Region "Filter Controls"

    ''' <summary>
    ''' Created with its own Name, which differs from this property's name, unlike the filter
    ''' inputs.
    ''' </summary>
    Property ExportReportButton As Button

    ''' <summary>
    ''' The filter inputs and labels below appear in the same order they are created in the
    ''' constructor.
    ''' </summary>
    Property LastProcessedDateFromFilterDatePicker As DatePicker

    Property LastProcessedDateFromFilterDatePicker_Label As Label

    Property LastProcessedDateToFilterDatePicker As DatePicker

    Property LastProcessedDateToFilterDatePicker_Label As Label

    Property LastProcessedByUIDFilterComboBox As ComboBox

    Property LastProcessedByUIDFilterComboBox_Label As Label

    Property LocationIDFilterComboBox As ComboBox

    Property LocationIDFilterComboBox_Label As Label

    Property AssetTypeIDFilterComboBox As ComboBox

    Property AssetTypeIDFilterComboBox_Label As Label

    Property AssetModelIDFilterComboBox As ComboBox

    Property AssetModelIDFilterComboBox_Label As Label

    Property ConsignmentClientIDFilterComboBox As ComboBox

    Property ConsignmentClientIDFilterComboBox_Label As Label

    Property OwnerClientIDFilterComboBox As ComboBox

    Property OwnerClientIDFilterComboBox_Label As Label

    Property ServiceContractIDFilterComboBox As ComboBox

    Property ServiceContractIDFilterComboBox_Label As Label

    Property WorkflowTypeIDFilterComboBox As ComboBox

    Property WorkflowTypeIDFilterComboBox_Label As Label

    Property ModelGroupIDFilterComboBox As ComboBox

    Property ModelGroupIDFilterComboBox_Label As Label

    Property FilterAssetStatusIDFilterComboBox As ComboBox

    Property FilterAssetStatusIDFilterComboBox_Label As Label

    Property ReturnReasonIDFilterComboBox As ComboBox

    Property ReturnReasonIDFilterComboBox_Label As Label

    ''' <summary>
    ''' A NonMaskedTextBox, where the other filter inputs in this region are date pickers or combo
    ''' boxes.
    ''' </summary>
    Property AssetSerialNoFilterTextBox As NonMaskedTextBox

    Property AssetSerialNoFilterTextBox_Label As Label


#End Region

#Region "Grid"

    ''' <summary>
    ''' Holds only Shared properties, so the structure carries no per-instance data. Every Fields
    ''' instance shares the same column objects, and each new constructor call reassigns all of
    ''' them. The properties are declared in the same order the constructor assigns them, which
    ''' makes the two lists easy to match.
    ''' </summary>
    Friend Structure Grid_Columns

        Public Shared Property COLUMN_ISVALID As GridColumn

        Public Shared Property COLUMN_HASCHANGED As GridColumn

        Public Shared Property COLUMN_ISDELETED As GridColumn

        Public Shared Property COLUMN_ERRORFLAG As GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As GridColumn

        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property AssetID As GridColumn

        Public Shared Property AssetModelID As GridColumn

        Public Shared Property AssetTypeID As GridColumn

        Public Shared Property ConsignmentClientID As GridColumn

        Public Shared Property FilterAssetStatusID As GridColumn

        Public Shared Property LastProcessedByUID As GridColumn

        Public Shared Property LocationID As GridColumn

        Public Shared Property ModelGroupID As GridColumn

        Public Shared Property OwnerClientID As GridColumn

        Public Shared Property ReturnReasonID As GridColumn

        Public Shared Property SalesOrderLineID As GridColumn

        Public Shared Property ServiceContractID As GridColumn

        Public Shared Property TrafficLightID As GridColumn

        Public Shared Property WorkflowTypeID As GridColumn

        Public Shared Property AssetSerialNo As GridColumn

        Public Shared Property PostSeparator104010 As GridColumn

        Public Shared Property LocationName As GridColumn

        Public Shared Property ServiceContractName As GridColumn

        Public Shared Property AssetMatchTypeName As GridColumn

        Public Shared Property AssetStatusName As GridColumn

        Public Shared Property WorkflowTypeName As GridColumn

        Public Shared Property ReturnReasonName As GridColumn

        Public Shared Property PreSeparator104014 As GridColumn

        Public Shared Property ConsignmentClientName As GridColumn

        Public Shared Property WeighbridgeTicketName As GridColumn

        Public Shared Property CompositeDeliveryDate As GridColumn

        Public Shared Property PostSeparator104214 As GridColumn

        Public Shared Property OwnerClientName As GridColumn

        Public Shared Property AssetTypeName As GridColumn

        Public Shared Property AssetModelName As GridColumn

        Public Shared Property ModelGroupName As GridColumn

        Public Shared Property ManufacturerName As GridColumn

        Public Shared Property BadgeClientName As GridColumn

        Public Shared Property LabelClientName As GridColumn

        Public Shared Property PreSeparator104033 As GridColumn

        Public Shared Property LastProcessedText As GridColumn

        Public Shared Property LastProcessedUserInitials As GridColumn

        Public Shared Property LastProcessedDateTime As GridColumn

        ''' <summary>
        ''' Pinned to the right and set to a width of 154, enough room for the longer caption "Move
        ''' To Stock Cage &gt;&gt;".
        ''' </summary>
        Public Shared Property EditSalesOrderLine_StockLayerStockLocationIDButton As GridColumn

        Public Shared Property EditAssetButton As GridColumn

    End Structure

    ''' <summary>
    ''' Assigned only after every Grid_Columns property is set. It is keyed on the AssetID column's
    ''' name.
    ''' </summary>
    Public Property Grid As Grid

#End Region

    ''' <summary>
    ''' ReadOnly, so it can only be assigned in the constructor. It is kept for the TabStrip's
    ''' custom key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

End Class

End Namespace
