Namespace VatRate.List
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields


#Region " Private Varibles "

    'Global Variables
    Private ReadOnly _cfg As Configuration

    ' Static Objects
    Private _HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Private _HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Private _HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

    Private _FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Private _FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    Private _FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Private _FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Private _FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Private _FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    Private _Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

    Private _AppScreenID As Nullable(Of Integer)
    Private _Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip ' TabStrip
    Private _GridTab As RalnoRo.WinForms.Layout.Tabs.Tab ' Grid Tab
    Private _GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button 'Grid Save Buttom
    Private _GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button 'Grid Cancel Buttom

    Private _VatTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Private _VatTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
#End Region

#Region " Public Properties "

    'Interface Objects
    Public Property HeaderPanelTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label
        Set(value As RalnoRo.WinForms.Controls.Labels.Label)
            _HeaderPanelTitleLabel = value
        End Set
        Get
            Return _HeaderPanelTitleLabel
        End Get
    End Property
    Public Property HeaderPanelSubTitleLabel() As RalnoRo.WinForms.Controls.Labels.Label
        Set(value As RalnoRo.WinForms.Controls.Labels.Label)
            _HeaderPanelSubTitleLabel = value
        End Set
        Get
            Return _HeaderPanelSubTitleLabel
        End Get
    End Property
    Public Property HeaderPanelUserInfoLabel() As RalnoRo.WinForms.Controls.Labels.Label
        Set(value As RalnoRo.WinForms.Controls.Labels.Label)
            _HeaderPanelUserInfoLabel = value
        End Set
        Get
            Return _HeaderPanelUserInfoLabel
        End Get
    End Property
    Public Property FilterPanelClearButton() As RalnoRo.WinForms.Controls.Buttons.Button
        Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
            _FilterPanelClearButton = value
        End Set
        Get
            Return _FilterPanelClearButton
        End Get
    End Property
    Public Property FilterPanelFilterButton() As RalnoRo.WinForms.Controls.Buttons.Button
        Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
            _FilterPanelFilterButton = value
        End Set
        Get
            Return _FilterPanelFilterButton
        End Get
    End Property
    Public Property FilterPanelExpandedFilterLabel() As RalnoRo.WinForms.Controls.Labels.Label
        Set(value As RalnoRo.WinForms.Controls.Labels.Label)
            _FilterPanelExpandedFilterLabel = value
        End Set
        Get
            Return _FilterPanelExpandedFilterLabel
        End Get
    End Property
    Public Property FilterPanelCollapsedFilterLabel() As RalnoRo.WinForms.Controls.Labels.Label
        Set(value As RalnoRo.WinForms.Controls.Labels.Label)
            _FilterPanelCollapsedFilterLabel = value
        End Set
        Get
            Return _FilterPanelCollapsedFilterLabel
        End Get
    End Property
    Public Property FilterPanelCollapseButton() As RalnoRo.WinForms.Controls.Buttons.Button
        Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
            _FilterPanelCollapseButton = value
        End Set
        Get
            Return _FilterPanelCollapseButton
        End Get
    End Property
    Public Property FilterPanelExpandButton() As RalnoRo.WinForms.Controls.Buttons.Button
        Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
            _FilterPanelExpandButton = value
        End Set
        Get
            Return _FilterPanelExpandButton
        End Get
    End Property
    Public Property Filter_ValidationLabel() As RalnoRo.WinForms.Controls.Labels.Label
        Set(value As RalnoRo.WinForms.Controls.Labels.Label)
            _Filter_ValidationLabel = value
        End Set
        Get
            Return _Filter_ValidationLabel
        End Get
    End Property

    'Screen Object
    Public Property AppScreenID() As Nullable(Of Integer)
        Set(value As Nullable(Of Integer))
            _AppScreenID = value
        End Set
        Get
            Return _AppScreenID
        End Get
    End Property
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Set(value As RalnoRo.WinForms.Layout.Tabs.TabStrip)
            _Tabs = value
        End Set
        Get
            Return _Tabs
        End Get
    End Property
    Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Set(value As RalnoRo.WinForms.Layout.Tabs.Tab)
            _GridTab = value
        End Set
        Get
            Return _GridTab
        End Get
    End Property
    Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
            _GridSaveButton = value
        End Set
        Get
            Return _GridSaveButton
        End Get
    End Property
    Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Set(value As RalnoRo.WinForms.Controls.Buttons.Button)
            _GridCancelButton = value
        End Set
        Get
            Return _GridCancelButton
        End Get
    End Property

    Public Property VatTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Set(value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
            _VatTypeIDFilterComboBox = value
        End Set
        Get
            Return _VatTypeIDFilterComboBox
        End Get
    End Property
    Public Property VatTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Set(value As RalnoRo.WinForms.Controls.Labels.Label)
            _VatTypeIDFilterComboBox_Label = value
        End Set
        Get
            Return _VatTypeIDFilterComboBox_Label
        End Get
    End Property

#End Region


#Region " DataGrids "


    Private _Grid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
        Set(value As RalnoRo.WinForms.Controls.Grids.Grid)
            _Grid = value
        End Set
        Get
            Return _Grid
        End Get
    End Property

    Public Sub New(ByVal configuration As Configuration)
        AppScreenID = 5866
        _cfg = configuration
        ' Label Design
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = Color.White,
            .Caption = "VAT Rates"
        }
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
            .ForeColor = Color.Yellow
        }
        HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Caption = "Filters",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = Color.White
        }
        FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Caption = "Filters",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }
        FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
        FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
        Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.0F, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit ' force override design
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

        ' Tab Design
        GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Vat Rates"}
        GridTab.ControlPermissions.SecurityGroup = "Vat Rates"

        GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

        GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        GridSaveButton.ControlPermissions.SecurityGroup = "Vat Rates"


        VatTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "VatTypeIDFilterComboBox",
            .IsRequired = True,
            .IsFilter = True,
            .Height = 23
        }
        VatTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        VatTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Vat Type: *"}
        VatTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

        Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenText, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenText, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.VATRate.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.VATRateID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.VATRate.Fields.VATRATEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.VATTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.VATRate.Fields.VATTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Dropdown, "VAT Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, True, True, Nothing, Nothing, Nothing, "Vat Rates", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, GALROREN.Common.DAL.Silos.VATType.Fields.VATTYPEID, GALROREN.Common.DAL.Silos.VATType.Fields.VATTYPENAME, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.VATRate = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.VATRate.Fields.VATRATE, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "VAT Rate", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "Vat Rates", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        Grid_Columns.FromDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.VATRate.Fields.FROMDATE, RalnoRo.WinForms.Controls.Grids.ColumnType.Date, "From Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, False, True, Nothing, "01/01/1900", "01/01/2050", "Vat Rates", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)
        Grid_Columns.ToDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.VATRate.Fields.TODATE, RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenText, "To Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Vat Rates", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)
        Grid_Columns.IsCurrent = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.VATRate.Fields.ISCURRENT, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, "Current?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Vat Rates", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LastUpdatedText = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.VATRate.Fields.LASTUPDATEDTEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenText, "Last Updated", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "Vat Rates", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Delete, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Vat Rates", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Fields.Grid_Columns), GALROREN.Common.DAL.Silos.VATRate.Fields.VATRATEID, RalnoRo.WinForms.Security.PermissionType.Edit, False, False, True, False, False, False, "Vat Rates", True, Nothing, Nothing, Nothing, False, False)

        Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)(New RalnoRo.WinForms.Layout.Tabs.Tab() {GridTab}), "Grid")

        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#End Region

    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property VATRateID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property VATTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property VATRate As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property FromDate As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ToDate As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsCurrent As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property LastUpdatedText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure

End Class
End Namespace
