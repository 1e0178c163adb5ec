' Builds, once per instance, the complete set of controls for the foreign asset decision review
' list screen and exposes them as properties through IFields. Other screen code can then lay them
' out and wire them up. The constructor creates the header and filter-panel labels and buttons,
' eleven filter input/label pairs, the grid's column definitions, the grid and a single-tab strip,
' in that order. Column definitions live in the shared members of Grid_Columns, and the Grid is
' handed that structure's type rather than an instance. For that reason every column must be
' assigned before the Grid is constructed. A later construction of another Fields replaces the
' columns seen by all instances.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs

Namespace SalesOrderLine_ForeignAssetDecisionReview.List
    ''' <summary>
    ''' Holds no behaviour beyond construction: every property is populated in New, so callers must
    ''' not read them from a Fields instance before its constructor has finished.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only so the tab strip can be given it for key handling at the end of the
        ''' constructor; nothing else in this class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Header panel labels: title, subtitle and the current user's name and role. The subtitle
        ''' is created with a font and colour but no caption, so its text must be supplied
        ''' elsewhere.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
        ''' <summary>
        ''' Filter panel buttons and captions; the expanded and collapsed labels show the same text,
        ''' one laid out vertically for the narrow collapsed panel.
        ''' </summary>
        Public Property FilterPanelClearButton As Controls.Buttons.Button
        Public Property FilterPanelFilterButton As Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label
        Public Property FilterPanelCollapseButton As Controls.Buttons.Button
        Public Property FilterPanelExpandButton As Controls.Buttons.Button
        ''' <summary>
        ''' Starts with an empty caption, so nothing is shown in the filter panel until some other
        ''' code writes a validation message into it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Controls.Labels.Label

        ''' <summary>
        ''' Nullable and initialised to 5585 when the object is created; the value is not used
        ''' anywhere in this class, and callers may overwrite it or set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5585

        ''' <summary>
        ''' Tab strip holding only GridTab; it is built last because it needs GridTab to exist
        ''' first.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        ''' <summary>
        ''' Each filter input below is paired with a label property carrying the same name plus
        ''' "_Label"; the two are created together in the constructor and should be changed
        ''' together.
        ''' </summary>
        Public Property ConsignmentClientIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As Labels.Label
        Public Property AssetTypeIDFilterComboBox As ComboBoxes.ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Labels.Label
        Public Property ForeignAssetDecisionIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ForeignAssetDecisionIDFilterComboBox_Label As Labels.Label
        Public Property ForeignAssetDecisionByUIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ForeignAssetDecisionByUIDFilterComboBox_Label As Labels.Label
        Public Property ForeignAssetDecisionDateFilterDatePicker As DateTimePickers.DatePicker
        Public Property ForeignAssetDecisionDateFilterDatePicker_Label As Labels.Label
        Public Property IsLastForeignAssetDecisionFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsLastForeignAssetDecisionFilterCheckBox_Label As Labels.Label
        Public Property AssetModelIDFilterComboBox As ComboBoxes.ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Labels.Label
        Public Property LocationIDFilterComboBox As ComboBoxes.ComboBox
        Public Property LocationIDFilterComboBox_Label As Labels.Label
        Public Property ServiceContractIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ServiceContractIDFilterComboBox_Label As Labels.Label
        Public Property AssetStatusIDFilterComboBox As ComboBoxes.ComboBox
        Public Property AssetStatusIDFilterComboBox_Label As Labels.Label
        ''' <summary>
        ''' The serial number filter is the only free-text filter; the others are combo boxes, a
        ''' date picker and a check box.
        ''' </summary>
        Public Property AssetSerialNoFilterTextBox As TextBoxes.NonMaskedTextBox
        Public Property AssetSerialNoFilterTextBox_Label As Labels.Label

        ''' <summary>
        ''' Built after all Grid_Columns members are set, and keyed on the SalesOrderLineID field.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' Column definitions are Shared rather than instance members, so there is one set per
        ''' application domain. Each new Fields overwrites all of them, and an earlier instance's
        ''' Grid sees the newer objects through this type. The declaration order here matches the
        ''' order in which the constructor assigns them.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Six bookkeeping columns named by literal strings rather than by data-layer field
            ''' names; they are assigned first, before any data column.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' Identifier columns backed by data-layer field names; most are created as Hidden so
            ''' they carry key values without being shown.
            ''' </summary>
            Public Shared Property AssetID As GridColumn
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property AssetStatusID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property ConsignmentClientID As GridColumn
            Public Shared Property ForeignAssetDecisionByUID As GridColumn
            Public Shared Property ForeignAssetDecisionDate As GridColumn
            Public Shared Property ForeignAssetDecisionID As GridColumn
            Public Shared Property IsLastForeignAssetDecision As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property ServiceContractID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            ''' <summary>
            ''' The serial number is the first captioned column and, together with the separator
            ''' after it, is pinned left, so it stays in view while the user scrolls sideways.
            ''' </summary>
            Public Shared Property AssetSerialNo As GridColumn
            ''' <summary>
            ''' Separator columns have no data field behind them; their numeric suffixes are only
            ''' part of their names and must match the strings passed when they are constructed.
            ''' </summary>
            Public Shared Property PostSeparator124837 As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property ForeignAssetActionText As GridColumn
            Public Shared Property ForeignAssetDecisionName As GridColumn
            Public Shared Property AssetMatchTypeName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property PostSeparator124847 As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property SuggestedOwnerClientName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property BadgeClientName As GridColumn
            Public Shared Property LabelClientName As GridColumn
            Public Shared Property PreSeparator124885 As GridColumn
            Public Shared Property DecisionText As GridColumn
            ''' <summary>
            ''' Button column that opens the asset; it is the only column pinned to the right edge.
            ''' </summary>
            Public Shared Property EditAssetButton As GridColumn
        End Structure

        ''' <summary>
        ''' Everything is created eagerly here, in dependency order: the plain controls first, then
        ''' the shared column definitions, then the Grid that refers to their type, then the tab
        ''' strip that refers to GridTab, and finally key handling on that strip.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            ' The title font is 14 with both style flags False; the header labels use white text,
            ' except the subtitle, which is yellow.
            HeaderPanelTitleLabel = New Controls.Labels.Label _
                                                        With {.Font = StyleHelper.GetFont(14, False, False),
                                                              .ForeColor = Color.White,
                                                              .Caption = "Foreign Decision Review"}

            HeaderPanelSubTitleLabel = New Controls.Labels.Label _
                                                            With {.Font = StyleHelper.GetFont(12, False, False),
                                                                  .ForeColor = Color.Yellow}

            ' The caption is composed once from the current user's display name and role at
            ' construction time, so a later change of user is not reflected until a new Fields is
            ' built. AutoSize is off so that the top-right alignment works within a fixed width.
            HeaderPanelUserInfoLabel = New Controls.Labels.Label _
                                                            With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
                                                                  .AutoSize = False,
                                                                  .Font = StyleHelper.GetFont(8.25, False, False),
                                                                  .ForeColor = Color.White,
                                                                  .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Controls.Labels.Label _
                                                        With {.Caption = "Filters",
                                                              .Font = StyleHelper.GetFont(14, False, False),
                                                              .ForeColor = Color.White}

            ' Same caption and font as the expanded label, but drawn vertically so it fits the
            ' collapsed panel's narrow strip.
            FilterPanelCollapsedFilterLabel = New Controls.Labels.Label _
                                                        With {.Caption = "Filters",
                                                              .Font = StyleHelper.GetFont(14, False, False),
                                                              .ForeColor = Color.White,
                                                              .TextOrientation = Orientation.Vertical}

            ' Collapse and expand buttons use arrow-like captions and share the filter buttons'
            ' height of 29.
            FilterPanelCollapseButton = New Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Controls.Buttons.Button With {.Caption = ">>", .Height = 29}

            ' The ampersand marks the access-key letter in the caption, so the Filter button
            ' responds to Alt+F and the Clear button to Alt+L.
            FilterPanelFilterButton = New Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}

            ' Bold size-8 font in a pale yellow, set through FromArgb with red 255, green 247 and
            ' blue 91, so validation text stands out against the white filter captions.
            Filter_ValidationLabel = New Controls.Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' These three filter-panel labels get design permission None, like every filter input
            ' and filter label created below; the header labels and panel buttons are left at
            ' their defaults.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ' The tab's Name "Grid" is the same string passed to the TabStrip constructor at the
            ' end, so renaming one requires renaming the other.
            GridTab = New Tab With {.Name = "Grid", .Caption = "Foreign Decision Review"}
            ' The tab is put in the "Foreign Asset Handling" group, the same string given to the
            ' Grid and to every captioned data column.
            GridTab.ControlPermissions.SecurityGroup = "Foreign Asset Handling"


            ' Every filter input in this block follows one pattern: a Name equal to its property
            ' name, IsFilter True, height 23, and design permission None. Every paired label uses
            ' IsFilterLabel True, white text and a caption ending in a colon.
            ConsignmentClientIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ' The label is separate from its combo box; both must be placed by the layout code for
            ' the caption to appear next to the input.
            ConsignmentClientIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
            ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            AssetTypeIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            AssetTypeIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            ForeignAssetDecisionIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ForeignAssetDecisionIDFilterComboBox", .IsFilter = True, .Height = 23}
            ForeignAssetDecisionIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ForeignAssetDecisionIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Foreign Decision:"}
            ForeignAssetDecisionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            ForeignAssetDecisionByUIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ForeignAssetDecisionByUIDFilterComboBox", .IsFilter = True, .Height = 23}
            ForeignAssetDecisionByUIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ForeignAssetDecisionByUIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Foreign Decision By:"}
            ForeignAssetDecisionByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            ' The picker shows dates day first. The bounds are parsed with CDate from strings
            ' whose day and month are both 01, so 1 January 1900 and 1 January 2050 come out the
            ' same whichever day/month order the current culture uses.
            ForeignAssetDecisionDateFilterDatePicker = New DateTimePickers.DatePicker With {.Name = "ForeignAssetDecisionDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            ForeignAssetDecisionDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ForeignAssetDecisionDateFilterDatePicker_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Foreign Decision Date:"}
            ForeignAssetDecisionDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            ' A check box filter; its label caption ends in "?:" because it asks a yes/no question
            ' rather than naming a value.
            IsLastForeignAssetDecisionFilterCheckBox = New CheckBoxes.CheckBox With {.Name = "IsLastForeignAssetDecisionFilterCheckBox", .IsFilter = True, .Height = 23}
            IsLastForeignAssetDecisionFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            IsLastForeignAssetDecisionFilterCheckBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Last Foreign Decision?:"}
            IsLastForeignAssetDecisionFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            AssetModelIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            AssetModelIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
            AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            LocationIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            LocationIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            ServiceContractIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}
            ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ServiceContractIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Contract:"}
            ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            AssetStatusIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "AssetStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            AssetStatusIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Status:"}
            AssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            ' Uses a non-masked text box, so any serial number text can be typed without an input
            ' mask.
            AssetSerialNoFilterTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
            AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            AssetSerialNoFilterTextBox_Label = New Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
            AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ' The bookkeeping columns are all Text, unpinned and Full permission, with no caption
            ' and no security group. COLUMN_ERRORBUTTON differs in two ways: it is pinned left and
            ' passes 21 in the fourth argument where the others pass Nothing.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Data columns take their names from the data-layer field constants, so each grid
            ' column binds to the matching field of the list silo.
            Grid_Columns.AssetID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.ASSETID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.ASSETMODELID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetStatusID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.ASSETSTATUSID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.ASSETTYPEID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.CONSIGNMENTCLIENTID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ForeignAssetDecisionByUID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.FOREIGNASSETDECISIONBYUID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the neighbouring identifier columns, the decision date is created as Text
            ' rather than Hidden, still with no caption or security group.
            Grid_Columns.ForeignAssetDecisionDate = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.FOREIGNASSETDECISIONDATE, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ForeignAssetDecisionID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.FOREIGNASSETDECISIONID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This flag column uses the UIntendedCheckBox column type, so it is shown as a check
            ' box rather than as text.
            Grid_Columns.IsLastForeignAssetDecision = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.ISLASTFOREIGNASSETDECISION, ColumnType.UIntendedCheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.LOCATIONID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderLineID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.SALESORDERLINEID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceContractID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.SERVICECONTRACTID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.TRAFFICLIGHTID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Captioned data columns from here on use Read permission and the "Foreign Asset
            ' Handling" group, and each passes a number in the eleventh argument. That number is
            ' 25 here, 100 for the action text, and between 35 and 50 for most of the others.
            Grid_Columns.AssetSerialNo = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Separators pass 5 in the fourth argument and have no caption or group; this first
            ' one is pinned left with the serial number so the divider stays next to it.
            Grid_Columns.PostSeparator124837 = New GridColumn("PostSeparator124837", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ForeignAssetActionText = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.FOREIGNASSETACTIONTEXT, ColumnType.Text, "Action Text", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 100, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ForeignAssetDecisionName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.FOREIGNASSETDECISIONNAME, ColumnType.Text, "Foreign Decision", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The caption embeds vbCrLf so the header is drawn on two lines ("Check In" over
            ' "Status"); the client, contract and owner columns below use the same device.
            Grid_Columns.AssetMatchTypeName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.ASSETMATCHTYPENAME, ColumnType.Text, "Check In" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 40, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetStatusName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Second separator, unpinned, dividing the status group of columns from the client and
            ' asset detail group.
            Grid_Columns.PostSeparator124847 = New GridColumn("PostSeparator124847", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceContractName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SuggestedOwnerClientName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.SUGGESTEDOWNERCLIENTNAME, ColumnType.Text, "Suggested" & vbCrLf & "Owner", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BadgeClientName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.BADGECLIENTNAME, ColumnType.Text, "Badge", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LabelClientName = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.LABELCLIENTNAME, ColumnType.Text, "Label", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Third separator, placed just before the decision-by column.
            Grid_Columns.PreSeparator124885 = New GridColumn("PreSeparator124885", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The DECISIONTEXT field is shown under the caption "Foreign Decision By", the same
            ' wording as the filter label for ForeignAssetDecisionByUID.
            Grid_Columns.DecisionText = New GridColumn(Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.DECISIONTEXT, ColumnType.Text, "Foreign Decision By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Named "GRID_EDITASSETBUTTON" rather than after a data field, so code that looks the
            ' column up must use that string. It is the only column with True in the seventh
            ' argument and with the "Assets" group; it also has permission None, caption ">>" and
            ' 29 in the fourth argument.
            Grid_Columns.EditAssetButton = New GridColumn("GRID_EDITASSETBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Assets", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Grid gets the Grid_Columns type, not an instance, so the columns it uses are
            ' whatever the shared members hold. Any column left unassigned above would be Nothing
            ' here. SalesOrderLineID is passed as the key field, matching the hidden column of the
            ' same name.
            Grid = New Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList.Fields.SALESORDERLINEID, Security.PermissionType.None, False, False, True, False, False, False, "Foreign Asset Handling", False, Nothing, Nothing, Nothing, False, False)

            ' The second argument "Grid" matches GridTab.Name, which ties the strip to its only
            ' tab.
            Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), "Grid")

            ' Must run after Tabs is assigned, since it is called on the new strip; it is the only
            ' place the stored configuration is used.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

    End Class
End Namespace
