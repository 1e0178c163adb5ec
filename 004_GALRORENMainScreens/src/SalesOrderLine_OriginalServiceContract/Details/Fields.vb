' Builds and holds every control for a screen that lists sales order lines under a set of filters
' and lets a service contract be assigned to them; it handles no events and loads no data itself.
' The constructor creates the header labels, filter-panel controls, filter fields, action buttons
' and service-contract picker, and stamps security groups and design permissions on them. It then
' fills the Shared properties of Grid_Columns, creates the Grid from that structure's type, and
' finally builds the one-tab TabStrip. Because the columns are Shared, each new Fields instance
' replaces the column objects seen by every other instance. The only private state is the
' Configuration passed in, which is used once for the tab key handlers.
Imports RalnoRo.WinForms
Imports GALROREN.Common

Namespace SalesOrderLine_OriginalServiceContract.Details
    ''' <summary>
    ''' Exposes the screen's controls as public properties behind IFields. Every control property is
    ''' assigned in the constructor; AppScreenID, SalesOrderID, AssetTypeID and ConsignmentClientID
    ''' are plain values that the constructor leaves alone.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' ReadOnly, so it is fixed for the object's life; in this class its only use is the
        ''' UseCustomKeyHandlers call at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ' Control Declarations
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The filter-panel buttons are all created with Height 29, the same as the grid's Save and
        ''' Cancel buttons.
        ''' </summary>
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Starts at 5443 and is never changed by this class; as a public settable nullable, a
        ''' caller may still override it or clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5443
        ''' <summary>
        ''' Holds only GridTab, and is created near the end of the constructor after the Grid
        ''' exists.
        ''' </summary>
        Public Property Tabs As Layout.Tabs.TabStrip
        Public Property GridTab As Layout.Tabs.Tab
        Public Property GridSaveButton As Controls.Buttons.Button
        Public Property GridCancelButton As Controls.Buttons.Button
        Public Property EditSalesOrderButton As Controls.Buttons.Button
        Public Property Grid_OriginalServiceContractAssignButton As Controls.Buttons.Button

        Public Property ConsignmentClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property SalesOrderIDFilterSelector As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' A plain nullable value starting at Nothing; nothing in this class copies it to or from
        ''' SalesOrderIDFilterSelector's text, so whoever sets one must keep the other in step.
        ''' </summary>
        Public Property SalesOrderID As Integer?
        Public Property SalesOrderIDFilterSelector_Button As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property SalesOrderIDFilterSelector_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OriginalAssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property OriginalAssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OriginalAssetModelIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property OriginalAssetModelIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OriginalManufacturerIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property OriginalManufacturerIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OriginalManufactureYearFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property OriginalManufactureYearFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' AssetTypeID and ConsignmentClientID start as Nothing and, like SalesOrderID, are not
        ''' bound to the matching filter combo boxes here.
        ''' </summary>
        Public Property AssetTypeID As Integer? = Nothing
        Public Property ConsignmentClientID As Integer? = Nothing

        Public Property OriginalServiceContractIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OriginalServiceContractIDComboBox As Controls.ComboBoxes.ComboBox

        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

        ' Fields object constructor
        Public Sub New(ByVal configuration As Configuration)
            ' Stored first, although only the TabStrip setup at the very end of the constructor
            ' reads it.
            Me._cfg = configuration

            ' Initialize each control
            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Update Service Contracts"}
            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is concatenated once, from Settings.WFSV.CurrentUser at construction
            ' time. A later change of user is therefore not reflected, and CurrentUser must
            ' already be set when Fields is created or the member access fails.
            Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            Me.FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' Same caption and font as the expanded label but with vertical text orientation; the
            ' two are separate instances, so a caption change has to be made on both.
            Me.FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            Me.FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
            ' The ampersands follow the WinForms access-key convention. Across this class the
            ' marked letters F, L, C, S, D and A are all distinct, and a new caption should avoid
            ' reusing them.
            Me.FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption, and its colour is given as fully opaque ARGB (alpha
            ' 255) rather than a named colour.
            Me.Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Of the labels built so far, only these three filter-panel labels get FullAccess
            ' design permission; the header labels and the panel buttons keep whatever the
            ' controls default to.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

            ' Tabs
            Me.GridTab = New WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Update Service Contracts"}
            ' The literal "Update Service Contracts" is repeated on the tab, Save button, assign
            ' button, contract combo and label, every captioned grid column and the Grid itself,
            ' so renaming the group means changing every copy.
            Me.GridTab.ControlPermissions.SecurityGroup = "Update Service Contracts"
            ' Cancel gets a Name but no security group and no IsDataAction flag, unlike Save; both
            ' have DefaultTabStop False.
            Me.GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            Me.GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            Me.GridSaveButton.ControlPermissions.SecurityGroup = "Update Service Contracts"

            ' The only control placed in the "Consignment Order Details" group, and explicitly not
            ' a data action, so its access follows a different group from the rest of the screen.
            Me.EditSalesOrderButton = (New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "Consignment Or&der >>", .Name = "EditSalesOrder", .Height = 29, .IsDataAction = False})
            Me.EditSalesOrderButton.ControlPermissions.SecurityGroup = "Consignment Order Details"
            ' Height 23 matches the combo boxes rather than the 29 used by the other action
            ' buttons. It is marked as a data action and shares the screen's main security group.
            Me.Grid_OriginalServiceContractAssignButton = (New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Assign Service Contract to All", .Name = "OriginalServiceContractAssign", .Height = 23, .IsDataAction = True})
            Me.Grid_OriginalServiceContractAssignButton.ControlPermissions.SecurityGroup = "Update Service Contracts"

            ' Filter Fields
            Me.ConsignmentClientIDFilterComboBox = (New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23})
            Me.ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            Me.ConsignmentClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client: *"}
            Me.ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

            ' Unlike the combo-box filters, this text box and its label get ReadOnly design
            ' permission. The ">>" button created next gets only a caption, so its name, height
            ' and permissions are the control defaults.
            Me.SalesOrderIDFilterSelector = (New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "SalesOrderIDFilterSelector", .IsRequired = True, .IsFilter = True, .Height = 23})
            Me.SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            Me.SalesOrderIDFilterSelector_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order: *"}
            Me.SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            Me.SalesOrderIDFilterSelector_Button = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>"}

            Me.OriginalAssetTypeIDFilterComboBox = (New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "OriginalAssetTypeIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23})
            Me.OriginalAssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            Me.OriginalAssetTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type: *"}
            Me.OriginalAssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

            ' The model, manufacturer and year filters leave IsRequired unset, and their labels
            ' drop the asterisk accordingly.
            Me.OriginalAssetModelIDFilterComboBox = (New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "OriginalAssetModelIDFilterComboBox", .IsFilter = True, .Height = 23})
            Me.OriginalAssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            Me.OriginalAssetModelIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
            Me.OriginalAssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

            Me.OriginalManufacturerIDFilterComboBox = (New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "OriginalManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23})
            Me.OriginalManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            Me.OriginalManufacturerIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Manufacturer:"}
            Me.OriginalManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

            Me.OriginalManufactureYearFilterComboBox = (New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "OriginalManufactureYearFilterComboBox", .IsFilter = True, .Height = 23})
            Me.OriginalManufactureYearFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            Me.OriginalManufactureYearFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Year of Manufacture:"}
            Me.OriginalManufactureYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

            ' Populate Fields

            Me.OriginalServiceContractIDComboBox = (New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "OriginalServiceContractIDComboBox", .Height = 23})
            ' This combo has no IsFilter flag, so it is not one of the filter fields. It gets both
            ' the security group and FullAccess design permission, while its label gets the group
            ' only and, unlike the filter labels, no IsFilterLabel flag or white fore colour.
            Me.OriginalServiceContractIDComboBox.ControlPermissions.SecurityGroup = "Update Service Contracts"
            Me.OriginalServiceContractIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            Me.OriginalServiceContractIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Service Contract:"}
            Me.OriginalServiceContractIDComboBox_Label.ControlPermissions.SecurityGroup = "Update Service Contracts"


            ' Grid Columns
            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
            ' These bookkeeping columns and the ID columns below get only a name and a type, so no
            ' caption, width or permission. The bookkeeping names are literal strings, while the
            ' data columns take their names from the SalesOrderLine_OriginalServiceContractList
            ' field constants.
            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
            ' The error-button column is the only one pinned to the left, via Telerik's
            ' PinnedColumnPosition, and it has a fixed width of 21.
            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text)
            Grid_Columns.ConsignmentClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.CONSIGNMENTCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number)
            Grid_Columns.OriginalAssetModelID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ORIGINALASSETMODELID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number)
            Grid_Columns.OriginalAssetTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ORIGINALASSETTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number)
            Grid_Columns.OriginalManufacturerID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ORIGINALMANUFACTURERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number)
            Grid_Columns.SalesOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.SALESORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number)
            ' This is the same field constant passed to the Grid constructor below as its third
            ' argument.
            Grid_Columns.SalesOrderLineID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.SALESORDERLINEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number)

            ' The display columns are read-only and text-typed except the year. The four False
            ' flags and the trailing number (25, 50 or 65 here) are positional, so they depend on
            ' GridColumn's parameter order, unlike the named SecurityGroup argument.
            Grid_Columns.AssetSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ASSETSERIALNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, SecurityGroup:="Update Service Contracts")
            Grid_Columns.OriginalAssetTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ORIGINALASSETTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, SecurityGroup:="Update Service Contracts")
            Grid_Columns.OriginalAssetModelName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ORIGINALASSETMODELNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, SecurityGroup:="Update Service Contracts")
            Grid_Columns.OriginalManufacturerName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ORIGINALMANUFACTURERNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, SecurityGroup:="Update Service Contracts")
            ' Uses named FormatString and textAlignment arguments instead of the positional flags,
            ' and vbCrLf splits the header over two lines. "d0" is the .NET integer format, so a
            ' year such as 2015 prints as 2015 with no group separator or decimals; the column is
            ' right-aligned with width 60.
            Grid_Columns.OriginalManufactureYear = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ORIGINALMANUFACTUREYEAR, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Year of" & vbCrLf & "Manufacture", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, FormatString:="d0", textAlignment:=ContentAlignment.MiddleRight, SecurityGroup:="Update Service Contracts")
            ' Also has a two-line header via vbCrLf, and is read-only like the other display
            ' columns.
            Grid_Columns.OriginalServiceContractFullName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ORIGINALSERVICECONTRACTFULLNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Current" & vbCrLf & "Service Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 65, SecurityGroup:="Update Service Contracts")
            ' The last column assigned and the only one typed Bit with FullAccess permission, so
            ' it is the one data column whose permission allows edits. The Grid created next
            ' receives only GetType(Grid_Columns), so anything it takes from the structure's
            ' Shared properties exists only because of the assignments above.
            Grid_Columns.IsSelected = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.ISSELECTED, RalnoRo.WinForms.Controls.Grids.ColumnType.Bit, "Selected?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.FullAccess, SecurityGroup:="Update Service Contracts", textAlignment:=ContentAlignment.MiddleCenter)

            ' Grid Object
            Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.Fields.SALESORDERLINEID, RalnoRo.WinForms.Security.PermissionType.FullAccess, SecurityGroup:="Update Service Contracts")

            ' Object for tabs
            Me.Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab)({Me.GridTab}), "Grid")
            ' Runs last, after the Grid and the TabStrip exist. The TabStrip was given only
            ' GridTab plus the string "Grid", which equals GridTab.Name, so renaming the tab means
            ' changing both.
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)

        End Sub

        ' =======================================  START GridColumns ============================================
        ' Define columns for each grid 
        Friend Structure Grid_Columns
            ''' <summary>
            ''' A Friend Structure used only as a holder of Shared column properties, which the Grid
            ''' receives by type. Shared values are process-wide, so constructing another Fields
            ''' overwrites them for every screen built from this class.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The six COLUMN_ property names equal the literal names passed to their GridColumn
            ''' constructors.
            ''' </summary>
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property ConsignmentClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OriginalAssetModelID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OriginalAssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OriginalManufacturerID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderLineID As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The display columns are declared in the same order the constructor assigns them.
            ''' </summary>
            Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OriginalAssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OriginalAssetModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OriginalManufacturerName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OriginalManufactureYear As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OriginalServiceContractFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsSelected As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure
        ' =======================================  END GridColumns ============================================
    End Class
End Namespace
