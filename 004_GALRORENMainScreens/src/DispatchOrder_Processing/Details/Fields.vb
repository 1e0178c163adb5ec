' Builds every control for a dispatch-order picking screen in one constructor: header and
' filter-panel labels and buttons, two tabs, three action buttons, one required text filter with
' two check-box filters, and two grids. For each grid, the column objects are created first and
' stored in the shared properties of a nested structure. The grid is then constructed from that
' structure's type and from a field-name constant of its data list, so column assignment must come
' before grid construction. The tab strip is built last from the two tabs and receives the
' configuration passed to the constructor. Nullable state properties sit alongside the controls,
' all starting as Nothing except the screen ID.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos

Namespace DispatchOrder_Processing.Details

    ''' <summary>
    ''' Exposes each screen element as a public read/write property, so a caller can read or replace
    ''' any control after construction. The column definitions are not instance data; they live in
    ''' the two nested structures.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Kept only so it can be forwarded to the tab strip's key-handler setup at the end of the
        ''' constructor; no other code here reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Creates every control eagerly, so after New returns every property assigned below is
        ''' non-Nothing. The shared column properties of both structures also hold fresh instances
        ''' at that point. The configuration is not checked for Nothing here; it is simply stored
        ''' and later forwarded to UseCustomKeyHandlers.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The dotted assignments go to this instance's properties. The column assignments have
            ' no leading dot because the structures are types, reached by name. Grid and
            ' Movement_DispatchOrderProcessedGrid are assigned by bare name, which still targets
            ' this instance's properties.
            With Me
                ' The title text is fixed. GetFont gets size 14 and two False flags, the same
                ' arguments as the expanded and collapsed filter labels, so those three headings
                ' share one font setting.
                .HeaderPanelTitleLabel = _
                    New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), _
                                                                         .ForeColor = System.Drawing.Color.White, _
                                                                         .Caption = "Dispatch Order Picking"}

                ' No caption is set here, so any subtitle text must be assigned by code outside
                ' this constructor. Yellow at size 12 sets it apart from the white title above it.
                .HeaderPanelSubTitleLabel = _
                    New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), _
                                                                         .ForeColor = System.Drawing.Color.Yellow}

                ' The caption is concatenated once, at construction, from the current user's
                ' display name and role. For example, DisplayName "Operator" and UserRole
                ' "Supervisor" give "Operator - Supervisor". Later changes to the current user do
                ' not update this label. In Visual Basic, & treats a Nothing operand as an empty
                ' string. AutoSize is off so that the top-right alignment has a fixed box to align
                ' within.
                .HeaderPanelUserInfoLabel = _
                    New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, _
                                                                         .AutoSize = False, _
                                                                         .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), _
                                                                         .ForeColor = System.Drawing.Color.White, _
                                                                         .TextAlignment = System.Drawing.ContentAlignment.TopRight}

                ' Heading shown while the filter panel is expanded. It shares its caption, font
                ' and colour with the collapsed label below and differs only in orientation.
                .FilterPanelExpandedFilterLabel = _
                    New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", _
                                                                         .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), _
                                                                         .ForeColor = System.Drawing.Color.White}

                ' Vertical text orientation lets the same "Filters" caption fit the narrow strip
                ' of a collapsed panel.
                .FilterPanelCollapsedFilterLabel = _
                    New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", _
                                                                         .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), _
                                                                         .ForeColor = System.Drawing.Color.White, _
                                                                         .TextOrientation = Orientation.Vertical}

                ' The collapse and expand buttons carry arrow captions pointing in opposite
                ' directions. Like every button in this class, each has a height of 29.
                .FilterPanelCollapseButton = _
                    New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", _
                                                                           .Height = 29}

                .FilterPanelExpandButton = _
                    New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", _
                                                                           .Height = 29}

                ' The ampersand marks F as the access-key letter. Under the usual Windows
                ' convention, the key is Alt+F and the ampersand itself is not drawn.
                .FilterPanelFilterButton = _
                    New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", _
                                                                           .Height = 29}

                ' The ampersand makes L the access key (Alt+L), so it does not clash with the F
                ' used by the Filter button.
                .FilterPanelClearButton = _
                    New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", _
                                                                           .Height = 29}

                ' Starts with no text. GetFont gets True as its second flag, unlike every other
                ' label here. The colour comes from the three-argument FromArgb overload, which
                ' gives an opaque colour from red, green and blue components.
                .Filter_ValidationLabel = _
                    New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "", _
                                                                         .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), _
                                                                         .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}

                ' These filter-panel labels, the stock cage filter text box, the two filter check
                ' boxes and their labels are the elements given a DesignPermissionType, and every
                ' one of them is set to Editable. The tabs and the three action buttons get a
                ' SecurityGroup instead.
                .FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                .FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                .Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                ' The Name "Main" is the same string passed as the last TabStrip argument further
                ' down. Renaming this tab without changing that argument breaks the match.
                .MainTab = _
                    New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Main", _
                                                                   .Caption = "Stock Cage Summary"}

                ' This group string is repeated as a literal across the tabs, buttons, grid
                ' columns and both grid constructors. Renaming the group means changing every
                ' copy.
                .MainTab.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

                ' The second tab's Name repeats the prefix used by its grid, its columns structure
                ' and its two filter check boxes.
                .Movement_DispatchOrderProcessedTab = _
                    New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Movement_DispatchOrderProcessed", _
                                                                   .Caption = "Picked Assets"}

                .Movement_DispatchOrderProcessedTab.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

                ' The caption carries both a shortcut hint, F1, and an Alt+P access key from the
                ' ampersand. IsDataAction is True on all three action buttons. The Name keeps the
                ' older AddSalesOrderLine wording even though the caption reads Pick Asset.
                .AddSalesOrderLine_DispatchOrderProcessingButton = _
                    New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Pick Asset (F1)", _
                                                                           .Name = "AddSalesOrderLine_DispatchOrderProcessing", _
                                                                           .Height = 29, _
                                                                           .IsDataAction = True}

                .AddSalesOrderLine_DispatchOrderProcessingButton.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

                ' The ampersand before "age" gives Alt+A, which differs from the P, K, F and L
                ' access keys used elsewhere on the screen. The caption advertises F2.
                .AddStockLocation_DispatchOrderProcessingButton = _
                    New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Pick Whole Stock C&age (F2)", _
                                                                           .Name = "AddStockLocation_DispatchOrderProcessing", _
                                                                           .Height = 29, _
                                                                           .IsDataAction = True}

                .AddStockLocation_DispatchOrderProcessingButton.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

                ' Alt+K comes from the ampersand before the final letter of "Stock". The name and
                ' caption refer to an empty stock cage.
                .EmptyStockCageButton = _
                    New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Stoc&k Cage Empty", _
                                                                           .Name = "EmptyStockCage", _
                                                                           .Height = 29, _
                                                                           .IsDataAction = True}

                ' This button alone is placed in the "Stock Cage Pick Complete" group. The other
                ' two action buttons and both tabs use "Dispatch Order Picking", so this button's
                ' permission can be granted or withheld separately.
                .EmptyStockCageButton.ControlPermissions.SecurityGroup = "Stock Cage Pick Complete"

                ' This is the only control marked IsRequired. Its label's caption ends in an
                ' asterisk to match. Height 23 is shared with the two filter check boxes, while
                ' buttons use 29.
                .StockCageStockLocationNameFilterTextBox = _
                    New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockCageStockLocationNameFilterTextBox", _
                                                                                      .IsRequired = True, _
                                                                                      .IsFilter = True, _
                                                                                      .Height = 23}

                .StockCageStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                ' The trailing asterisk in the caption is what shows the text box as required. It
                ' is written into the caption string, not derived from IsRequired, so changing one
                ' does not update the other.
                .StockCageStockLocationNameFilterTextBox_Label = _
                    New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, _
                                                                         .ForeColor = System.Drawing.Color.White, _
                                                                         .Caption = "Stock Cage Ref: *"}

                .StockCageStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                ' The name pairs this filter with the hidden IsCurrentUser check-box column of the
                ' processed-movement grid. It is a filter but not required.
                .Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox = _
                    New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox", _
                                                                                .IsFilter = True, _
                                                                                .Height = 23}

                .Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                ' Unlike the stock cage label, this caption has no asterisk, consistent with the
                ' check box not being marked IsRequired.
                .Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox_Label = _
                        New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, _
                                                                             .Caption = "My Assets Only?:"}

                .Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable


                ' Paired by name with the hidden IsRecent check-box column of the
                ' processed-movement grid.
                .Movement_DispatchOrderProcessed_IsRecentFilterCheckBox = _
                    New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "Movement_DispatchOrderProcessed_IsRecentFilterCheckBox", _
                                                                                .IsFilter = True, _
                                                                                .Height = 23}

                .Movement_DispatchOrderProcessed_IsRecentFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                ' The caption states a limit of ten assets. No count is configured in this class,
                ' so that number is only display text here.
                .Movement_DispatchOrderProcessed_IsRecentFilterCheckBox_Label = _
                        New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, _
                                                                             .Caption = "Last 10 Assets Only?:"}

                .Movement_DispatchOrderProcessed_IsRecentFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

                ' Six bookkeeping columns are defined with identical arguments in both structures.
                ' Each is Text type with no caption, Hidden permission, no pinning and no summary.
                ' Its name is a literal string equal to its property name.
                Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' The only core column that differs: it gets 21 in the fourth argument and is
                ' pinned to the left, where the other five pass Nothing and
                ' PinnedColumnPosition.None.
                Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

                ' Hidden data columns take their names from the layer list's Fields constants
                ' instead of literals, so a renamed field constant carries through automatically.
                ' All are Number type except StockCageStockLocationName, which is Text.
                Grid_Columns.DispatchOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.DISPATCHORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Grid_Columns.IsNotEmpty = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.ISNOTEMPTY, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Grid_Columns.StockCageStockLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.STOCKCAGESTOCKLOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Grid_Columns.StockCageStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.STOCKCAGESTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Grid_Columns.StockLayerStockLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.STOCKLAYERSTOCKLOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' The first visible column, captioned "Layer", is ReadOnly and right-aligned. Its
                ' two format strings are a custom pattern and "d0". The custom pattern always
                ' prints at least the units digit: 7 shows as "7" and 0 as "0" rather than blank.
                ' The fourth argument is 60, the same value given to the four count columns.
                Grid_Columns.StockLocationNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.STOCKLOCATIONNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Layer", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
                ' The vbCrLf splits the header into two lines, "No of Asset(s)" over "On Order".
                ' The column uses the Sum summary type, and both the summary and the cell formats
                ' are "n0". Under a culture that uses commas for grouping, "n0" renders 1234 as
                ' "1,234" with no decimals.
                Grid_Columns.CurrentDispatchOrderAssetCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.CURRENTDISPATCHORDERASSETCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "No of Asset(s)" & vbCrLf & "On Order", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
                ' Same layout as the on-order count, so the header reads "No of Asset(s)" over "On
                ' Another Order". Only the field constant and the caption differ.
                Grid_Columns.AnotherDispatchOrderAssetCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.ANOTHERDISPATCHORDERASSETCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "No of Asset(s)" & vbCrLf & "On Another Order", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
                ' Third count column, captioned "No of Asset(s)" over "For Re-Sort". Its summary
                ' and format settings are the same as the two before it.
                Grid_Columns.NoDispatchOrderAssetCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.NODISPATCHORDERASSETCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "No of Asset(s)" & vbCrLf & "For Re-Sort", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
                ' Same pattern, with the caption split as "Total" over "Asset(s)". Nothing in this
                ' class computes the total from the other three counts; each value comes from its
                ' own list field.
                Grid_Columns.TotalAssetCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.TOTALASSETCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Total" & vbCrLf & "Asset(s)", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
                ' The layer grid's only visible text column. It passes 50 in the eleventh
                ' argument, a slot the numeric columns leave as Nothing. Its fourth argument is
                ' Nothing rather than 60.
                Grid_Columns.StockLocationStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(DispatchOrderStockLocation_LayerList.Fields.STOCKLOCATIONSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' The last argument passes Grid_Columns.IsNotEmpty, so that column must already be
                ' assigned when this line runs. If this line were moved above the IsNotEmpty
                ' assignment, it would receive Nothing or an instance left over from an earlier
                ' construction. The button is pinned right, Editable, and belongs to the "Stock
                ' Cages" group rather than "Dispatch Order Picking".
                Grid_Columns.EditStockLocation_StockCageButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Stock Layer Assets >>", 154, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.IsNotEmpty)

                ' The grid receives only the structure's type, not the column objects, so every
                ' column above must be assigned first. The third argument is the layer list's
                ' STOCKLAYERSTOCKLOCATIONID constant, the same field used for the hidden column of
                ' that name. The ten Boolean arguments are identical to those of the second grid.
                Grid = _
                    New RalnoRo.WinForms.Controls.Grids.Grid("Grid", _
                                                                  GetType(Grid_Columns), _
                                                                  DispatchOrderStockLocation_LayerList.Fields.STOCKLAYERSTOCKLOCATIONID, _
                                                                  RalnoRo.WinForms.Security.PermissionType.Editable, _
                                                                  False, False, True, False, False, False, _
                                                                  "Dispatch Order Picking", _
                                                                  False, Nothing, Nothing, Nothing, False, False)

                ' The same six core columns again, but stored in the second structure's own shared
                ' properties. Assigning them does not touch the first grid's instances.
                Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

                ' Hidden columns for the processed-movement grid, named from
                ' Movement_DispatchOrderProcessedList.Fields constants. IDs use Number type.
                Movement_DispatchOrderProcessedGrid_Columns.DispatchOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.DISPATCHORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' Four hidden columns use the CheckBox column type: IsCurrentUser, IsRecent,
                ' IsToDispatchLayer and IsToStockLayer. The first two share names with the filter
                ' check boxes defined earlier.
                Movement_DispatchOrderProcessedGrid_Columns.IsCurrentUser = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.ISCURRENTUSER, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.IsRecent = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.ISRECENT, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.IsToDispatchLayer = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.ISTODISPATCHLAYER, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.IsToStockLayer = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.ISTOSTOCKLAYER, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.MovementID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.MOVEMENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.StockCageStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.STOCKCAGESTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.ToParentStockLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.TOPARENTSTOCKLOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.ToStockLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.TOSTOCKLOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' Visible ReadOnly text columns start here. Each passes a value in the eleventh
                ' argument (25, 50 or 154) and belongs to the "Dispatch Order Picking" group.
                Movement_DispatchOrderProcessedGrid_Columns.AssetSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.ASSETSERIALNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' Passes 154 in the eleventh argument, the largest value given to any text column
                ' in this grid.
                Movement_DispatchOrderProcessedGrid_Columns.ToStockLocationFullName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.TOSTOCKLOCATIONFULLNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Picked To", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 154, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.DispatchApprovedStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.DISPATCHAPPROVEDSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Dispatch Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' Captioned "Moved" although the property is AddedText; the data comes from the
                ' list's ADDEDTEXT field.
                Movement_DispatchOrderProcessedGrid_Columns.AddedText = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.ADDEDTEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Moved", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' A Separator column with no data field, so its name is a literal string. Its
                ' fourth argument is 5. It sits between AddedText and ConsignmentClientName in
                ' both the assignment order and the structure's declaration order.
                Movement_DispatchOrderProcessedGrid_Columns.PostSeparator127184 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator127184", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.ConsignmentClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.CONSIGNMENTCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Consignment Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.OwnerClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.OWNERCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Owner", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' The vbCrLf puts "Service" and "Contract" on separate header lines. The eleventh
                ' argument is 50, as for the client, model and failure columns.
                Movement_DispatchOrderProcessedGrid_Columns.ServiceContractName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.SERVICECONTRACTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.AssetTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.ASSETTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.AssetModelName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.ASSETMODELNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.ModelGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.MODELGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Model" & vbCrLf & "Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.FailureCategoryName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.FAILURECATEGORYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Failure Category", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' A second separator, declared and assigned between FailureCategoryName and
                ' AssetStatusName. Like the first, it is ReadOnly with no caption.
                Movement_DispatchOrderProcessedGrid_Columns.PreSeparator127276 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator127276", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Movement_DispatchOrderProcessedGrid_Columns.AssetStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Movement_DispatchOrderProcessedList.Fields.ASSETSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Asset Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Dispatch Order Picking", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' Pinned right and Editable, in the "Dispatch Pallets" group. Unlike the layer
                ' grid's button column, its last argument is Nothing, so it does not depend on any
                ' other column being assigned first. Its fourth argument is 181.
                Movement_DispatchOrderProcessedGrid_Columns.EditStockLocation_DispatchPalletButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("MOVEMENT_DISPATCHORDERPROCESSEDGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Picked To Layer Assets >>", 181, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "Dispatch Pallets", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

                ' Built after every column of the second structure is assigned. It is given
                ' MOVEMENTID from the movement list's Fields, with the same flag, group and
                ' trailing arguments as the layer grid.
                Movement_DispatchOrderProcessedGrid = _
                    New RalnoRo.WinForms.Controls.Grids.Grid("Movement_DispatchOrderProcessedGrid", _
                                                                  GetType(Movement_DispatchOrderProcessedGrid_Columns), _
                                                                  Movement_DispatchOrderProcessedList.Fields.MOVEMENTID, _
                                                                  RalnoRo.WinForms.Security.PermissionType.Editable, _
                                                                  False, False, True, False, False, False, _
                                                                  "Dispatch Order Picking", _
                                                                  False, Nothing, Nothing, Nothing, False, False)

                ' The tab array is built from MainTab and Movement_DispatchOrderProcessedTab in
                ' that order, so both must exist before this line runs. The final "Main" is the
                ' Name given to MainTab above.
                .Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip( _
                        New System.Collections.Generic.List(Of RalnoRo.WinForms.Layout.Tabs.Tab)( _
                            New RalnoRo.WinForms.Layout.Tabs.Tab() {.MainTab, .Movement_DispatchOrderProcessedTab}), "Main")

                ' Must follow the TabStrip assignment, because calling it on an unset Tabs
                ' property would fail with a null reference. This is the constructor's only use of
                ' the stored configuration.
                .Tabs.UseCustomKeyHandlers(_cfg)

            End With

        End Sub

#Region " Structure & Members "

        ''' <summary>
        ''' Holds only Shared properties, so instances of the structure carry no data. It is passed
        ''' to the layer grid by GetType. Because the properties are Shared, every construction of
        ''' Fields reassigns them, and all code reading them sees the values from the latest
        ''' construction.
        ''' </summary>
        Friend Structure Grid_Columns

#Region " Core Column Properties "

            ''' <summary>
            ''' Assigned only in the constructor above; until a Fields instance is created they
            ''' remain Nothing.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

#End Region

            Public Shared Property DispatchOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Read by the constructor as the last argument of the
            ''' EditStockLocation_StockCageButton column, so it is the one property here whose
            ''' assignment order matters.
            ''' </summary>
            Public Shared Property IsNotEmpty As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property StockCageStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockCageStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Its field constant is also passed to the layer grid's constructor.
            ''' </summary>
            Public Shared Property StockLayerStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The six visible columns follow. Their declaration order matches the order in which
            ''' the constructor assigns them.
            ''' </summary>
            Public Shared Property StockLocationNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CurrentDispatchOrderAssetCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AnotherDispatchOrderAssetCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property NoDispatchOrderAssetCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TotalAssetCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockLocationStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Holds the grid button column. It is the last column assigned before the layer grid
            ''' is created.
            ''' </summary>
            Public Shared Property EditStockLocation_StockCageButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure

        ''' <summary>
        ''' Same shape as Grid_Columns but for the processed-movement grid. Its shared properties
        ''' are separate, so the two grids never share column instances.
        ''' </summary>
        Friend Structure Movement_DispatchOrderProcessedGrid_Columns

#Region " Core Column Properties "

            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

#End Region

            Public Shared Property DispatchOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Hidden check-box columns named after the two filter check boxes declared among the
            ''' instance properties.
            ''' </summary>
            Public Shared Property IsCurrentUser As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsRecent As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsToDispatchLayer As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsToStockLayer As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Its field constant is the one passed to the processed-movement grid's constructor.
            ''' </summary>
            Public Shared Property MovementID As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property StockCageStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property ToParentStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ToStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ToStockLocationFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchApprovedStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AddedText As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The two separator properties sit at the same positions as their assignments in the
            ''' constructor.
            ''' </summary>
            Public Shared Property PostSeparator127184 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property OwnerClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ServiceContractName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ModelGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property FailureCategoryName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PreSeparator127276 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Declared last, matching its assignment just before the second grid is built.
            ''' </summary>
            Public Shared Property EditStockLocation_DispatchPalletButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

#End Region

        ''' <summary>
        ''' Header and filter-panel controls. Each is assigned in the constructor and can be
        ''' replaced by any caller, because the setters are public.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The validation label is created with an empty caption.
        ''' </summary>
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Starts at a fixed screen number and is never changed by this class. It is the only
        ''' nullable property here with a non-Nothing default.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5655
        ''' <summary>
        ''' The tab strip is assigned after both tab properties below, because it is built from
        ''' them.
        ''' </summary>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Public Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property Movement_DispatchOrderProcessedTab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' The three data-action buttons. Only the empty-stock-cage button uses a different
        ''' security group.
        ''' </summary>
        Public Property AddSalesOrderLine_DispatchOrderProcessingButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property AddStockLocation_DispatchOrderProcessingButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property EmptyStockCageButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The required filter and its asterisked label.
        ''' </summary>
        Public Property StockCageStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property StockCageStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Filter check boxes and labels for the processed-movement grid.
        ''' </summary>
        Public Property Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property Movement_DispatchOrderProcessed_IsRecentFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property Movement_DispatchOrderProcessed_IsRecentFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Nullable, so Nothing can mean no order has been set, as distinct from an ID of 0.
        ''' </summary>
        Public Property DispatchOrderID As Integer? = Nothing

        ''' <summary>
        ''' Screen state values, each starting as Nothing. The nullable types let a Boolean? such as
        ''' IsEmpty hold "not yet known" in addition to True or False, and let the counts
        ''' distinguish unset from zero.
        ''' </summary>
        Public Property SubtitleText As String = Nothing
        Public Property TotalAssetCount As Integer? = Nothing
        Public Property IsActive As Boolean? = Nothing
        Public Property IsEmpty As Boolean? = Nothing
        Public Property IsValid As Boolean? = Nothing
        Public Property IsWholeStockCage As Boolean? = Nothing
        Public Property LocationID As Integer? = Nothing
        Public Property LocationName As String = Nothing
        Public Property PickedMovementCount As Integer? = Nothing
        Public Property StockCageStockLocationID As Integer? = Nothing

        ''' <summary>
        ''' Both grids are assigned inside the constructor by bare name, after their column
        ''' structures are filled.
        ''' </summary>
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
        Public Property Movement_DispatchOrderProcessedGrid As RalnoRo.WinForms.Controls.Grids.Grid

    End Class

End Namespace
