' Builds, in one constructor, every control a dispatch-load screen needs: header and filter-panel
' labels and buttons, four quick-filter inputs, one tab with its save, cancel and navigation
' buttons, and a grid of dispatch pallet rows. Captions, fonts, heights and permission settings
' are fixed here and exposed as properties for other code to place and wire. Grid columns are
' written to shared properties of the nested Grid_Columns structure before the Grid is created
' from that structure's type. The tab strip is built last so the stored configuration can attach
' its key handlers, and the two edit-detail properties are left unset.
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base

Namespace StockLocation_AssignDispatchLoad.Details

    ''' <summary>
    ''' Holds control instances and their settings only; nothing in the class lays the controls out
    ''' or reacts to their events, so every property is read by other code once the constructor has
    ''' finished.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Kept only so the tab strip can be handed it at the end of the constructor; no other
        ''' member of this class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Property HeaderPanelTitleLabel As Labels.Label
        Property HeaderPanelSubTitleLabel As Labels.Label
        Property HeaderPanelUserInfoLabel As Labels.Label
        Property FilterPanelClearButton As Buttons.Button
        Property FilterPanelFilterButton As Buttons.Button
        Property FilterPanelExpandedFilterLabel As Labels.Label
        Property FilterPanelCollapsedFilterLabel As Labels.Label
        Property FilterPanelCollapseButton As Buttons.Button
        Property FilterPanelExpandButton As Buttons.Button
        Property Filter_ValidationLabel As Labels.Label
        ''' <summary>
        ''' Initialised per instance to a fixed number; being nullable, it can be overwritten or
        ''' cleared by callers, and nothing in this class reads it.
        ''' </summary>
        Property AppScreenID As Integer? = 5660
        Property Tabs As TabStrip

        Property MainTab As Tab

        Public Property MainSaveButton As Buttons.Button
        Public Property MainCancelButton As Buttons.Button
        Public Property EditDispatchLoadButton As Buttons.Button
        Public Property Main_AssignAllButton As Buttons.Button

#Region "Quick Filter"
        ''' <summary>
        ''' Each quick-filter input is paired with a caption label, and the pair is created together
        ''' in the constructor with the same permission setting, so adding a filter means adding
        ''' both properties and both construction blocks.
        ''' </summary>
        Property DispatchOrderIDFilterComboBox As ComboBox
        Property DispatchOrderIDFilterComboBox_Label As Label

        Property LocationIDFilterComboBox As ComboBox
        Property LocationIDFilterComboBox_Label As Label

        Property StockLocationStockLocationIDFilterComboBox As ComboBox
        Property StockLocationStockLocationIDFilterComboBox_Label As Label

        Property DispatchPalletStockLocationNameFilterTextBox As NonMaskedTextBox
        Property DispatchPalletStockLocationNameFilterTextBox_Label As Label
#End Region


#Region "EditDetails"


        ''' <summary>
        ''' Both start as Nothing and the constructor never assigns them, so any reader has to cope
        ''' with the unset case until other code fills them.
        ''' </summary>
        Property DispatchLoadID As Integer? = Nothing
        Property DispatchLoadNoText As String = Nothing
