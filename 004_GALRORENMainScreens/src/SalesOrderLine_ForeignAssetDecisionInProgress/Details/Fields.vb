' Builds every control, filter value and grid column for the details view of the foreign-asset
' decision screen, and keeps each one in a public property for other code to place, read and wire
' up. Header and filter-panel labels and buttons are created first. The single Main tab follows,
' with its action buttons, the filter combo boxes and the decision editors, each tagged with a
' permission type, the "Foreign Asset Handling" security group, or both. Column definitions are
' written into the shared properties of the nested Grid_Columns structure, and only after all of
' them are set is the Grid created from that structure's type. The TabStrip is built last and is
' handed the stored configuration for its key handling.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.TabControl
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.FileUploaders
Imports RalnoRo.WinForms.Classes
Imports RalnoRo.WinForms.Controls.MultiSelectTextBox
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details

    ''' <summary>
    ''' The class has no event handlers and loads no data. The constructor fixes captions, sizes,
    ''' required flags and permission tags, and every control stays reachable and replaceable
    ''' through a public settable property.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "Configuration"
        ''' <summary>
        ''' Set from the constructor argument before anything else. In this class its only use is
        ''' the final Tabs.UseCustomKeyHandlers call, so it must already hold the configuration when
        ''' that line runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region "Static Header Fields"
        ''' <summary>
        ''' The title gets the same caption text as the Main tab. The subtitle gets a font and
        ''' colour but no caption, so it stays empty until a caller writes one.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
#End Region

#Region "Filter Panel Fields"
        ''' <summary>
        ''' Filter, Clear and the collapse/expand pair all use height 29, the same as Save, Cancel
        ''' and the review button. The filter combo boxes and Apply All use 23.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' Its caption starts blank, so it shows no text until some caller writes a message into
        ''' it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label
#End Region

#Region "Filter Panel Miscellaneous Fields"
        ''' <summary>
        ''' Nullable, but it starts with a fixed screen number, so it is non-Nothing unless a caller
        ''' clears it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5581
#End Region

#Region "Tabs and Controls"
        ''' <summary>
        ''' Tabs is created at the end of the constructor around a list holding MainTab as its only
        ''' tab.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab

        ''' <summary>
        ''' Save and Apply All set IsDataAction True and the review button sets it False. Cancel
        ''' never touches the flag and keeps the control's default.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property ViewSalesOrderLine_ForeignAssetDecisionReviewButton As Button
        Public Property Main_ApplyAllButton As Button

        ''' <summary>
        ''' Each filter combo is paired with a white label flagged IsFilterLabel. Only the asset
        ''' type and action text combos set IsRequired, and only their captions end in an asterisk,
        ''' so the flag and the star must be changed together to stay in step.
        ''' </summary>
        Public Property AssetTypeIDFilterComboBox As ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Label
        Public Property AssetModelIDFilterComboBox As ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Label
        Public Property ForeignAssetActionTextIDFilterComboBox As ComboBox
        Public Property ForeignAssetActionTextIDFilterComboBox_Label As Label
        Public Property CompositeBadgeLabelClientIDFilterComboBox As ComboBox
        Public Property CompositeBadgeLabelClientIDFilterComboBox_Label As Label

#End Region


#Region "Filter Panel User Controlled Filters"
        ''' <summary>
        ''' All start as Nothing, meaning no filter value has been chosen. AssetTypeID,
        ''' AssetModelID, ForeignAssetActionTextID and CompositeBadgeLabelClientID match the four
        ''' filter combo boxes by name. ClientID and ConsignmentClientID have no combo box among
        ''' these controls.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property ConsignmentClientID As Integer? = Nothing
        Public Property AssetModelID As Integer? = Nothing
        Public Property AssetTypeID As Integer? = Nothing
        Public Property CompositeBadgeLabelClientID As Integer? = Nothing
        Public Property ForeignAssetActionTextID As Integer? = Nothing
