' Builds every control for a destruction-approval list screen and exposes each one as a property
' through IFields, so other code can lay them out and attach behaviour without creating controls
' itself. The constructor is the only logic: it makes the header and filter-panel widgets, the
' main tab and its action buttons, and each filter input with its label. It then fills the shared
' Grid_Columns definitions, builds the Grid from that type, and finally wraps the single tab in a
' TabStrip. Because the column definitions are Shared, each new instance overwrites the same
' static set, so all instances see the most recently built columns.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common

Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common.Helpers
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition


Namespace SalesOrderLine_BatchDestructionApproval.Details

  ''' <summary>
  ''' Holds the screen's controls as public settable properties, all created in the constructor;
  ''' callers may replace any of them afterwards. Access is set per control: action controls get a
  ''' SecurityGroup, and filter controls get a DesignPermissionType.
  ''' </summary>
  Public Class Fields

    Implements IFields

    ''' <summary>
    ''' Kept only to pass to Tabs.UseCustomKeyHandlers at the end of the constructor; it is assigned
    ''' once and never replaced because it is ReadOnly.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Header and filter-panel widgets are all created in the constructor, so they are non-Nothing
    ''' after construction unless a caller reassigns them.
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
    ''' Nullable and initialised inline, so every instance starts with this fixed value before the
    ''' constructor body runs; callers can overwrite it or set it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5449

    Public Property Tabs As TabStrip

    Public Property MainTab As Tab
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    ''' <summary>
    ''' These four buttons sit alongside Save and Cancel on the main tab. Their SecurityGroup values
    ''' decide who can use them: one uses "Batch Asset Destruction" and the other three use
    ''' "Destruction Approval".
    ''' </summary>
    Public Property ViewSalesOrderLine_BatchDestructionButton As Button
    Public Property EditExcelImport_DestructionApprovalButton As Button
    Public Property EditDestructionApprovalImportButton As Button
    Public Property Main_AddSalesOrderLine_BatchDestructionApprovalButton As Button


    ''' <summary>
    ''' Each filter is a control plus a matching _Label property. The Name given to each control in
    ''' the constructor repeats the property name, and each filter has a Grid_Columns column with
    ''' the same stem, such as LocationID.
    ''' </summary>
    Public Property ConsignmentClientIDFilterComboBox As ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As Label

    Public Property AssetTypeIDFilterComboBox As ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Label

    Public Property DestructionApprovedDateFilterDatePicker As DatePicker
    Public Property DestructionApprovedDateFilterDatePicker_Label As Label

    Public Property LocationIDFilterComboBox As ComboBox
    Public Property LocationIDFilterComboBox_Label As Label

    Public Property HandlingUnitStockLocationNameFilterTextBox As NonMaskedTextBox
    Public Property HandlingUnitStockLocationNameFilterTextBox_Label As Label

    Public Property StockCageStockLocationNameFilterTextBox As NonMaskedTextBox
    Public Property StockCageStockLocationNameFilterTextBox_Label As Label

    ''' <summary>
    ''' Unlike the other filters, the order filter is a read-only text box paired with a "&gt;&gt;"
    ''' button and a separate nullable SalesOrderID. None of them is linked to the others in this
    ''' file.
    ''' </summary>
    Public Property SalesOrderIDFilterSelector As NonMaskedTextBox
    Public Property SalesOrderID As Integer?
    Public Property SalesOrderIDFilterSelector_Button As Button
    Public Property SalesOrderIDFilterSelector_Label As Label

    Public Property OriginatorClientIDFilterComboBox As ComboBox
    Public Property OriginatorClientIDFilterComboBox_Label As Label

    Public Property FilterAssetMatchTypeIDFilterComboBox As ComboBox
    Public Property FilterAssetMatchTypeIDFilterComboBox_Label As Label

    Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
    Public Property AssetSerialNoFilterTextBox_Label As Label

    Public Property AssetStatusIDFilterComboBox As ComboBox
    Public Property AssetStatusIDFilterComboBox_Label As Label

    Public Property CompositeOwnerClientIDFilterComboBox As ComboBox
    Public Property CompositeOwnerClientIDFilterComboBox_Label As Label

    Public Property AssetModelIDFilterComboBox As ComboBox
    Public Property AssetModelIDFilterComboBox_Label As Label

    Public Property ManufacturerIDFilterComboBox As ComboBox
    Public Property ManufacturerIDFilterComboBox_Label As Label

    Public Property ServiceContractIDFilterComboBox As ComboBox
    Public Property ServiceContractIDFilterComboBox_Label As Label

    Public Property CriticalFailureCategoryIDFilterComboBox As ComboBox
    Public Property CriticalFailureCategoryIDFilterComboBox_Label As Label

    ''' <summary>
    ''' Three-valued nullables: Nothing is a distinct state from False or zero, so code reading them
    ''' must handle the unset case separately. Nothing in this file assigns them after
    ''' initialisation.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property HasDestructionApprovalImport As Boolean? = Nothing
    Public Property HasNoDestructionApprovalImport As Boolean? = Nothing

    ''' <summary>
    ''' Created in the constructor only after every Grid_Columns property has been filled, because
    ''' the Grid is given the structure's type rather than the column objects.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' Runs strictly top to bottom. The header, filter-panel, tab and button controls come first,
    ''' then the filter inputs, then the static column definitions, then the Grid that takes the
    ''' Grid_Columns type, and last the TabStrip built from MainTab. Moving the Grid construction
    ''' above the column assignments would hand it a type whose shared properties are still Nothing,
    ''' or left over from an earlier instance.
    ''' </summary>
    Public Sub New(configuration As Configuration)

      _cfg = configuration

      ' The title caption is fixed here, while the subtitle label below is given only font and
      ' colour, so its text must be set elsewhere before it shows anything.
      HeaderPanelTitleLabel = New Label() With {
        .Font = StyleHelper.GetFont(14),
        .ForeColor = Color.White,
        .Caption = "Destruction Approval"
      }

      HeaderPanelSubTitleLabel = New Label() With {
        .Font = StyleHelper.GetFont(12),
        .ForeColor = Color.Yellow
      }

      ' The caption joins the current user's display name and role with " - " once, at
      ' construction, so a later change to the current user does not update this label. AutoSize
      ' is off so the label keeps a given width and the text can sit in the top-right corner.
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

      ' The collapsed label repeats the expanded label's caption but uses vertical text
      ' orientation. This suits a narrow collapsed panel, so the pair is meant to be shown one at
      ' a time.
      FilterPanelCollapsedFilterLabel = New Label() With {
        .Caption = "Filters",
        .Font = StyleHelper.GetFont(14),
        .ForeColor = Color.White,
        .TextOrientation = Orientation.Vertical
      }

      ' The "<<" and ">>" buttons share the 29-pixel height used by the other panel and main-tab
      ' buttons. The Approve All button is the one exception at 23.
      FilterPanelCollapseButton = New Button() With {
        .Caption = "<<",
        .Height = 29
      }

      FilterPanelExpandButton = New Button() With {
        .Caption = ">>",
        .Height = 29
      }

      ' The ampersands mark access-key letters: F for Filter, L for Clear, C for Cancel, S for
      ' Save, D, N and P for the view and import buttons, and A for Approve All. Each letter is
      ' different, so a new caption on this screen must avoid reusing any of them.
      FilterPanelFilterButton = New Button() With {
        .Caption = "&Filter",
        .Height = 29
      }

      FilterPanelClearButton = New Button() With {
        .Caption = "C&lear",
        .Height = 29
      }

      ' Starts with an empty caption and a bold 8-point font, ready for validation text to be
      ' written into it when filter checks fail.
      Filter_ValidationLabel = New Label() With {
        .Caption = "",
        .Font = StyleHelper.GetFont(8, True),
        .ForeColor = Color.FromArgb(255, 247, 91)
      }
      ' These three panel labels get DesignPermissionType None, the same as the filter controls
      ' below, while the header labels are left with whatever ControlPermissions defaults to.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

      ' The tab Name "Main" is the same string passed as the TabStrip's second argument. If one is
      ' renamed, the other has to change with it for the two to stay matched.
      MainTab = New Tab() With {.Name = "Main", .Caption = "Destruction Approval"}
      MainTab.ControlPermissions.SecurityGroup = "Destruction Approval"

      ' Cancel has a Name but no IsDataAction, and Save is flagged IsDataAction and tied to the
      ' "Destruction Approval" group. Both have DefaultTabStop off, so keyboard tabbing through
      ' the filters and grid does not stop on them by default.
      MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
      MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "Destruction Approval"

      ' This is the one button whose security group is "Batch Asset Destruction" instead of
      ' "Destruction Approval", so access to it is granted separately from the rest of the screen.
      ViewSalesOrderLine_BatchDestructionButton = New Button() With {.Caption = "Batch Asset &Destruction >>", .Name = "ViewSalesOrderLine_BatchDestruction", .Height = 29, .IsDataAction = False}
      ViewSalesOrderLine_BatchDestructionButton.ControlPermissions.SecurityGroup = "Batch Asset Destruction"
      ' The import and Approve All buttons are flagged IsDataAction, like Save, while the two ">>"
      ' view buttons are not. This follows the split between buttons that change data and buttons
      ' that only navigate.
      EditExcelImport_DestructionApprovalButton = New Button() With {.Caption = "Import Destructio&n Approval File", .Name = "EditExcelImport_DestructionApproval", .Height = 29, .IsDataAction = True}
      EditExcelImport_DestructionApprovalButton.ControlPermissions.SecurityGroup = "Destruction Approval"
      EditDestructionApprovalImportButton = New Button() With {.Caption = "View Destruction A&pproval Import >>", .Name = "EditDestructionApprovalImport", .Height = 29, .IsDataAction = False}
      EditDestructionApprovalImportButton.ControlPermissions.SecurityGroup = "Destruction Approval"
      ' Its Name drops the "Main_" prefix that the property carries, so code that finds it by name
      ' must use "AddSalesOrderLine_BatchDestructionApproval".
      Main_AddSalesOrderLine_BatchDestructionApprovalButton = New Button() With {.Caption = "&Approve All for Destruction", .Name = "AddSalesOrderLine_BatchDestructionApproval", .Height = 23, .IsDataAction = True}
      Main_AddSalesOrderLine_BatchDestructionApprovalButton.ControlPermissions.SecurityGroup = "Destruction Approval"

      ' Consignment client, asset type and approved date are the only filters marked IsRequired.
      ' Their label captions end in "*" to show that, while the optional filters' labels do not.
      ConsignmentClientIDFilterComboBox = New ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
      ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      ConsignmentClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client: *"}
      ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      AssetTypeIDFilterComboBox = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
      AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      AssetTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type: *"}
      AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      ' The picker is bounded by fixed MinValue and MaxValue. It also shows dates day-first
      ' through "dd/MM/yyyy", unlike the grid's "dd MMM yyyy" date column.
      DestructionApprovedDateFilterDatePicker = New DatePicker() With {.Name = "DestructionApprovedDateFilterDatePicker", .IsRequired = True, .MinValue = #1/1/1900#, .MaxValue = #1/1/2050#, .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy"}
      DestructionApprovedDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None
      DestructionApprovedDateFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Destruction Approved Date: *"}
      DestructionApprovedDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      ' From here on, filters are created without IsRequired, which leaves them optional. Each
      ' still gets DesignPermissionType None for both control and label.
      LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
      LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      LocationIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location:"}
      LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      HandlingUnitStockLocationNameFilterTextBox = New NonMaskedTextBox() With {.Name = "HandlingUnitStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
      HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
      ' This is the only filter whose access depends on the running application instance: under
      ' DRGUSystem its AppInstancePermissionType becomes ReadOnly. That setting is separate from
      ' the DesignPermissionType None set just above.
      If Helpers.APSV.AppInstance = DBAppInstance.DRGUSystem Then HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.AppInstancePermissionType = PermissionType.ReadOnly

      HandlingUnitStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Handling Unit:"}
      HandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      StockCageStockLocationNameFilterTextBox = New NonMaskedTextBox() With {.Name = "StockCageStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
      StockCageStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

      StockCageStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Cage Ref:"}
      StockCageStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      ' The text box and its label get DesignPermissionType ReadOnly, not None like every other
      ' filter. This makes the order filter display-only through this control.
      SalesOrderIDFilterSelector = New NonMaskedTextBox() With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
      SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      SalesOrderIDFilterSelector_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
      SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

      ' The selector button is created with only a caption. It sets no Name, Height or
      ' permissions, unlike every other button in this constructor.
      SalesOrderIDFilterSelector_Button = New Button() With {.Caption = ">>"}

      OriginatorClientIDFilterComboBox = New ComboBox() With {.Name = "OriginatorClientIDFilterComboBox", .IsFilter = True, .Height = 23}
      OriginatorClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      OriginatorClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Originator:"}
      OriginatorClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      FilterAssetMatchTypeIDFilterComboBox = New ComboBox() With {.Name = "FilterAssetMatchTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
      FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      FilterAssetMatchTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Check In Status:"}
      FilterAssetMatchTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      AssetSerialNoFilterTextBox = New NonMaskedTextBox() With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
      AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
      AssetSerialNoFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
      AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      AssetStatusIDFilterComboBox = New ComboBox() With {.Name = "AssetStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
      AssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      AssetStatusIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Status:"}
      AssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      CompositeOwnerClientIDFilterComboBox = New ComboBox() With {.Name = "CompositeOwnerClientIDFilterComboBox", .IsFilter = True, .Height = 23}
      CompositeOwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      ' The caption "Owner (or Suggested)" is the same text used as the header of the
      ' CompositeOwnerClientName grid column.
      CompositeOwnerClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Owner (or Suggested):"}
      CompositeOwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      AssetModelIDFilterComboBox = New ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
      AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      AssetModelIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
      AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      ManufacturerIDFilterComboBox = New ComboBox() With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}
      ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      ManufacturerIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Manufacturer:"}
      ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      ServiceContractIDFilterComboBox = New ComboBox() With {.Name = "ServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}
      ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      ServiceContractIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Contract:"}
      ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      CriticalFailureCategoryIDFilterComboBox = New ComboBox() With {.Name = "CriticalFailureCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
      CriticalFailureCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
      CriticalFailureCategoryIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Critical Failure Category:"}
      CriticalFailureCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

      ' These six housekeeping columns are named by string literals, not list field constants.
      ' Each is a Hidden, unpinned label column, except COLUMN_ERRORBUTTON below.
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Label, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Label, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Label, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Label, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The error-button column is the only housekeeping column pinned to the left and the only
      ' one given a value in the fourth argument (21). Like the others, it stays Hidden.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Label, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Label, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' These seventeen hidden columns carry IDs and keys that have no visible column. Every
      ' filter built above has a column with the same stem here or among the visible columns, and
      ' SalesOrderLineID is also the key field passed to the Grid.
      Grid_Columns.AssetID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ASSETID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AssetModelID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ASSETMODELID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AssetStatusID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ASSETSTATUSID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ASSETTYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.CompositeOwnerClientID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.COMPOSITEOWNERCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.CONSIGNMENTCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.CriticalFailureCategoryID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.CRITICALFAILURECATEGORYID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' DestructionApprovedDate is hidden like its neighbours but typed as Label, not Number,
      ' because it is the only non-ID value in this block apart from StockCageStockLocationName.
      Grid_Columns.DestructionApprovedDate = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.DESTRUCTIONAPPROVEDDATE, ColumnType.Label, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.FilterAssetMatchTypeID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.FILTERASSETMATCHTYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.LocationID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.LOCATIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ManufacturerID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.MANUFACTURERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.OriginatorClientID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ORIGINATORCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.SALESORDERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.SALESORDERLINEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ServiceContractID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.SERVICECONTRACTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The stock cage name stays hidden, and the visible column StockLayerStockLocationFullName
      ' stands in for it on screen, so the Stock Cage Ref filter and the displayed text come from
      ' different fields.
      Grid_Columns.StockCageStockLocationName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.Label, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.TrafficLightID = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Serial number, handling unit and stock-cage-with-layer are pinned left, so they stay in
      ' view when scrolling sideways. vbCrLf in a caption breaks the header onto two lines, for
      ' example "Handling" over "Unit".
      Grid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ASSETSERIALNO, ColumnType.Label, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.HandlingUnitStockLocationName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Label, "Handling" & vbCrLf & "Unit", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.StockLayerStockLocationFullName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.Label, "Stock Cage" & vbCrLf & "Ref & Layer", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Separator columns split the visible columns into groups. PostSeparator121490 is pinned
      ' left, so it closes the pinned block, while the two PreSeparators that follow scroll with
      ' the data.
      Grid_Columns.PostSeparator121490 = New GridColumn("PostSeparator121490", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Every visible data column is ReadOnly, uses the security group "Destruction Approval", and
      ' fills the eleventh argument with a value such as 40 or 50.
      Grid_Columns.AssetMatchTypeName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ASSETMATCHTYPENAME, ColumnType.Label, "Check In" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 40, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AssetStatusName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ASSETSTATUSNAME, ColumnType.Label, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.CriticalFailureCategoryName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.Label, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The checked-in date is centred and takes its value in the fourth argument (90), not the
      ' eleventh. It passes "dd MMM yyyy" twice, so both format slots show the same day,
      ' abbreviated month and year.
      Grid_Columns.CheckedInDate = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.CHECKEDINDATE, ColumnType.Label, "Checked In Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      Grid_Columns.PreSeparator121472 = New GridColumn("PreSeparator121472", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This group, between two separators, holds consignment-related details: consignment client,
      ' receipt reference and originator.
      Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Label, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.WeighbridgeTicketName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.WEIGHBRIDGETICKETNAME, ColumnType.Label, "Receipt" & vbCrLf & "Ref No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.OriginatorClientName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ORIGINATORCLIENTNAME, ColumnType.Label, "Originator", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.PreSeparator121477 = New GridColumn("PreSeparator121477", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.CompositeOwnerClientName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.Label, "Owner (or Suggested)", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ASSETTYPENAME, ColumnType.Label, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AssetModelName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ASSETMODELNAME, ColumnType.Label, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.MANUFACTURERNAME, ColumnType.Label, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.BadgeClientName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.BADGECLIENTNAME, ColumnType.Label, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.LabelClientName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.LABELCLIENTNAME, ColumnType.Label, "Label", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ServiceContractFullName = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.SERVICECONTRACTFULLNAME, ColumnType.Label, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 65, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' In Storage is a check box column but ReadOnly, like the other visible data columns, and
      ' centred with a value of 60 in the fourth argument.
      Grid_Columns.IsInStorage = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ISINSTORAGE, ColumnType.CheckBox, "In Storage?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This separator and the next two columns are pinned right, so the selection tick box and
      ' the related-items dropdown stay visible however far the grid scrolls.
      Grid_Columns.PreSeparator121475 = New GridColumn("PreSeparator121475", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' IsSelected is the only data column with PermissionType.None instead of ReadOnly, which
      ' leaves it open to user input where the other visible columns are not.
      Grid_Columns.IsSelected = New GridColumn(SalesOrderLine_DestructionApprovalList.Fields.ISSELECTED, ColumnType.CheckBox, "Selected?", 60, PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Each menu item carries a key, a display caption ending in ">>", the parent column name
      ' "GridDropdownButton" and its own security group. The parent name must match the Name of
      ' the column built on the next line.
      Dim assetMenuItem As New DropDownButtonMenuItem("GRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", False, False, DropDownButtonMenuItemType.MenuItem, Nothing, Nothing)
      Dim salesOrderMenuItem As New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.MenuItem, Nothing, Nothing)
      ' The dropdown column uses the group "Universal Full Access", not "Destruction Approval",
      ' and receives the two menu items as a list in its twenty-second argument. The order of that
      ' list is the order in which the items are given.
      Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {assetMenuItem, salesOrderMenuItem}, Nothing, Nothing, Nothing)

      ' The grid takes the Grid_Columns type, SALESORDERLINEID as its key field, and "Destruction
      ' Approval" as its security group. It is built only after all column properties above are
      ' assigned, since it receives the type rather than the column objects.
      Grid = New Grid("Grid",
      GetType(Grid_Columns),
      SalesOrderLine_DestructionApprovalList.Fields.SALESORDERLINEID,
      PermissionType.None,
      False,
      False,
      True,
      False,
      False,
      False,
      "Destruction Approval",
      False,
      Nothing,
      Nothing,
      Nothing,
      False,
      False)

      ' The strip holds only MainTab. Its second argument "Main" matches MainTab's Name, which
      ' identifies the tab by name.
      Tabs = New TabStrip(
      New List(Of Tab) From {MainTab}, "Main")

      ' Called last, after MainTab and every control exist, and the only place the stored
      ' configuration is used.
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' Has no instance state: every member is a Shared property, so the structure acts as a holder
    ''' for column definitions, visible only within this assembly. The constructor of Fields assigns
    ''' each of these properties on every run, replacing what an earlier instance set.
    ''' </summary>
    Friend Structure Grid_Columns

      ''' <summary>
      ''' These properties are declared in the same order as they are assigned in the constructor,
      ''' running from hidden housekeeping and ID columns to left-pinned, scrolling and right-pinned
      ''' visible columns.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn
      Public Shared Property AssetID As GridColumn
      Public Shared Property AssetModelID As GridColumn
      Public Shared Property AssetStatusID As GridColumn
      Public Shared Property AssetTypeID As GridColumn
      Public Shared Property CompositeOwnerClientID As GridColumn
      Public Shared Property ConsignmentClientID As GridColumn
      Public Shared Property CriticalFailureCategoryID As GridColumn
      Public Shared Property DestructionApprovedDate As GridColumn
      Public Shared Property FilterAssetMatchTypeID As GridColumn
      Public Shared Property LocationID As GridColumn
      Public Shared Property ManufacturerID As GridColumn
      Public Shared Property OriginatorClientID As GridColumn
      Public Shared Property SalesOrderID As GridColumn
      Public Shared Property SalesOrderLineID As GridColumn
      Public Shared Property ServiceContractID As GridColumn
      Public Shared Property StockCageStockLocationName As GridColumn
      Public Shared Property TrafficLightID As GridColumn
      Public Shared Property AssetSerialNo As GridColumn
      Public Shared Property HandlingUnitStockLocationName As GridColumn
      Public Shared Property StockLayerStockLocationFullName As GridColumn
      ''' <summary>
      ''' The separator properties hold no data field. The numeric suffixes only keep each name
      ''' unique, and each name matches the string passed as that separator's column name.
      ''' </summary>
      Public Shared Property PostSeparator121490 As GridColumn
      Public Shared Property AssetMatchTypeName As GridColumn
      Public Shared Property AssetStatusName As GridColumn
      Public Shared Property CriticalFailureCategoryName As GridColumn
      Public Shared Property CheckedInDate As GridColumn
      Public Shared Property PreSeparator121472 As GridColumn
      Public Shared Property ConsignmentClientName As GridColumn
      Public Shared Property WeighbridgeTicketName As GridColumn
      Public Shared Property OriginatorClientName As GridColumn
      Public Shared Property PreSeparator121477 As GridColumn
      Public Shared Property CompositeOwnerClientName As GridColumn
      Public Shared Property AssetTypeName As GridColumn
      Public Shared Property AssetModelName As GridColumn
      Public Shared Property ManufacturerName As GridColumn
      Public Shared Property BadgeClientName As GridColumn
      Public Shared Property LabelClientName As GridColumn
      Public Shared Property ServiceContractFullName As GridColumn
      Public Shared Property IsInStorage As GridColumn
      Public Shared Property PreSeparator121475 As GridColumn
      Public Shared Property IsSelected As GridColumn
      ''' <summary>
      ''' Holds the dropdown column whose menu items point to asset details and consignment order
      ''' details for the row.
      ''' </summary>
      Public Shared Property GridDropdownButton As GridColumn


    End Structure

  End Class

End Namespace