#End Region

        ''' <summary>
        ''' Order matters in two places: the Grid_Columns properties are assigned before the Grid is
        ''' built from that type, and MainTab exists before the TabStrip is created around it.
        ''' Because the columns live in shared properties, each new instance replaces the column
        ''' definitions seen by every other instance.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel =
            New Labels.Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Drawing.Color.White,
                .Caption = "Add Dispatch Pallets to Dispatch Load"
            }

            ' Created without a caption, so it stays blank until other code writes one.
            HeaderPanelSubTitleLabel =
            New Labels.Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Drawing.Color.Yellow
            }

            ' The user text is read once, at construction, so a later change to the current user
            ' does not show here. AutoSize is off so the label keeps a set width, and TopRight
            ' alignment pushes the text, such as "Name - Role", against its right edge.
            HeaderPanelUserInfoLabel =
            New Labels.Label With {
               .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
               .AutoSize = False,
               .Font = StyleHelper.GetFont(8.25, False, False),
               .ForeColor = Drawing.Color.White,
               .TextAlignment = Drawing.ContentAlignment.TopRight
            }

            FilterPanelExpandedFilterLabel =
                New Labels.Label With {
                    .Caption = "Filters",
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Drawing.Color.White
                }

            ' Same caption, font and colour as the expanded label; vertical text orientation is
            ' the only difference between the two.
            FilterPanelCollapsedFilterLabel =
                New Labels.Label With {
                    .Caption = "Filters",
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Drawing.Color.White,
                    .TextOrientation = Orientation.Vertical
                }

            FilterPanelCollapseButton =
                New Buttons.Button With {
                    .Caption = "<<",
                    .Height = 29
                }

            FilterPanelExpandButton =
                New Buttons.Button With {
                    .Caption = ">>",
                    .Height = 29
                }

            ' An ampersand marks the access key in a WinForms caption, so Filter answers to Alt+F
            ' and Clear to Alt+L. Across this class the keys in use are F, L, C, S, A and N, each
            ' once, so a new caption needs a different letter to keep them unique.
            FilterPanelFilterButton =
                New Buttons.Button With {
                    .Caption = "&Filter",
                    .Height = 29
                }

            FilterPanelClearButton =
                New Buttons.Button With {
                    .Caption = "C&lear",
                    .Height = 29
                }

            ' Starts with an empty caption, and its font is the only GetFont call in this class
            ' whose second argument is True.
            Filter_ValidationLabel =
                New Labels.Label With {
                    .Caption = "",
                    .Font = StyleHelper.GetFont(8, True, False),
                    .ForeColor = Drawing.Color.FromArgb(255, 247, 91)
                }

            ' The three filter-panel labels get DoNotShow as their design permission, as do all
            ' four filter inputs and their labels below; the header labels and the panel buttons
            ' are given no design permission.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow

            ' The Name "Main" is the same string passed to the TabStrip at the end of the
            ' constructor, so the two should be kept in step.
            MainTab = New Tab With {
                                    .Name = "Main",
                                    .Caption = "Dispatch Pallets"
                                   }

            ' The tab, Save, Assign All and the grid all use the "Dispatch Pallets" group; Edit
            ' Dispatch Load uses "Dispatch", and Cancel is given no group.
            MainTab.ControlPermissions.SecurityGroup = "Dispatch Pallets"


            ' Cancel and Save both turn off DefaultTabStop; Cancel sets no IsDataAction, while
            ' Save marks itself as a data action.
            MainCancelButton = New Buttons.Button With {
                                                    .Name = "CancelButton",
                                                    .Caption = "&Cancel",
                                                    .Height = 29,
                                                    .DefaultTabStop = False
                                                  }

            MainSaveButton = New Buttons.Button With {
                                                .IsDataAction = True,
                                                .Caption = "&Save",
                                                .Height = 29,
                                                .DefaultTabStop = False
                                              }

            MainSaveButton.ControlPermissions.SecurityGroup = "Dispatch Pallets"


            ' IsDataAction is set False explicitly here, in contrast to Save and Assign All, which
            ' set it True.
            EditDispatchLoadButton = New Buttons.Button With {
                                                        .Caption = "Disp&atch Load Details >>",
                                                        .Name = "EditDispatchLoad",
                                                        .Height = 29,
                                                        .IsDataAction = False
                                                      }

            EditDispatchLoadButton.ControlPermissions.SecurityGroup = "Dispatch"

            ' Height 23 matches the filter inputs rather than the 29 used by every other button in
            ' this class.
            Main_AssignAllButton = New Buttons.Button With {
                                                            .Caption = "Assig&n All",
                                                            .Name = "AssignAll",
                                                            .Height = 23,
                                                            .IsDataAction = True
                                                            }

            Main_AssignAllButton.ControlPermissions.SecurityGroup = "Dispatch Pallets"

#Region "QuickFilterControls"
            'Define quick filter controls
            DispatchOrderIDFilterComboBox = New ComboBox With {.Name = "DispatchOrderIDFilterComboBox", .IsFilter = True, .Height = 23}

            DispatchOrderIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow

            ' Each of the four caption labels is built with separate assignments instead of an
            ' object initialiser, and each sets IsFilterLabel just as each of the four inputs sets
            ' IsFilter.
            DispatchOrderIDFilterComboBox_Label = New Label()
            DispatchOrderIDFilterComboBox_Label.IsFilterLabel = True
            DispatchOrderIDFilterComboBox_Label.ForeColor = Color.White
            DispatchOrderIDFilterComboBox_Label.Caption = "Dispatch Order:"

            DispatchOrderIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow


            LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}

            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow

            LocationIDFilterComboBox_Label = New Label()
            LocationIDFilterComboBox_Label.IsFilterLabel = True
            LocationIDFilterComboBox_Label.ForeColor = Color.White
            LocationIDFilterComboBox_Label.Caption = "Location:"

            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow


            ' Each filter input's Name is the same text as its property name.
            StockLocationStockLocationIDFilterComboBox = New ComboBox With {.Name = "StockLocationStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}

            StockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow

            StockLocationStockLocationIDFilterComboBox_Label = New Label()
            StockLocationStockLocationIDFilterComboBox_Label.IsFilterLabel = True
            StockLocationStockLocationIDFilterComboBox_Label.ForeColor = Color.White
            StockLocationStockLocationIDFilterComboBox_Label.Caption = "Stock Location:"

            StockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow


            ' The only free-text filter; the other three are combo boxes.
            DispatchPalletStockLocationNameFilterTextBox = New NonMaskedTextBox With {.Name = "DispatchPalletStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}

            DispatchPalletStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow

            DispatchPalletStockLocationNameFilterTextBox_Label = New Label()
            DispatchPalletStockLocationNameFilterTextBox_Label.IsFilterLabel = True
            DispatchPalletStockLocationNameFilterTextBox_Label.ForeColor = Color.White
            DispatchPalletStockLocationNameFilterTextBox_Label.Caption = "Dispatch Pallet Ref:"

            DispatchPalletStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DoNotShow


#End Region

            ' The six COLUMN_ columns are named by literal strings rather than data-layer field
            ' constants, and all are Text typed and Hidden.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column pinned to the left, and the only hidden one with a set width, 21,
            ' passed as the fourth argument.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These ID columns take their names from data-layer field constants and are Integer
            ' typed and Hidden; the DispatchPalletStockLocationID field is also the third argument
            ' to the Grid below.
            Grid_Columns.DispatchOrderID = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.DISPATCHORDERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DispatchPalletStockLocationID = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.DISPATCHPALLETSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.LOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationStockLocationID = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.STOCKLOCATIONSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible text columns are ReadOnly, pass their width as the eleventh argument (50,
            ' 75, 75, 142 and 50 down this list) and "Dispatch Pallets" as the fourteenth.
            Grid_Columns.LocationName = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationStockLocationName = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "Stock Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DispatchPalletStockLocationName = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.DISPATCHPALLETSTOCKLOCATIONNAME, ColumnType.Text, "Dispatch Pallet Ref", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DispatchOrderFullName = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.DISPATCHORDERFULLNAME, ColumnType.Text, "Dispatch Order", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 142, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two count columns instead pass a width of 60 as the fourth argument,
            ' right-align, and give "n0" twice; that .NET format shows a whole number with group
            ' separators and no decimals, so 1234 appears as 1,234 under a culture using commas.
            Grid_Columns.LayerCount = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.LAYERCOUNT, ColumnType.Integer, "No of Layers", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.SalesOrderLine_IsInStockCount = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.SALESORDERLINE_ISINSTOCKCOUNT, ColumnType.Integer, "No of Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.StockLocationStatusName = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.STOCKLOCATIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only checkbox column, and it uses None (the tick takes an edit) rather
            ' than the ReadOnly used by the visible data columns.
            Grid_Columns.IsSelected = New GridColumn(Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.ISSELECTED, ColumnType.CheckBox, "Selected?", 60, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only Button column: a literal name, width 187 in the fourth argument, pinned to
            ' the right, DoNotShow, and the only column whose first Boolean argument is True.
            Grid_Columns.EditStockLocation_DispatchPalletButton = New GridColumn("GRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON", ColumnType.Button, "Dispatch Pallet Details >>", 187, PinnedColumnPosition.Right, PermissionType.DoNotShow, True, False, False, False, Nothing, Nothing, Nothing, "Dispatch Pallets", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Built only after every Grid_Columns property above is assigned, and given that
            ' structure's type; the third argument is the same field constant used by the hidden
            ' DispatchPalletStockLocationID column.
            Grid = New Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.Fields.DISPATCHPALLETSTOCKLOCATIONID, PermissionType.DoNotShow, False, False, True, False, False, False, "Dispatch Pallets", False, Nothing, Nothing, Nothing, False, False)

            ' MainTab is the single tab in the list, and "Main" is the same text as its Name.
            Tabs = New TabStrip(
                New List(Of Tab) From
                {
                    MainTab
                },
                "Main"
            )


            ' Runs once the strip holds its tab, and is the only place the stored configuration is
            ' used.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' Shared properties belong to the type, not to a Fields instance, so constructing a second
        ''' Fields overwrites the columns reached through the first.
        ''' </summary>
        Friend Structure Grid_Columns
            Shared Property COLUMN_ISVALID As GridColumn
            Shared Property COLUMN_HASCHANGED As GridColumn
            Shared Property COLUMN_ISDELETED As GridColumn
            Shared Property COLUMN_ERRORFLAG As GridColumn
            Shared Property COLUMN_ERRORBUTTON As GridColumn
            Shared Property COLUMN_ERRORTEXT As GridColumn
            Shared Property DispatchOrderID As GridColumn
            Shared Property DispatchPalletStockLocationID As GridColumn
            Shared Property LocationID As GridColumn
            Shared Property StockLocationStockLocationID As GridColumn
            Shared Property TrafficLightID As GridColumn
            Shared Property LocationName As GridColumn
            Shared Property StockLocationStockLocationName As GridColumn
            Shared Property DispatchPalletStockLocationName As GridColumn
            Shared Property DispatchOrderFullName As GridColumn
            Shared Property LayerCount As GridColumn
            Shared Property SalesOrderLine_IsInStockCount As GridColumn
            Shared Property StockLocationStatusName As GridColumn
            Shared Property IsSelected As GridColumn
            Shared Property EditStockLocation_DispatchPalletButton As GridColumn
        End Structure

        ''' <summary>
        ''' Assigned in the constructor only after all the Grid_Columns properties are set.
        ''' </summary>
        Property Grid As Grid
    End Class

End Namespace
