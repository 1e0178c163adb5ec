Namespace PickList.List
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Transfer Lists"
            }

            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Filters",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }

            FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Filters",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = ">>",
                .Height = 29
            }

            FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {
                .Name = "Grid",
                .Caption = "Transfer Lists"
            }

            GridTab.ControlPermissions.SecurityGroup = "Transfer Lists"


            AddPickListButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "&Add Transfer List",
                .Name = "AddPickList",
                .Height = 29,
                .IsDataAction = True
            }

            AddPickListButton.ControlPermissions.SecurityGroup = "Transfer List Add"


            ExportPickListListButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "Ex&port to Excel",
                .Name = "ExportPickListList",
                .Height = 29,
                .IsDataAction = False
            }

            ExportPickListListButton.ControlPermissions.SecurityGroup = "Transfer Lists"

            FilterPickListStatusIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                .Name = "FilterPickListStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            FilterPickListStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FilterPickListStatusIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Transfer List Status:"
            }

            FilterPickListStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            PickListRefFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "PickListRefFilterTextBox",
                .IsFilter = True,
                .Height = 23,
                .PlaceholderText = "Super Filter"
            }

            PickListRefFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            PickListRefFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Transfer No:"
            }

            PickListRefFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FromLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                .Name = "FromLocationIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            FromLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FromLocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "From Location:"
            }

            FromLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FromStockLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                .Name = "FromStockLocationIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            FromStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FromStockLocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "From Stock Location:"
            }

            FromStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            ToLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                .Name = "ToLocationIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ToLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            ToLocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "To Location:"
            }

            ToLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            ToStockLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                .Name = "ToStockLocationIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ToStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            ToStockLocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "To Stock Location:"
            }

            ToStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FilterHandlingUnitStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "FilterHandlingUnitStockLocationNameFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }

            FilterHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            If GALROREN.Common.Helpers.APSV.AppInstance = GALROREN.Common.DAL.Constants.Enums.DBAppInstance.HiddenDatabase Then
                FilterHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.AppInstancePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            End If


            FilterHandlingUnitStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Handling Unit:"
            }

            FilterHandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FilterStockCageStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "FilterStockCageStockLocationNameFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }

            FilterStockCageStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FilterStockCageStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Stock Cage:"
            }

            FilterStockCageStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FilterDispatchPalletStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "FilterDispatchPalletStockLocationNameFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }

            FilterDispatchPalletStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FilterDispatchPalletStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Dispatch Pallet:"
            }

            FilterDispatchPalletStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FilterDeliveryPalletStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "FilterDeliveryPalletStockLocationNameFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }

            FilterDeliveryPalletStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            FilterDeliveryPalletStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Delivery Pallet:"
            }

            FilterDeliveryPalletStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            DateFromFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {
                .Name = "DateFromFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .IsFilter = True,
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .Height = 23
            }

            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            DateFromFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "From Date:"
            }

            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            DateToFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {
                .Name = "DateToFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .IsFilter = True,
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .Height = 23
            }

            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            DateToFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "To Date:"
            }

            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterDeliveryPalletStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.FILTERDELIVERYPALLETSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterDispatchPalletStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.FILTERDISPATCHPALLETSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterHandlingUnitStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.FILTERHANDLINGUNITSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterPickListStatusID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.FILTERPICKLISTSTATUSID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterStockCageStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.FILTERSTOCKCAGESTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FromLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.FROMLOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FromStockLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.FROMSTOCKLOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PickListID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.PICKLISTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.TOLOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToStockLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.TOSTOCKLOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PickListRef = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.PICKLISTREF, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "Transfer No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, 5, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PostSeparator125552 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator125552", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FromLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.FROMLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "From" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, 50, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FromStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.FROMSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "From Outbound" & vbCrLf & "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, 75, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.TOLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "To" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, 50, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.TOSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "To Inbound" & vbCrLf & "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, 75, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PostSeparator125936 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator125936", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PickDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.PICKDATE, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "Transfer Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.VehicleReg = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.VEHICLEREG, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "Vehicle Reg", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, 15, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PickListItem_HandlingUnitCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.PICKLISTITEM_HANDLINGUNITCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "No of" & vbCrLf & "Handling Units", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.PickListItem_StockCageCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.PICKLISTITEM_STOCKCAGECOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "No of" & vbCrLf & "Stock Cages", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.PickListItem_DispatchPalletCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.PICKLISTITEM_DISPATCHPALLETCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "No of" & vbCrLf & "Dispatch Pallets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.PickListItem_DeliveryPalletCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.PICKLISTITEM_DELIVERYPALLETCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "No of" & vbCrLf & "Delivery Pallets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.PreSeparator125631 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator125631", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PickListStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.PickList_List.Fields.PICKLISTSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Standard, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.[ReadOnly], False, False, False, False, 25, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EditPickListButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITPICKLISTBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Visible, True, False, False, False, Nothing, Nothing, Nothing, "Transfer Lists", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.PickList_List.Fields.PICKLISTID, RalnoRo.WinForms.Security.PermissionType.Visible, False, False, True, False, False, False, "Transfer Lists", False, Nothing, Nothing, Nothing, False, False)

            Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#Region " Properties "

        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

        Property AppScreenID As Integer? = 5602

        Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab

        Property AddPickListButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property ExportPickListListButton As RalnoRo.WinForms.Controls.Buttons.Button

        Property FilterPickListStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Property FilterPickListStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property PickListRefFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property PickListRefFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property FromLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Property FromLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property FromStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Property FromStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property ToLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Property ToLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property ToStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Property ToStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterHandlingUnitStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property FilterHandlingUnitStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterStockCageStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property FilterStockCageStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterDispatchPalletStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property FilterDispatchPalletStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property FilterDeliveryPalletStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Property FilterDeliveryPalletStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Property DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Property DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Property DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

        Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

        Friend Structure Grid_Columns

            Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property FilterDeliveryPalletStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property FilterDispatchPalletStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property FilterHandlingUnitStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property FilterPickListStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property FilterStockCageStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property FromLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property FromStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PickListID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property ToLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property ToStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PickListRef As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PostSeparator125552 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property FromLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property FromStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property ToLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property ToStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PostSeparator125936 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PickDate As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property VehicleReg As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PickListItem_HandlingUnitCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PickListItem_StockCageCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PickListItem_DispatchPalletCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PickListItem_DeliveryPalletCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PreSeparator125631 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property PickListStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property EditPickListButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure

#End Region

    End Class

End Namespace
