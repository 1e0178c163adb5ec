' Defines every control for a dispatch-dates list screen: the header and filter-panel chrome, four
' filter inputs with their captions, an Excel export button, a data grid and the tab strip that
' hosts it. All of them are built in the constructor, in an order that matters. The grid column
' definitions are assigned to shared properties of the nested Grid_Columns structure before the
' grid is created. The grid is then given that structure's type rather than column instances. The
' grid tab must exist before the tab strip is built from it, and the tab strip gets custom key
' handlers from the configuration passed in.
Imports RalnoRo.Reporting
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace DispatchOrder_Dispatch.List
  Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept from the constructor; in this class its only use is wiring the tab strip's custom key
    ''' handlers at the end of construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Base Fields"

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
    Public Property AppScreenID As Integer? = 4362
    Public Property Tabs As TabStrip

    ''' <summary>
    ''' Builds every control in one pass, so each property is non-null once construction returns.
    ''' The later steps depend on earlier ones: the columns come before Grid, and GridTab comes
    ''' before Tabs.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration

      HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Dispatch Dates"}
      HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The caption is composed once, from the user signed in when this instance is created. It
      ' joins display name and role with " - ". It does not follow later changes of user.
      HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

      FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
      FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
      FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
      FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
      FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
      ' The validation label starts with an empty caption and a bold 8-point font; only its
      ' caption is meant to change as filter input is checked.
      Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(&HFF, &HF7, &H5B)}
      ' The filter-panel labels here, and each filter control and caption below, get a design
      ' permission of Read.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Read
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Read
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Read

#End Region

      ' GridTab must be created here, before Tabs is built at the end of the constructor.
      ' Otherwise the tab list would hold Nothing.
      GridTab = New Tab() With {
        .Name = "Grid",
        .Caption = "Dispatch Dates"
      }
      ' The tab, the export button and most grid columns share the "Dispatch Order List" security
      ' group, so one permission setting governs the whole list view.
      GridTab.ControlPermissions.SecurityGroup = "Dispatch Order List"
      ExportReportButton = New Button() With {
        .Caption = "E&xport to Excel",
        .Name = "ExportReport",
        .Height = 29,
        .IsDataAction = False
        }
      ExportReportButton.ControlPermissions.SecurityGroup = "Dispatch Order List"

      ' Both date filters are required and take dd/MM/yyyy input. Their MinValue and MaxValue
      ' strings use the same day-first order, so "01/01/2050" is read as the first of January.
      DispatchedDateFromFilterDatePicker = New DatePicker() With {
        .Name = "DispatchedDateFromFilterDatePicker",
        .FormatString = "dd/MM/yyyy",
        .IsRequired = True,
        .MinValue = "01/01/1900",
        .MaxValue = "01/01/2050",
        .IsFilter = True,
        .Height = 23
      }
      DispatchedDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read
      ' The trailing asterisk in this caption, and in the "Dispatched To" caption, matches the
      ' IsRequired flag on its picker. The optional combo box and check box captions have none.
      DispatchedDateFromFilterDatePicker_Label = New Label() With {
        .IsFilterLabel = True,
        .ForeColor = Color.White,
        .Caption = "Dispatched From: *"
    }
      DispatchedDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      ' Mirrors the "from" picker with identical limits and format, so the two bounds accept the
      ' same range of dates.
      DispatchedDateToFilterDatePicker = New DatePicker() With {
        .Name = "DispatchedDateToFilterDatePicker",
        .FormatString = "dd/MM/yyyy",
        .IsRequired = True,
        .MinValue = "01/01/1900",
        .MaxValue = "01/01/2050",
        .IsFilter = True,
        .Height = 23
      }
      DispatchedDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read
      DispatchedDateToFilterDatePicker_Label = New Label() With {
        .IsFilterLabel = True,
        .ForeColor = Color.White,
        .Caption = "Dispatched To: *"
    }
      DispatchedDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      ' Unlike the date pickers, this filter is not marked required. The list can therefore be
      ' filtered without choosing a consignment client.
      ConsignmentClientIDFilterComboBox = New ComboBox() With {
        .Name = "ConsignmentClientIDFilterComboBox",
        .IsFilter = True,
        .Height = 23
      }
      ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read
      ConsignmentClientIDFilterComboBox_Label = New Label() With {
        .IsFilterLabel = True,
        .ForeColor = Color.White,
        .Caption = "Consignment Client:"
    }
      ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      ' An optional filter whose name matches the HasNonZeroTransportCostDispatchLoadOrder grid
      ' column below, pairing the check box with that column's data field.
      HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox = New CheckBox() With {
        .Name = "HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox",
        .IsFilter = True,
        .Height = 23
      }
      HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Read
      HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_Label = New Label() With {
        .IsFilterLabel = True,
        .ForeColor = Color.White,
        .Caption = "Transport Costs Only?:"
    }
      HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      ' Assigning these shared properties before Grid is constructed means they are populated by
      ' the time GetType(Grid_Columns) is handed to the grid. The first six columns use literal
      ' names and are Hidden; they carry row state rather than data fields.
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Of the row-state columns, only the error-button column is given a width (21) and pinned to
      ' the left edge.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' These three data columns are Hidden but bound to data fields. DispatchOrderID uses the
      ' same field constant that is passed to the Grid constructor, so the two must stay in step
      ' if the field is renamed.
      Grid_Columns.ConsignmentClientID = New GridColumn(DispatchOrder_DispatchList.Fields.CONSIGNMENTCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.DispatchOrderID = New GridColumn(DispatchOrder_DispatchList.Fields.DISPATCHORDERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.TrafficLightID = New GridColumn(DispatchOrder_DispatchList.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The visible data columns use Edit permission under the "Dispatch Order List" group. A
      ' vbCrLf in a caption splits the header over two lines, as in "Dispatch", line break, "To
      ' Client".
      Grid_Columns.ConsignmentClientName = New GridColumn(DispatchOrder_DispatchList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment Client", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.DispatchToClientName = New GridColumn(DispatchOrder_DispatchList.Fields.DISPATCHTOCLIENTNAME, ColumnType.Text, "Dispatch" & vbCrLf & "To Client", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.DispatchOrderNoText = New GridColumn(DispatchOrder_DispatchList.Fields.DISPATCHORDERNOTEXT, ColumnType.Text, "Dispatch" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 10, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.HasNonZeroTransportCostDispatchLoadOrder = New GridColumn(DispatchOrder_DispatchList.Fields.HASNONZEROTRANSPORTCOSTDISPATCHLOADORDER, ColumnType.CheckBox, "Transport" & vbCrLf & "Costs?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.DispatchOrderTypeName = New GridColumn(DispatchOrder_DispatchList.Fields.DISPATCHORDERTYPENAME, ColumnType.Text, "Order" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 25, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Although typed as Text, this column carries "dd MMM yyyy" in two of its format arguments
      ' and is centre-aligned, like the check box column above.
      Grid_Columns.DispatchedDate = New GridColumn(DispatchOrder_DispatchList.Fields.DISPATCHEDDATE, ColumnType.Text, "Dispatch" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      ' Both count columns are right-aligned, formatted "n0" and summed (ColumnSummaryType.Sum
      ' with "n0"). A footer therefore shows whole-number totals with group separators, e.g. rows
      ' of 3 and 1200 give 1,203.
      Grid_Columns.SalesOrderLineCount = New GridColumn(DispatchOrder_DispatchList.Fields.SALESORDERLINECOUNT, ColumnType.Number, "No of Assets" & vbCrLf & "Dispatched", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      Grid_Columns.DispatchedFromStockCageStockLocationCount = New GridColumn(DispatchOrder_DispatchList.Fields.DISPATCHEDFROMSTOCKCAGESTOCKLOCATIONCOUNT, ColumnType.Number, "No of Pallets" & vbCrLf & "Dispatched", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order List", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      ' The only Button column, pinned right with a literal name rather than a data field
      ' constant. It uses the "Dispatch Order Detail" security group, so access to it is governed
      ' apart from the list columns.
      Grid_Columns.EditDispatchOrderButton = New GridColumn("GRID_EDITDISPATCHORDERBUTTON", ColumnType.Button, "Dispatch Order >>", 128, PinnedColumnPosition.Right, PermissionType.Read, True, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Detail", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The grid receives the column structure as a type, plus the DISPATCHORDERID field, the
      ' list's security group and Read permission. It must come after every Grid_Columns
      ' assignment above.
      Grid = New Grid("Grid", GetType(Grid_Columns), DispatchOrder_DispatchList.Fields.DISPATCHORDERID, PermissionType.Read, False, False, True, False, False, False, "Dispatch Order List", False, Nothing, Nothing, Nothing, False, False)
      ' The second argument, "Grid", is the same string as GridTab's Name, so renaming the tab
      ' means changing both.
      Tabs = New TabStrip(New List(Of Tab) _
      From {GridTab}, "Grid")

      ' Runs last, once Tabs holds its tab, and is the only place the stored configuration is
      ' passed on in this class.
      Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#Region "Grid"

    ''' <summary>
    ''' Holds column definitions as Shared properties, so there is one set for the whole application
    ''' domain. Each new Fields instance overwrites the values left by any earlier one. The
    ''' structure itself is never instantiated here; only its type is passed to the grid.
    ''' </summary>
    Friend Structure Grid_Columns
      Public Shared Property COLUMN_ISVALID As GridColumn

      Public Shared Property COLUMN_HASCHANGED As GridColumn

      Public Shared Property COLUMN_ISDELETED As GridColumn

      Public Shared Property COLUMN_ERRORFLAG As GridColumn

      Public Shared Property COLUMN_ERRORBUTTON As GridColumn

      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      Public Shared Property ConsignmentClientID As GridColumn

      Public Shared Property DispatchOrderID As GridColumn

      Public Shared Property TrafficLightID As GridColumn

      Public Shared Property ConsignmentClientName As GridColumn

      Public Shared Property DispatchToClientName As GridColumn

      Public Shared Property DispatchOrderNoText As GridColumn

      Public Shared Property HasNonZeroTransportCostDispatchLoadOrder As GridColumn

      Public Shared Property DispatchOrderTypeName As GridColumn

      Public Shared Property DispatchedDate As GridColumn

      Public Shared Property SalesOrderLineCount As GridColumn

      Public Shared Property DispatchedFromStockCageStockLocationCount As GridColumn

      Public Shared Property EditDispatchOrderButton As GridColumn

    End Structure

#End Region

#Region "Fields"

    ''' <summary>
    ''' The export button and the filter controls below are all assigned in the constructor and keep
    ''' those instances unless replaced from outside.
    ''' </summary>
    Public Property ExportReportButton As Button
    Public Property DispatchedDateFromFilterDatePicker As DatePicker
    Public Property DispatchedDateFromFilterDatePicker_Label As Label
    Public Property DispatchedDateToFilterDatePicker As DatePicker
    Public Property DispatchedDateToFilterDatePicker_Label As Label
    Public Property ConsignmentClientIDFilterComboBox As ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As Label
    Public Property HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox As CheckBox
    Public Property HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_Label As Label
#End Region

#Region "Tabs"

    ''' <summary>
    ''' GridTab is the single tab placed in Tabs. Grid is the grid built from the Grid_Columns
    ''' definitions.
    ''' </summary>
    Public Property GridTab As Tab
    Public Property Grid As Grid

#End Region

  End Class
End Namespace
