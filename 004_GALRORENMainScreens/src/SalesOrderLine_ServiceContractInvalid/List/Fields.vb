' Builds the controls, column definitions and grid for a list screen that shows consignment
' clients with counts of assets whose service contracts are invalid. The constructor creates the
' header and filter-panel labels and buttons, a client filter combo box, a re-validate action
' button and a single grid tab, and gives each either a security group or a design permission
' type. Column definitions go into shared properties of the nested Grid_Columns structure, and the
' Grid is then built from that structure's type, so the columns have to be filled in first.
' Because those properties are shared, each new Fields instance replaces the columns left by any
' earlier instance. Finally the tab strip is created around the grid tab and given key handlers
' from the configuration passed in.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidServiceContractList
Imports SiloFields = GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidServiceContractList.Fields
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports RalnoRo.Reporting
Imports GALROREN.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Fonts
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Formatting
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Images
Imports RalnoRo.WinForms.Utilities

Namespace SalesOrderLine_ServiceContractInvalid.List

    ''' <summary>
    ''' Every control is a public settable property, so a caller can read or swap a control after
    ''' the constructor has built it.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Assigned first in the constructor and, in this class, read only once: when the tab
        ''' strip's custom key handlers are set up at the end.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        'App settings
        Public Property HeaderPanelTitleLabel As Label
        ''' <summary>
        ''' The subtitle differs from the title in font size (12 against 14) and colour, and it is
        ''' created with no caption.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' All four filter-panel buttons get a height of 29, the same as the re-validate button
        ''' further down.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label

        'Audit App (should really use the global settings)
        Public Property AppScreenID As Integer? = 5569

        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        Public Property CalcSuggestedServiceContractButton As Button
        Public Property ConsignmentClientIDFilterComboBox As ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As Label

        Public Property Grid As Grid

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            'Forms app settings
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Invalid Transfer Req"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The interpolated caption is evaluated once, here, so it holds the user's display
            ' name and role as they were when this instance was built.
            HeaderPanelUserInfoLabel = New Label With {.Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}", .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' This label matches the expanded one in caption, font and colour; only its text
            ' orientation is vertical.
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' Unlike the other labels, the validation label uses a bold 8pt font and a custom
            ' yellow colour, and it starts with its caption blank.
            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' The filter captions, the validation label and the client filter controls get
            ' DesignPermissionType None. The grid tab and the re-validate button are placed in a
            ' security group instead.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None


            GridTab = New Tab With {.Name = "Grid", .Caption = "Invalid Transfer Req"} 'change the security group/permission group in this line. 
            ' This security group string also appears on the re-validate button, the visible data
            ' columns, one menu item and the Grid itself, so renaming it means changing every
            ' occurrence.
            GridTab.ControlPermissions.SecurityGroup = "Consignment Asset Transfers"

            ' Among the controls built here, only this button sets IsDataAction, and only it has a
            ' Name that differs from its property name.
            CalcSuggestedServiceContractButton = New Button With {.Caption = "Re-&validate Service Contracts", .Name = "CalcSuggestedServiceContract", .Height = 29, .IsDataAction = True}
            CalcSuggestedServiceContractButton.ControlPermissions.SecurityGroup = "Consignment Asset Transfers" 'This permission should only be applicable to asset transfer staff or higher.
            ' Flagged IsFilter, and its label below is flagged IsFilterLabel. Its height of 23 is
            ' shorter than the buttons' 29.
            ConsignmentClientIDFilterComboBox = New ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ConsignmentClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
            ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            'Grid
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The six COLUMN_ bookkeeping columns use literal names rather than silo field
            ' constants. All are hidden text columns, and only COLUMN_ERRORBUTTON sets a width
            ' (21) and a left pin.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Data columns take their names from the silo's field constants, imported as
            ' SiloFields. The client ID, the two flag columns and the order ID are part of the
            ' column set but hidden.
            Grid_Columns.ConsignmentClientID = New GridColumn(SiloFields.CONSIGNMENTCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These two checkbox columns are complementary flags. Each one is handed to one of the
            ' dropdown menu items built below.
            Grid_Columns.HasInvalidServiceContractSalesOrder = New GridColumn(SiloFields.HASINVALIDSERVICECONTRACTSALESORDER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HasNoInvalidServiceContractSalesOrder = New GridColumn(SiloFields.HASNOINVALIDSERVICECONTRACTSALESORDER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.InvalidServiceContractSalesOrderID = New GridColumn(SiloFields.INVALIDSERVICECONTRACTSALESORDERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible columns are read-only and belong to the same security group as the tab.
            Grid_Columns.ConsignmentClientName = New GridColumn(SiloFields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Both count columns are summed and use n0 formats. For example, counts of 1200 and 3
            ' give a total of 1203, which shows as 1,203 under an English culture.
            Grid_Columns.InvalidServiceContractCount = New GridColumn(SiloFields.INVALIDSERVICECONTRACTCOUNT, ColumnType.Number, "No of Invalid" & vbCrLf & "Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.InvalidServiceContractPendingTransferCount = New GridColumn(SiloFields.INVALIDSERVICECONTRACTPENDINGTRANSFERCOUNT, ColumnType.Number, "No of Invalid Assets" & vbCrLf & "(Pending Transfer)", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Although it is a Number column, the order number has no summary and uses digit-only
            ' formats with no group separators. So 10234 shows as 10234, and because the custom
            ' pattern ends in 0, a zero value still prints as 0.
            Grid_Columns.InvalidServiceContractSalesOrderNo = New GridColumn(SiloFields.INVALIDSERVICECONTRACTSALESORDERNO, ColumnType.Number, "Invalid Service Contract Transfer" & vbCrLf & "Consignment Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

            ' Each menu item takes its flag column as the last argument. That property is read at
            ' this point, so the flag columns must already be assigned above, or Nothing would be
            ' passed. Both items name GridDropdownButton as their host column.
            Dim editSalesOrderMenuItem As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Normal, Nothing, Grid_Columns.HasInvalidServiceContractSalesOrder)
            Dim addSalesOrderMenuItem As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_ADDSALESORDERBUTTON", "Add Invalid Service Contract Transfer Order", Nothing, "GridDropdownButton", "Consignment Asset Transfers", False, False, DropDownButtonMenuItemType.Normal, Nothing, Grid_Columns.HasNoInvalidServiceContractSalesOrder)

            ' Pinned right with a width of 100, and the only column with PermissionType None. It
            ' carries the two menu items built just above.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {editSalesOrderMenuItem, addSalesOrderMenuItem}, Nothing, Nothing, Nothing)

            ' The Grid receives only the structure's type, not column instances, so every
            ' Grid_Columns property it may use must be set before this line.
            ' SiloFields.CONSIGNMENTCLIENTID is passed alongside that type.
            Grid = New Grid("Grid", GetType(Grid_Columns), SiloFields.CONSIGNMENTCLIENTID, PermissionType.None, False, False, False, False, False, False, "Consignment Asset Transfers", False, Nothing, Nothing, Nothing, False, False)

            ' The second argument "Grid" matches the Name given to GridTab, which is the strip's
            ' only tab.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}),
                                "Grid")
            ' Runs after the strip exists, using the configuration stored at the start of the
            ' constructor.
            Tabs.UseCustomKeyHandlers(Me._cfg)
        End Sub

        ''' <summary>
        ''' Holds only shared properties, so it acts as one type-level registry of columns for the
        ''' whole assembly rather than per-instance state. Its properties stay Nothing until a
        ''' Fields constructor runs.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ConsignmentClientID As GridColumn
            Public Shared Property HasInvalidServiceContractSalesOrder As GridColumn
            Public Shared Property HasNoInvalidServiceContractSalesOrder As GridColumn
            Public Shared Property InvalidServiceContractSalesOrderID As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property InvalidServiceContractCount As GridColumn
            Public Shared Property InvalidServiceContractPendingTransferCount As GridColumn
            Public Shared Property InvalidServiceContractSalesOrderNo As GridColumn

            ''' <summary>
            ''' Assigned last among the columns because it needs the menu items, which in turn need
            ''' the flag columns.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure
    End Class

End Namespace