#End Region

        ''' <summary>
        ''' Nullable and starts as Nothing, like the filter values above.
        ''' </summary>
        Public Property PrevForeignAssetDecisionID As Integer? = Nothing

        ''' <summary>
        ''' Each of these editors and its label carries the Foreign Asset Handling security group.
        ''' Only ForeignAssetDecisionIDComboBox sets IsRequired, which its starred caption mirrors.
        ''' </summary>
        Public Property ClientNameTextBox_Label As Label
        Public Property ClientNameTextBox As NonMaskedTextBox
        Public Property ForeignAssetDecisionIDComboBox_Label As Label
        Public Property ForeignAssetDecisionIDComboBox As ComboBox
        Public Property ServiceContractIDComboBox_Label As Label
        Public Property ServiceContractIDComboBox As ComboBox
        Public Property SuggestedOwnerClientIDComboBox_Label As Label
        Public Property SuggestedOwnerClientIDComboBox As ComboBox

        ''' <summary>
        ''' Order matters at two points. _cfg is stored first because the last statement passes it
        ''' to the tab strip. Every Grid_Columns property is assigned before the Grid is created
        ''' from GetType(Grid_Columns), so the shared columns already hold these instances when the
        ''' Grid receives the type.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label() With
            {
                .Font = StyleHelper.GetFont(14, False),
                .ForeColor = Color.White,
                .Caption = "Foreign Assets (Decision)"
            }

            HeaderPanelSubTitleLabel = New Label() With
            {
                .Font = StyleHelper.GetFont(12, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is computed once, here, from WFSV.CurrentUser: a display name A with
            ' role B gives "A - B". The label does not follow a later change of user unless its
            ' caption is reset. AutoSize False with TopRight alignment keeps the text against the
            ' top-right corner of whatever size the layout gives the label.
            HeaderPanelUserInfoLabel = New Label() With
            {
                .Caption = String.Concat(WFSV.CurrentUser.DisplayName, " - ", WFSV.CurrentUser.UserRole),
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The expanded and collapsed labels share caption, font and colour. They differ only
            ' in TextOrientation, which is vertical for the collapsed one.
            FilterPanelExpandedFilterLabel = New Label() With
            {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False),
                .ForeColor = Color.White
            }

            FilterPanelCollapsedFilterLabel = New Label() With
            {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' The << and >> buttons both exist from construction. Which of them is shown is not
            ' decided in this class.
            FilterPanelCollapseButton = New Button() With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New Button() With {
                .Caption = ">>",
                .Height = 29
            }

            ' The access-key letters marked by & across this screen's buttons are F, l, C, S, v
            ' and A, all distinct. Clear marks its second letter, so it does not collide with
            ' Cancel's C.
            FilterPanelFilterButton = New Button() With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New Button() With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Color.FromArgb with three arguments makes an opaque colour from red 255, green 247
            ' and blue 91. That is close to, but not the same as, the named Color.Yellow used for
            ' the subtitle.
            Filter_ValidationLabel = New Label() With
            {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' Only these three filter-panel labels get a design permission type here. The header
            ' labels and the four filter-panel buttons keep whatever default their controls have.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.HideControl
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.HideControl
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            ' The Name "Main" matches the second argument passed to the TabStrip at the end of the
            ' constructor.
            MainTab = New Tab With {
                .Name = "Main",
                .Caption = "Foreign Assets (Decision)"
            }
            ' The tab carries the same security group that the Save, review and Apply All buttons,
            ' the editors and the Grid receive below.
            MainTab.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

            ' Cancel is the only Main-tab action button that gets no security group. Like Save, it
            ' sets DefaultTabStop to False.
            MainCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Save sets no Name, unlike the other three Main-tab buttons.
            MainSaveButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainSaveButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

            ' The Name drops the Button suffix that the property has, so any lookup by Name must
            ' use this exact string.
            ViewSalesOrderLine_ForeignAssetDecisionReviewButton = New Button() With {
                .Caption = "Foreign Decision Re&view >>",
                .Name = "ViewSalesOrderLine_ForeignAssetDecisionReview",
                .Height = 29,
                .IsDataAction = False
            }
            ViewSalesOrderLine_ForeignAssetDecisionReviewButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

            ' The Name "ApplyAll" does not match the property name either. This is the only
            ' Main-tab action button at height 23, the same height as the combo boxes.
            Main_ApplyAllButton = New Button() With {
                .Caption = "&Apply Decision To All Asset(s)",
                .Name = "ApplyAll",
                .Height = 23,
                .IsDataAction = True
            }
            Main_ApplyAllButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

            ' Required filter: IsRequired and IsFilter are both set, and the Name repeats the
            ' property name. The combo and its label both get HideControl as their design
            ' permission, as every filter combo and label does.
            AssetTypeIDFilterComboBox = New ComboBox() With {
                .Name = "AssetTypeIDFilterComboBox",
                .IsRequired = True,
                .IsFilter = True,
                .Height = 23
            }
            AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            AssetTypeIDFilterComboBox_Label = New Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Asset Type: *"
            }
            AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            ' Optional filter: there is no IsRequired and no asterisk on the label.
            AssetModelIDFilterComboBox = New ComboBox() With {
                .Name = "AssetModelIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            ' Same settings as the other filter labels; only the indentation of the initialiser
            ' differs.
            AssetModelIDFilterComboBox_Label = New Label() With {
            .IsFilterLabel = True,
            .ForeColor = Color.White,
            .Caption = "Model:"
            }
            AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            ' Second required filter: its label caption ends in an asterisk to match.
            ForeignAssetActionTextIDFilterComboBox = New ComboBox() With {
                .Name = "ForeignAssetActionTextIDFilterComboBox",
                .IsRequired = True,
                .IsFilter = True,
                .Height = 23
            }
            ForeignAssetActionTextIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            ForeignAssetActionTextIDFilterComboBox_Label = New Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Action Text: *"
            }
            ForeignAssetActionTextIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            ' Optional filter, configured like the model combo.
            CompositeBadgeLabelClientIDFilterComboBox = New ComboBox() With {
                .Name = "CompositeBadgeLabelClientIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            CompositeBadgeLabelClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            CompositeBadgeLabelClientIDFilterComboBox_Label = New Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Badge / Label:"
            }
            CompositeBadgeLabelClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            ' The only editor control given DisabledControl as its design permission. The three
            ' combo boxes below use HideControl, and none of the Main-tab labels get a design
            ' permission type at all.
            ClientNameTextBox = New NonMaskedTextBox() With {
                .Name = "ClientNameTextBox",
                .Height = 23
            }
            ClientNameTextBox.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
            ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.DisabledControl

            ClientNameTextBox_Label = New Label() With {
                .Caption = "Consignment Client:"
            }
            ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

            ' The one required editor, matched by the asterisk in its label's caption.
            ForeignAssetDecisionIDComboBox = New ComboBox() With {
               .Name = "ForeignAssetDecisionIDComboBox",
               .IsRequired = True,
               .Height = 23
           }
            ForeignAssetDecisionIDComboBox.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
            ForeignAssetDecisionIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            ForeignAssetDecisionIDComboBox_Label = New Label() With {
                .Caption = "Foreign Decision: *"
            }
            ForeignAssetDecisionIDComboBox_Label.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

            ' Optional editor with the same group and HideControl pattern as the decision combo,
            ' minus IsRequired.
            ServiceContractIDComboBox = New ComboBox() With {
                .Name = "ServiceContractIDComboBox",
                .Height = 23
            }
            ServiceContractIDComboBox.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
            ServiceContractIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            ServiceContractIDComboBox_Label = New Label() With {
                .Caption = "Service Contract:"
            }
            ServiceContractIDComboBox_Label.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

            ' Configured the same way as the service contract combo.
            SuggestedOwnerClientIDComboBox = New ComboBox() With {
                .Name = "SuggestedOwnerClientIDComboBox",
                .Height = 23
            }
            SuggestedOwnerClientIDComboBox.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
            SuggestedOwnerClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl

            SuggestedOwnerClientIDComboBox_Label = New Label() With {
                .Caption = "Suggested Owner:"
            }
            SuggestedOwnerClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

            ' The six COLUMN_ entries are named by literal strings rather than list field
            ' constants, and all are AlwaysHidden. They are identical apart from their names,
            ' except COLUMN_ERRORBUTTON, which passes 21 as the fourth argument and is pinned
            ' Left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' AssetModelID through SuggestedServiceContractID bind list fields but are
            ' AlwaysHidden with no caption. ForeignAssetActionText is the only TextBox among them;
            ' the other seven are Numeric.
            Grid_Columns.AssetModelID = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.ASSETMODELID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.ASSETTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CompositeBadgeLabelClientID = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.COMPOSITEBADGELABELCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.CONSIGNMENTCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ForeignAssetActionText = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.FOREIGNASSETACTIONTEXT, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ForeignAssetActionTextID = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.FOREIGNASSETACTIONTEXTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same SALESORDERLINEID field is passed as the third argument when the Grid is
            ' created.
            Grid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.SALESORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SuggestedServiceContractID = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.SUGGESTEDSERVICECONTRACTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible read-only columns share one pattern: a caption as the third argument,
            ' DisabledControl, a number as the eleventh and the Foreign Asset Handling group as
            ' the fourteenth. That eleventh number runs 25, 25, 50, 50, 50, 50 and 103 across
            ' serial, type, model, manufacturer, badge, label and short action text.
            Grid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.ASSETSERIALNO, ColumnType.TextBox, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.DisabledControl, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.ASSETTYPENAME, ColumnType.TextBox, "Asset Type", Nothing, PinnedColumnPosition.Left, PermissionType.DisabledControl, False, False, False, False, 25, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelName = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.ASSETMODELNAME, ColumnType.TextBox, "Model", Nothing, PinnedColumnPosition.Left, PermissionType.DisabledControl, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two Separator columns both pass 5 as the fourth argument. PostSeparator124812 is
            ' pinned Left with serial, type and model. PreSeparator124822 is pinned Right with the
            ' service contract, selection and button columns. Manufacturer, badge, label and short
            ' action text are the unpinned ones.
            Grid_Columns.PostSeparator124812 = New GridColumn("PostSeparator124812", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.DisabledControl, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.MANUFACTURERNAME, ColumnType.TextBox, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.DisabledControl, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BadgeClientName = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.BADGECLIENTNAME, ColumnType.TextBox, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.DisabledControl, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LabelClientName = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.LABELCLIENTNAME, ColumnType.TextBox, "Label", Nothing, PinnedColumnPosition.None, PermissionType.DisabledControl, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PreSeparator124822 = New GridColumn("PreSeparator124822", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.DisabledControl, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only ComboBox column. It is also the only column that fills the twentieth and
            ' twenty-first arguments, with the SERVICECONTRACTID and
            ' SERVICECONTRACTNAMEWITHDEFAULT field names from ServiceContract_SimpleList.
            Grid_Columns.ServiceContractID = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.SERVICECONTRACTID, ColumnType.ComboBox, "Service Contract", Nothing, PinnedColumnPosition.Right, PermissionType.HideControl, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAMEWITHDEFAULT, Nothing, Nothing, Nothing, Nothing)
            ' The only CheckBox column and the only one aligned MiddleCenter. With the service
            ' contract combo and the button column, it is one of the three columns using
            ' HideControl.
            Grid_Columns.IsSelected = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.ISSELECTED, ColumnType.CheckBox, "Selected?", 60, PinnedColumnPosition.Right, PermissionType.HideControl, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Carries the caption "Action Text", the same as the button column below.
            Grid_Columns.ShortForeignAssetActionText = New GridColumn(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.SHORTFOREIGNASSETACTIONTEXT, ColumnType.TextBox, "Action Text", Nothing, PinnedColumnPosition.None, PermissionType.DisabledControl, False, False, False, False, 103, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Named by a literal string rather than a list field constant. It is the only column
            ' that passes True as its seventh argument.
            Grid_Columns.ViewActionTextButton = New GridColumn("GRID_VIEWACTIONTEXTBUTTON", ColumnType.Button, "Action Text", 88, PinnedColumnPosition.Right, PermissionType.HideControl, True, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Created only after every Grid_Columns property is set. It receives the structure's
            ' type, the SALESORDERLINEID field and the same security group as the tab.
            Grid = New Grid("Grid", GetType(Grid_Columns), SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.SALESORDERLINEID, PermissionType.HideControl, False, False, False, False, False, False, "Foreign Asset Handling", False, Nothing, Nothing, Nothing, False, False)

            ' Built after MainTab exists. UseCustomKeyHandlers then receives the configuration
            ' stored at the top of the constructor.
            Tabs = New TabStrip(New List(Of Tab) From {MainTab}, "Main")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Shared properties on a structure belong to the type, not to any Fields instance.
        ''' Constructing a second Fields therefore replaces the column objects that every earlier
        ''' instance sees through Grid_Columns.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property CompositeBadgeLabelClientID As GridColumn
            Public Shared Property ConsignmentClientID As GridColumn
            Public Shared Property ForeignAssetActionText As GridColumn
            Public Shared Property ForeignAssetActionTextID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property SuggestedServiceContractID As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property PostSeparator124812 As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property BadgeClientName As GridColumn
            Public Shared Property LabelClientName As GridColumn
            Public Shared Property PreSeparator124822 As GridColumn
            Public Shared Property ServiceContractID As GridColumn
            Public Shared Property IsSelected As GridColumn
            Public Shared Property ShortForeignAssetActionText As GridColumn
            Public Shared Property ViewActionTextButton As GridColumn
        End Structure

        ''' <summary>
        ''' Assigned near the end of the constructor, after Grid_Columns is filled. Its declaration
        ''' below the nested structure has no effect on that order.
        ''' </summary>
        Public Property Grid As Grid
    End Class
End Namespace
