' Builds the controls for an asset-movement list screen: header labels, a collapsible filter
' panel, one grid tab with a CSV export button, and the column definitions for the grid. All the
' work happens in the constructor, which fills the public auto-properties and the shared
' properties of the nested Grid_Columns structure. Some of its steps depend on their order: _cfg
' is set before the key-handler call that reads it, GridTab before the TabStrip that holds it,
' HasStocktakeID before the button column that receives it, and every column before the Grid is
' built. Each control gets permissions through ControlPermissions, and the return-reason filter
' and column get extra settings when APSV.AppInstance is FURNITURE_STORAGE. Apart from the
' constructor the class has only auto-properties.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Settings
Imports Newtonsoft.Json
Imports GALROREN.Common.DAL.Constants
Imports RalnoRo.WinForms.Controls.RadioButtons


Namespace Movement.List

   ''' <summary>
   ''' Every control and column lives in a public auto-property that the constructor fills. Callers
   ''' read whatever the constructor assigned, or whatever they assign later, because each property
   ''' has a public setter.
   ''' </summary>
   Public Class Fields
      Implements IFields

      ''' <summary>
      ''' The constructor's configuration argument. Within this class it is read only once, by the
      ''' Tabs.UseCustomKeyHandlers call at the end of the constructor.
      ''' </summary>
      Private ReadOnly _cfg As Configuration

      ''' <summary>
      ''' Reads WFSV.CurrentUser and APSV.AppInstance once, here. The header text and the
      ''' FURNITURE_STORAGE permission settings therefore reflect those values at construction and
      ''' do not follow later changes to them.
      ''' </summary>
      Sub New(configuration As Configuration)
         ' Assigned first so that it already holds the argument when UseCustomKeyHandlers runs. If
         ' that call moved above this line, it would receive Nothing.
         _cfg = configuration

         '
         ' Labels
         '

         HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Asset Movements"}
         ' The subtitle label gets a font and a yellow colour but no caption in this constructor,
         ' unlike the title label and the user-info label.
         HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
         ' The caption is a plain string built once as DisplayName, then " - ", then UserRole; for
         ' example, a display name X with role Y gives "X - Y". A Nothing CurrentUser throws a
         ' NullReferenceException at this line. AutoSize is off, so the TopRight alignment places
         ' the text inside the label's fixed bounds.
         HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

         ' The expanded and collapsed filter labels share the caption "Filters", the same font and
         ' the same colour. The collapsed one differs only by its vertical text orientation.
         FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
         FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

         '
         ' Buttons
         '

         FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
         ' The "<<" collapse button and the ">>" expand button pair up with the two "Filters"
         ' labels above. All four filter-panel buttons use the same height, 29, which the export
         ' button also uses.
         FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
         ' The ampersand follows the Windows Forms access-key convention, so Filter takes F and
         ' Clear takes L. Ex&port below takes P, so the three buttons on this screen have distinct
         ' letters.
         FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
         ' Clear sits next to Filter in the panel's button set; neither button has a Name here,
         ' unlike the export button and every filter control.
         FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

         ' Starts with no text. The three-argument FromArgb sets red 255, green 247 and blue 91 at
         ' full opacity, a paler shade than the Color.Yellow (255, 255, 0) used by the subtitle.
         Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}


         '
         'FilterPanel
         '
         FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         ' The filter-panel labels and the validation label get DesignPermissionType UNLIMITED, as
         ' does every filter control and filter label further down. None of them gets a
         ' SecurityGroup, unlike GridTab and the export button.
         FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         ' The validation label is the only label in this file built with the 8-point call that
         ' passes True as the second argument; the others pass False there.
         Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         '
         'GridTab
         '

         GridTab = New Tab() With {.Name = "Grid", .Caption = "Asset Movements"}
         ' GridTab and the export button carry the "Dispatch" group. The Grid and every
         ' non-separator display column use the same string, while the two button columns use
         ' "Stocktake" and "Assets" instead.
         GridTab.ControlPermissions.SecurityGroup = "Dispatch"
         ' This Name, "ExportMovementReport", drops the Button suffix. The filter controls, by
         ' contrast, always use a Name equal to their property name.
         ExportMovementReportButton = New Button() With {.Caption = "Ex&port to CSV", .Name = "ExportMovementReport", .Height = 29, .IsDataAction = False}
         ExportMovementReportButton.ControlPermissions.SecurityGroup = "Dispatch"

         '
         'FilterPanel
         '

         FromLocationIDFilterComboBox = New ComboBox() With {.Name = "FromLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
         ' Each filter is a pair. The input control has IsFilter True and a Name equal to its
         ' property name, and its label has IsFilterLabel True and white text. Every filter except
         ' the two date pickers is named as a Grid_Columns property plus a suffix, for example
         ' FromLocationID plus FilterComboBox.
         FromLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         ' The caption says "From Location", while the visible grid column it sits beside in
         ' meaning is headed "From Stock Item"; the two are different columns, FromLocationID and
         ' FromStockLocationFullName.
         FromLocationIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "From Location:"}
         FromLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         MovementTypeIDFilterComboBox = New ComboBox() With {.Name = "MovementTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
         MovementTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         MovementTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Movement Type:"}
         MovementTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         ' Pairs by name with the hidden ConsignmentClientID column. The grid shows the matching
         ' name through the ConsignmentClientName column, whose heading is split over two lines.
         ConsignmentClientIDFilterComboBox = New ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
         ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         ConsignmentClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
         ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED


         ' The caption "Owner (or Suggested):" matches the two-line heading of the
         ' CompositeOwnerClientName column, whose hidden ID column is CompositeOwnerClientID.
         CompositeOwnerClientIDFilterComboBox = New ComboBox() With {.Name = "CompositeOwnerClientIDFilterComboBox", .IsFilter = True, .Height = 23}
         CompositeOwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         CompositeOwnerClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Owner (or Suggested):"}
         CompositeOwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED


         ' The picked dispatch order and the chargeable dispatch order below are separate filters.
         ' Each has its own hidden ID column and its own visible number column, headed "Picked on"
         ' and "Chargeable".
         DispatchOrderIDFilterComboBox = New ComboBox() With {.Name = "DispatchOrderIDFilterComboBox", .IsFilter = True, .Height = 23}
         DispatchOrderIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         DispatchOrderIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Picked On Dispatch Order:"}
         DispatchOrderIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         ' Pairs with the hidden ChargeableDispatchOrderID column. The visible counterpart is
         ' ChargeableDispatchOrderNo, a number rather than an ID.
         ChargeableDispatchOrderIDFilterComboBox = New ComboBox() With {.Name = "ChargeableDispatchOrderIDFilterComboBox", .IsFilter = True, .Height = 23}
         ChargeableDispatchOrderIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         ChargeableDispatchOrderIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Chargeable Dispatch Order:"}
         ChargeableDispatchOrderIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED


         ' Asset type, model, model group and manufacturer each get a combo box whose name matches
         ' a hidden ID column. Only the first three also have a visible name column in the grid.
         AssetTypeIDFilterComboBox = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
         AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         AssetTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
         AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         AssetModelIDFilterComboBox = New ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
         AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         AssetModelIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
         AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         WorkflowTypeIDFilterComboBox = New ComboBox() With {.Name = "WorkflowTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
         WorkflowTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         WorkflowTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Workflow:"}
         WorkflowTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         ServiceContractIDFilterComboBox = New ComboBox() With {.Name = "ServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}
         ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         ServiceContractIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Contract:"}
         ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         ModelGroupIDFilterComboBox = New ComboBox() With {.Name = "ModelGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
         ModelGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         ModelGroupIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model Group:"}
         ModelGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED


         ' The two free-text stock-location filters are NonMaskedTextBox controls. Their hidden
         ' TEXT columns, FilterFromStockLocationName and FilterToStockLocationName, are separate
         ' from the visible FromStockLocationFullName and ToStockLocationFullName columns.
         ' Captions and headings say "Stock Item" where the names say StockLocation.
         FilterFromStockLocationNameFilterTextBox = New NonMaskedTextBox() With {.Name = "FilterFromStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
         FilterFromStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         FilterFromStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "From Stock Item:"}
         FilterFromStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         FilterToStockLocationNameFilterTextBox = New NonMaskedTextBox() With {.Name = "FilterToStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
         FilterToStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         FilterToStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "To Stock Item:"}
         FilterToStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         ' FormatString "dd/MM/yyyy" shows the day first. MinValue and MaxValue are strings, and
         ' "01/01" names the same day whether the text is read day-first or month-first, so the
         ' bounds do not depend on that order.
         AddedFromDateFilterDatePicker = New DatePicker() With {.Name = "AddedFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
         AddedFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         AddedFromDateFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "From Date:"}
         AddedFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         ' Repeats the From picker's format and bounds, so any change to one has to be made to the
         ' other to keep the two ranges equal. Nothing in this class checks that From falls on or
         ' before To.
         AddedToDateFilterDatePicker = New DatePicker() With {.Name = "AddedToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
         AddedToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         AddedToDateFilterDatePicker_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "To Date:"}
         AddedToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         ReturnReasonIDFilterComboBox = New ComboBox() With {.Name = "ReturnReasonIDFilterComboBox", .IsFilter = True, .Height = 23}
         ReturnReasonIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         ' Applies only to the FURNITURE_STORAGE instance. The return-reason combo box drops to
         ' VISUALIZE_ONLY through AppInstancePermissionType, a setting separate from the UNLIMITED
         ' DesignPermissionType set just above. Its label is left unchanged. The grid's
         ' ReturnReasonName column is set to HIDDEN under the same condition further down.
         If APSV.AppInstance = Enums.DBAppInstance.FURNITURE_STORAGE Then
            ReturnReasonIDFilterComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.VISUALIZE_ONLY
         End If
         ' The label is created after the instance check, and no instance-specific setting is
         ' applied to it.
         ReturnReasonIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Return Reason:"}
         ReturnReasonIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         ' ManufacturerID has a hidden column, but the grid has no visible manufacturer column.
         ' This filter therefore works on a value that no displayed column shows.
         ManufacturerIDFilterComboBox = New ComboBox() With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}
         ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         ManufacturerIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Manufacturer:"}
         ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         ' The only filter given placeholder text ("Super Filter"). It pairs by name with the
         ' visible AssetSerialNo column.
         AssetSerialNoFilterTextBox = New NonMaskedTextBox() With {.Name = "AssetSerialNoFilterTextBox", .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
         AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         AssetSerialNoFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
         AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         ' Pairs by name with the hidden AddedByUID column. The grid displays AddedByUserInitals
         ' instead of that ID.
         AddedByUIDFilterComboBox = New ComboBox() With {.Name = "AddedByUIDFilterComboBox", .IsFilter = True, .Height = 23}
         AddedByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED
         AddedByUIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Added By:"}
         AddedByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UNLIMITED

         '
         ' Grid columns - standard
         '

         Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' Like COLUMN_ISVALID above it, each of the six COLUMN_* entries uses a literal name
         ' instead of a Movement_List.Fields constant, and is a TEXT column with
         ' PermissionType.HIDDEN and no heading.
         Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' The only standard column with a value in the fourth argument (21) and with
         ' PinnedColumnPosition.Left; the other five use Nothing and None.
         Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TEXT, Nothing, 21, PinnedColumnPosition.Left, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         ' The hidden block is in alphabetical order by property name. Most of its columns are
         ' DATABASE and use a Movement_List.Fields constant as their name; MovementID uses the
         ' same MOVEMENTID constant that the Grid constructor receives as its key argument.
         Grid_Columns.AddedByUID = New GridColumn(Movement_List.Fields.ADDEDBYUID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.AssetID = New GridColumn(Movement_List.Fields.ASSETID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.AssetModelID = New GridColumn(Movement_List.Fields.ASSETMODELID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.AssetTypeID = New GridColumn(Movement_List.Fields.ASSETTYPEID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.ChargeableDispatchOrderID = New GridColumn(Movement_List.Fields.CHARGEABLEDISPATCHORDERID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.CompositeOwnerClientID = New GridColumn(Movement_List.Fields.COMPOSITEOWNERCLIENTID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.ConsignmentClientID = New GridColumn(Movement_List.Fields.CONSIGNMENTCLIENTID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.DispatchOrderID = New GridColumn(Movement_List.Fields.DISPATCHORDERID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' The two stock-location filter columns are TEXT rather than DATABASE, in line with the
         ' free-text boxes that pair with them.
         Grid_Columns.FilterFromStockLocationName = New GridColumn(Movement_List.Fields.FILTERFROMSTOCKLOCATIONNAME, ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.FilterToStockLocationName = New GridColumn(Movement_List.Fields.FILTERTOSTOCKLOCATIONNAME, ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.FromLocationID = New GridColumn(Movement_List.Fields.FROMLOCATIONID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' The only CHECKBOX column. It is passed as the last argument of EditStocktakeButton, so
         ' it has to be assigned before that button is built; if the order were reversed, that
         ' constructor would receive Nothing.
         Grid_Columns.HasStocktakeID = New GridColumn(Movement_List.Fields.HASSTOCKTAKEID, ColumnType.CHECKBOX, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.ManufacturerID = New GridColumn(Movement_List.Fields.MANUFACTURERID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.ModelGroupID = New GridColumn(Movement_List.Fields.MODELGROUPID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.MovementID = New GridColumn(Movement_List.Fields.MOVEMENTID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.MovementTypeID = New GridColumn(Movement_List.Fields.MOVEMENTTYPEID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.ReturnReasonID = New GridColumn(Movement_List.Fields.RETURNREASONID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.ServiceContractID = New GridColumn(Movement_List.Fields.SERVICECONTRACTID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' The ID stays hidden; the grid shows the stocktake through the StocktakeRef column, and
         ' the stocktake button depends on HasStocktakeID rather than on this column.
         Grid_Columns.StocktakeID = New GridColumn(Movement_List.Fields.STOCKTAKEID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.WorkflowTypeID = New GridColumn(Movement_List.Fields.WORKFLOWTYPEID, ColumnType.DATABASE, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         '
         ' Basic display/filter/hidden columns
         '

         Grid_Columns.MovementTypeName = New GridColumn(Movement_List.Fields.MOVEMENTTYPENAME, ColumnType.TEXT, "Movement Type", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 30, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' Display columns use VISUALIZE_ONLY and, except for the separators, a heading and the
         ' "Dispatch" group. Each display column sets exactly one of two numeric arguments. TEXT
         ' columns without a fourth-argument value set the eleventh (30, 154, 25, 50, 5 or 4),
         ' while the order-number columns, the added time and the separators set the fourth and
         ' leave the eleventh Nothing.
         Grid_Columns.FromStockLocationFullName = New GridColumn(Movement_List.Fields.FROMSTOCKLOCATIONFULLNAME, ColumnType.TEXT, "From Stock Item", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 154, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.ToStockLocationFullName = New GridColumn(Movement_List.Fields.TOSTOCKLOCATIONFULLNAME, ColumnType.TEXT, "To Stock Item", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 154, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' The serial number is the only visible column whose filter is a text box with
         ' placeholder text.
         Grid_Columns.AssetSerialNo = New GridColumn(Movement_List.Fields.ASSETSERIALNO, ColumnType.TEXT, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 25, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' Separators have their own literal name, no heading, no group and 5 in the fourth
         ' argument. The four separators split the display columns into groups: after the serial
         ' number, before the order numbers, after the order numbers, and after the stocktake
         ' reference. SEPERATOR is spelled as the enum declares it.
         Grid_Columns.PostSeparator127246 = New GridColumn("PostSeparator127246", ColumnType.SEPERATOR, Nothing, 5, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' vbCrLf inside a heading splits it over two lines; here "Consignment" sits above
         ' "Client".
         Grid_Columns.ConsignmentClientName = New GridColumn(Movement_List.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TEXT, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 50, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' The two-line heading matches the caption of the CompositeOwnerClientIDFilterComboBox
         ' filter.
         Grid_Columns.CompositeOwnerClientName = New GridColumn(Movement_List.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.TEXT, "Owner" & vbCrLf & "(or Suggested)", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 50, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.WorkFlowTypeName = New GridColumn(Movement_List.Fields.WORKFLOWTYPENAME, ColumnType.TEXT, "Workflow", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 25, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.ServiceContractName = New GridColumn(Movement_List.Fields.SERVICECONTRACTNAME, ColumnType.TEXT, "Service Contract", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 50, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.AssetTypeName = New GridColumn(Movement_List.Fields.ASSETTYPENAME, ColumnType.TEXT, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 25, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.AssetModelName = New GridColumn(Movement_List.Fields.ASSETMODELNAME, ColumnType.TEXT, "Model", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 50, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.ModelGroupName = New GridColumn(Movement_List.Fields.MODELGROUPNAME, ColumnType.TEXT, "Model Group", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 50, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' This heading is also split over two lines, with "Return" above "Reason".
         Grid_Columns.ReturnReasonName = New GridColumn(Movement_List.Fields.RETURNREASONNAME, ColumnType.TEXT, "Return" & vbCrLf & "Reason", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 25, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' The check has to follow the column's creation because it sets a property on that
         ' object. For FURNITURE_STORAGE the column is HIDDEN, which is stricter than the
         ' VISUALIZE_ONLY given to the return-reason filter.
         If APSV.AppInstance = Enums.DBAppInstance.FURNITURE_STORAGE Then
            Grid_Columns.ReturnReasonName.ControlPermissions.AppInstancePermissionType = PermissionType.HIDDEN
         End If
         ' Opens the group of three right-aligned number columns that follows.
         Grid_Columns.PreSeparator127333 = New GridColumn("PreSeparator127333", ColumnType.SEPERATOR, Nothing, 5, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' The order-number columns are DATABASE columns, right-aligned, with two format strings.
         ' The custom pattern has sixteen # and one 0. A # prints a digit only when it is
         ' significant, and the 0 forces one digit, so 0 prints "0" and 1234 prints "1234", with
         ' no padding and no grouping. The standard "d0" format gives the same "1234" and "-5" for
         ' -5. "d0" accepts only integral values and raises a FormatException for Decimal or
         ' Double.
         Grid_Columns.DispatchOrderNo = New GridColumn(Movement_List.Fields.DISPATCHORDERNO, ColumnType.DATABASE, "Picked on" & vbCrLf & "Dispatch Order No", 60, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
         ' Uses the same format strings and width as the picked order above. Only the field
         ' constant and the "Chargeable" heading differ.
         Grid_Columns.ChargeableDispatchOrderNo = New GridColumn(Movement_List.Fields.CHARGEABLEDISPATCHORDERNO, ColumnType.DATABASE, "Chargeable" & vbCrLf & "Dispatch Order No", 60, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
         ' The property and the constant say SalesOrderNo, but the heading reads "Consignment
         ' Order No".
         Grid_Columns.SalesOrderNo = New GridColumn(Movement_List.Fields.SALESORDERNO, ColumnType.DATABASE, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
         Grid_Columns.PostSeparator127256 = New GridColumn("PostSeparator127256", ColumnType.SEPERATOR, Nothing, 5, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' StocktakeRef is the visible counterpart of the hidden StocktakeID column and has the
         ' second-smallest eleventh-argument value (5).
         Grid_Columns.StocktakeRef = New GridColumn(Movement_List.Fields.STOCKTAKEREF, ColumnType.TEXT, "Stocktake Ref", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 5, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         Grid_Columns.PostSeparator130842 = New GridColumn("PostSeparator130842", ColumnType.SEPERATOR, Nothing, 5, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
         ' A TEXT column that still carries the date pattern "dd MMM yyyy HH:mm": a two-digit day,
         ' an abbreviated month, a four-digit year and 24-hour time, so a quarter past two in the
         ' afternoon shows as 14:15. MMM takes its abbreviation from the culture used when
         ' formatting. This is the only centred column.
         Grid_Columns.AddedDateTime = New GridColumn(Movement_List.Fields.ADDEDDATETIME, ColumnType.TEXT, "Added Date/Time", 140, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
         ' The property name keeps the spelling of the ADDEDBYUSERINITALS constant it displays.
         Grid_Columns.AddedByUserInitals = New GridColumn(Movement_List.Fields.ADDEDBYUSERINITALS, ColumnType.TEXT, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.VISUALIZE_ONLY, False, False, False, False, 4, Nothing, Nothing, "Dispatch", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         '
         ' Buttons
         '

         Grid_Columns.EditStocktakeButton = New GridColumn("GRID_EDITSTOCKTAKEBUTTON", ColumnType.BUTTON, "Stocktake >>", 95, PinnedColumnPosition.Right, PermissionType.UNLIMITED, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.HasStocktakeID)
         ' Both button columns are pinned right, have UNLIMITED permission and use GRID_ names
         ' instead of field constants. Each has its own group, "Stocktake" or "Assets". The
         ' stocktake button just above receives HasStocktakeID as its last argument. This asset
         ' button differs from it in the seventh argument (True) and leaves the last argument
         ' Nothing.
         Grid_Columns.EditAssetButton = New GridColumn("GRID_EDITASSETBUTTON", ColumnType.BUTTON, "Asset Details >>", 121, PinnedColumnPosition.Right, PermissionType.UNLIMITED, True, False, False, False, Nothing, Nothing, Nothing, "Assets", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

         ' Built after every Grid_Columns property has been assigned. It receives the structure's
         ' type instead of individual column objects, MOVEMENTID as its third argument and
         ' "Dispatch" as its group, the same group as GridTab.
         Grid = New Grid("Grid", GetType(Grid_Columns), Movement_List.Fields.MOVEMENTID, PermissionType.UNLIMITED, False, False, False, False, False, False, "Dispatch", False, Nothing, Nothing, Nothing, False, False)

         ' The strip holds a single tab, GridTab, created earlier in the constructor. The second
         ' argument, "Grid", matches the Name given to that tab.
         Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
         ' The last step of construction, and the only place in this class that reads _cfg.
         Tabs.UseCustomKeyHandlers(_cfg)


      End Sub


      '
      ' Filter Panel
      '


      Public Property FilterPanelExpandedFilterLabel As Label
      ''' <summary>
      ''' All of these are auto-properties with public setters. The constructor assigns each one,
      ''' and any later assignment replaces the control that the constructor built.
      ''' </summary>
      Public Property FilterPanelCollapseButton As Button
      Public Property FilterPanelCollapsedFilterLabel As Label


      Public Property FilterPanelExpandButton As Button


      Public Property FilterPanelFilterButton As Button
      Public Property FilterPanelClearButton As Button
      Public Property Filter_ValidationLabel As Label

      '
      ' Global List Options
      '

      Public Property AppScreenID As Integer? = 5663
      ''' <summary>
      ''' The initializer runs before the constructor body, so the value is already in place while
      ''' the controls are built. It is the only property with an initializer, and because it is
      ''' Nullable, callers may set it to Nothing.
      ''' </summary>
      Public Property Tabs As TabStrip
      Public Property HeaderPanelTitleLabel As Label
      Public Property HeaderPanelSubTitleLabel As Label
      Public Property HeaderPanelUserInfoLabel As Label

      ''' <summary>
      ''' The only tab placed in Tabs. The export button below belongs to the same "Dispatch" group.
      ''' </summary>
      Public Property GridTab As Tab

      Public Property ExportMovementReportButton As Button


      ' 
      ' Filter boxes      
      '
      Public Property FromLocationIDFilterComboBox As ComboBox
      ''' <summary>
      ''' Listed in the same order as the constructor creates them, each control followed by its
      ''' label.
      ''' </summary>
      Public Property FromLocationIDFilterComboBox_Label As Label
      Public Property MovementTypeIDFilterComboBox As ComboBox
      Public Property MovementTypeIDFilterComboBox_Label As Label
      Public Property ConsignmentClientIDFilterComboBox As ComboBox
      Public Property ConsignmentClientIDFilterComboBox_Label As Label
      Public Property CompositeOwnerClientIDFilterComboBox As ComboBox
      Public Property CompositeOwnerClientIDFilterComboBox_Label As Label
      Public Property DispatchOrderIDFilterComboBox As ComboBox
      Public Property DispatchOrderIDFilterComboBox_Label As Label
      Public Property ChargeableDispatchOrderIDFilterComboBox As ComboBox
      Public Property ChargeableDispatchOrderIDFilterComboBox_Label As Label
      Public Property AssetTypeIDFilterComboBox As ComboBox
      Public Property AssetTypeIDFilterComboBox_Label As Label
      Public Property AssetModelIDFilterComboBox As ComboBox
      Public Property AssetModelIDFilterComboBox_Label As Label
      Public Property WorkflowTypeIDFilterComboBox As ComboBox
      Public Property WorkflowTypeIDFilterComboBox_Label As Label
      Public Property ServiceContractIDFilterComboBox As ComboBox
      Public Property ServiceContractIDFilterComboBox_Label As Label
      Public Property ModelGroupIDFilterComboBox As ComboBox
      Public Property ModelGroupIDFilterComboBox_Label As Label
      Public Property FilterFromStockLocationNameFilterTextBox As NonMaskedTextBox
      Public Property FilterFromStockLocationNameFilterTextBox_Label As Label
      Public Property FilterToStockLocationNameFilterTextBox As NonMaskedTextBox
      Public Property FilterToStockLocationNameFilterTextBox_Label As Label
      ''' <summary>
      ''' The two date pickers are the only filters typed as DatePicker, and the only filter
      ''' controls whose names do not match a Grid_Columns property.
      ''' </summary>
      Public Property AddedFromDateFilterDatePicker As DatePicker
      Public Property AddedFromDateFilterDatePicker_Label As Label
      Public Property AddedToDateFilterDatePicker As DatePicker
      Public Property AddedToDateFilterDatePicker_Label As Label
      Public Property ReturnReasonIDFilterComboBox As ComboBox
      Public Property ReturnReasonIDFilterComboBox_Label As Label
      Public Property ManufacturerIDFilterComboBox As ComboBox
      Public Property ManufacturerIDFilterComboBox_Label As Label
      ''' <summary>
      ''' One of three NonMaskedTextBox filters; the other two are the stock-location boxes above.
      ''' </summary>
      Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
      Public Property AssetSerialNoFilterTextBox_Label As Label
      Public Property AddedByUIDFilterComboBox As ComboBox
      Public Property AddedByUIDFilterComboBox_Label As Label

      '
      'Grid
      '
      Public Property Grid As Grid


      ''' <summary>
      ''' The structure has only Shared properties and no instance fields, so a value of this type
      ''' carries nothing. Each Fields constructor overwrites these properties, so any code that
      ''' reads them, including code belonging to an earlier Fields instance, sees the set built
      ''' most recently.
      ''' </summary>
      Friend Structure Grid_Columns
         ' Standard Columns
         Public Shared Property COLUMN_ISVALID As GridColumn
         ''' <summary>
         ''' The standard bookkeeping columns keep their literal COLUMN_ names, which the
         ''' constructor passes as their column names.
         ''' </summary>
         Public Shared Property COLUMN_HASCHANGED As GridColumn
         Public Shared Property COLUMN_ISDELETED As GridColumn
         Public Shared Property COLUMN_ERRORFLAG As GridColumn
         Public Shared Property COLUMN_ERRORBUTTON As GridColumn
         Public Shared Property COLUMN_ERRORTEXT As GridColumn

         ''' <summary>
         ''' Hidden ID and filter-key columns, declared in the same alphabetical order as they are
         ''' created.
         ''' </summary>
         Public Shared Property AddedByUID As GridColumn
         Public Shared Property AssetID As GridColumn
         Public Shared Property AssetModelID As GridColumn
         Public Shared Property AssetTypeID As GridColumn
         Public Shared Property ChargeableDispatchOrderID As GridColumn
         Public Shared Property CompositeOwnerClientID As GridColumn
         Public Shared Property ConsignmentClientID As GridColumn
         Public Shared Property DispatchOrderID As GridColumn
         Public Shared Property FilterFromStockLocationName As GridColumn
         Public Shared Property FilterToStockLocationName As GridColumn
         Public Shared Property FromLocationID As GridColumn
         Public Shared Property HasStocktakeID As GridColumn
         Public Shared Property ManufacturerID As GridColumn
         Public Shared Property ModelGroupID As GridColumn
         Public Shared Property MovementID As GridColumn
         Public Shared Property MovementTypeID As GridColumn
         Public Shared Property ReturnReasonID As GridColumn
         Public Shared Property ServiceContractID As GridColumn
         Public Shared Property StocktakeID As GridColumn
         Public Shared Property WorkflowTypeID As GridColumn

         '
         ' Basic display/filter/hidden columns
         '

         Public Shared Property MovementTypeName As GridColumn
         ''' <summary>
         ''' The display columns are declared in the same order as the constructor creates them,
         ''' with the separators in place between groups.
         ''' </summary>
         Public Shared Property FromStockLocationFullName As GridColumn
         Public Shared Property ToStockLocationFullName As GridColumn
         Public Shared Property AssetSerialNo As GridColumn
         ''' <summary>
         ''' Named separator columns; their numeric suffixes are part of their literal names.
         ''' </summary>
         Public Shared Property PostSeparator127246 As GridColumn
         Public Shared Property ConsignmentClientName As GridColumn
         Public Shared Property CompositeOwnerClientName As GridColumn
         Public Shared Property WorkFlowTypeName As GridColumn
         Public Shared Property ServiceContractName As GridColumn
         Public Shared Property AssetTypeName As GridColumn
         Public Shared Property AssetModelName As GridColumn
         Public Shared Property ModelGroupName As GridColumn
         Public Shared Property ReturnReasonName As GridColumn
         Public Shared Property PreSeparator127333 As GridColumn
         Public Shared Property DispatchOrderNo As GridColumn
         Public Shared Property ChargeableDispatchOrderNo As GridColumn
         Public Shared Property SalesOrderNo As GridColumn
         Public Shared Property PostSeparator127256 As GridColumn
         Public Shared Property StocktakeRef As GridColumn
         Public Shared Property PostSeparator130842 As GridColumn
         Public Shared Property AddedDateTime As GridColumn
         Public Shared Property AddedByUserInitals As GridColumn

         '
         ' Buttons
         '

         Public Shared Property EditStocktakeButton As GridColumn
         ''' <summary>
         ''' The two right-pinned button columns; EditStocktakeButton depends on HasStocktakeID
         ''' being set first.
         ''' </summary>
         Public Shared Property EditAssetButton As GridColumn

      End Structure

   End Class

End Namespace
