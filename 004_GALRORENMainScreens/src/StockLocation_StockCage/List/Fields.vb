Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports GALROREN.Common.Helpers
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace StockLocation_StockCage.List
''' <summary>
''' Builds every control of the stock cage list screen in its constructor, so all public properties
''' are assigned once New returns.
''' </summary>
Public Class Fields
    Implements IFields

#Region " Screen Fields "

    ''' <summary>
    ''' Used only to set up the tab strip's custom key handlers at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Header Info "

    ''' <summary>
    ''' Like every control property in this class, this is a public auto-property with a setter. New
    ''' fills it, but other code holding the instance can still swap the control. Its caption "Stock
    ''' Cages" is the same text as the grid tab caption and as the security group string used across
    ''' the screen.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Controls.Labels.Label

    ''' <summary>
    ''' New gives this label a font and a colour but no Caption. Its text is therefore the Label
    ''' type's default until code outside the constructor assigns one.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label

    ''' <summary>
    ''' The caption joins DisplayName and UserRole with " - ". A DisplayName of "Stores" and a
    ''' UserRole of "Admin" give "Stores - Admin". AutoSize is False and the text is aligned
    ''' TopRight.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label

#End Region

#Region " Filter Panel "

    ''' <summary>
    ''' All four filter panel buttons are built with Height 29, the same height as the four grid
    ''' panel buttons. None of the filter panel buttons gets a security group or a design
    ''' permission.
    ''' </summary>
    Public Property FilterPanelClearButton As Controls.Buttons.Button

    ''' <summary>
    ''' Declared after Clear but built before it. Only the order of the assignments in New decides
    ''' construction order, not the order of these declarations.
    ''' </summary>
    Public Property FilterPanelFilterButton As Controls.Buttons.Button

    ''' <summary>
    ''' The expanded and collapsed headings share the "Filters" caption and the GetFont(14.0F,
    ''' False, False) call that the title label also uses.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label

    ''' <summary>
    ''' Differs from the expanded heading only by TextOrientation Vertical.
    ''' </summary>
    Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label

    ''' <summary>
    ''' The captions "&lt;&lt;" and "&gt;&gt;" have no ampersand, so neither the collapse nor the
    ''' expand button has an access key.
    ''' </summary>
    Public Property FilterPanelCollapseButton As Controls.Buttons.Button

    ''' <summary>
    ''' The "&gt;&gt;" caption is also the header of the grid's edit button column. That column is a
    ''' GridColumn, not this Button.
    ''' </summary>
    Public Property FilterPanelExpandButton As Controls.Buttons.Button

    ''' <summary>
    ''' Built with an empty caption and GetFont(8.0F, True, False), the only GetFont call in the
    ''' class whose second argument is True. Its ForeColor comes from Color.FromArgb components
    ''' rather than a named colour.
    ''' </summary>
    Public Property Filter_ValidationLabel As Controls.Labels.Label

#End Region

    ''' <summary>
    ''' AppScreenID has no Implements clause, so code that works through IFields cannot reach it.
    ''' Only this concrete type exposes it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4044

    ''' <summary>
    ''' Stays Nothing until the second-to-last statement of New, which builds it from a list holding
    ''' only GridTab.
    ''' </summary>
    Public Property Tabs As TabStrip

    ''' <summary>
    ''' The strip's only tab. The string "Grid" appears three times: as this tab's Name, as the
    ''' second TabStrip argument and as the first argument of the Grid constructor.
    ''' </summary>
    Public Property GridTab As Tab

    'Grid Panel Buttons
    Public Property AddStockLocation_StockCageButton As Controls.Buttons.Button
    ''' <summary>
    ''' The grid panel button Names drop the Button suffix of their property names, for example
    ''' "ExportReport" and "AssetStorage_Add". The filter controls differ: their Name strings equal
    ''' their property names exactly.
    ''' </summary>
    Public Property ExportReportButton As Controls.Buttons.Button
    ''' <summary>
    ''' The caption says Start while the property and its Name say Add. It is one of three grid
    ''' panel buttons with IsDataAction True; the other two are Add Stock Cage and End.
    ''' </summary>
    Public Property AssetStorage_AddButton As Controls.Buttons.Button
    ''' <summary>
    ''' Paired with the Start button through the shared "Asset Storage" literal. The two Names
    ''' differ only in the part after the underscore.
    ''' </summary>
    Public Property AssetStorage_EndButton As Controls.Buttons.Button

    'Filter Panel Filters
    Public Property FilterStockLocationStatusIDFilterComboBox As ComboBox
    ''' <summary>
    ''' Each filter control has a Label property named by adding _Label. There are 23 such pairs:
    ''' twelve combo boxes, two NonMaskedTextBox, four check boxes and five date pickers. New builds
    ''' them in the order they are declared here.
    ''' </summary>
    Public Property FilterStockLocationStatusIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Partners the StockLocationName grid column. This filter's label caption "Stock Cage Ref:" is
    ''' that column's header with a colon added.
    ''' </summary>
    Public Property StockLocationNameFilterTextBox As NonMaskedTextBox
    Public Property StockLocationNameFilterTextBox_Label As Label
    ''' <summary>
    ''' Shares its stem with the hidden LocationID column. The visible location text sits in the
    ''' LocationName column, headed "Location", the same word as this filter's label caption.
    ''' </summary>
    Public Property LocationIDFilterComboBox As ComboBox
    Public Property LocationIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Its label reads "Stock Location:", and the visible StockLocationStockLocationName column
    ''' splits the same two words over two header lines.
    ''' </summary>
    Public Property StockLocationStockLocationIDFilterComboBox As ComboBox
    Public Property StockLocationStockLocationIDFilterComboBox_Label As Label
    ''' <summary>
    ''' The second of the two free-text filters, and the only filter whose permissions depend on
    ''' APSV.AppInstance.
    ''' </summary>
    Public Property HandlingUnitStockLocationNameFilterTextBox As NonMaskedTextBox
    Public Property HandlingUnitStockLocationNameFilterTextBox_Label As Label
    ''' <summary>
    ''' A check box filter. The grid's IsInternal column, which has the same stem, is a NoAccess
    ''' CheckBox column.
    ''' </summary>
    Public Property IsInternalFilterCheckBox As CheckBox
    Public Property IsInternalFilterCheckBox_Label As Label
    ''' <summary>
    ''' Matches the hidden ConsignmentClientID column and the visible ConsignmentClientName column,
    ''' which is headed "Consignment" and "Client" on two lines.
    ''' </summary>
    Public Property ConsignmentClientIDFilterComboBox As ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As Label
    ''' <summary>
    ''' The label caption "Owner:" matches the header "Owner" of the StockCageOwnerClientName
    ''' column.
    ''' </summary>
    Public Property StockCageOwnerClientIDFilterComboBox As ComboBox
    Public Property StockCageOwnerClientIDFilterComboBox_Label As Label
    ''' <summary>
    ''' The visible StockCageReturnReasonName column shows the name for this same stem, with
    ''' "Return" and "Reason" on two header lines.
    ''' </summary>
    Public Property StockCageReturnReasonIDFilterComboBox As ComboBox
    Public Property StockCageReturnReasonIDFilterComboBox_Label As Label
    ''' <summary>
    ''' The filter and its hidden column use the stem AssetTypeID, without the StockCage prefix. The
    ''' visible name column is StockCageAssetTypeName, so a search for one spelling misses the
    ''' other.
    ''' </summary>
    Public Property AssetTypeIDFilterComboBox As ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Label "Service Contract:". The visible StockCageServiceContractName column header puts the
    ''' same two words on separate lines.
    ''' </summary>
    Public Property StockCageServiceContractIDFilterComboBox As ComboBox
    Public Property StockCageServiceContractIDFilterComboBox_Label As Label
    ''' <summary>
    ''' One of only two filter controls that join a security group. Its label does not join it.
    ''' </summary>
    Public Property IsStockCageForeignAssetFilterCheckBox As CheckBox
    Public Property IsStockCageForeignAssetFilterCheckBox_Label As Label
    ''' <summary>
    ''' Label caption "Repat Assets?:". The matching grid column is IsStockCageRepatriation, a
    ''' NoAccess CheckBox column.
    ''' </summary>
    Public Property IsStockCageRepatriationFilterCheckBox As CheckBox
    Public Property IsStockCageRepatriationFilterCheckBox_Label As Label
    ''' <summary>
    ''' The label caption "Model:" is the same word as the header of the StockCageAssetModelName
    ''' column.
    ''' </summary>
    Public Property StockCageAssetModelIDFilterComboBox As ComboBox
    Public Property StockCageAssetModelIDFilterComboBox_Label As Label
    Public Property StockCageModelGroupIDFilterComboBox As ComboBox
    Public Property StockCageModelGroupIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Filters on asset status. This is separate from the stock cage status combo at the top of the
    ''' list, whose stem matches FilterStockLocationStatusID instead.
    ''' </summary>
    Public Property StockCageAssetStatusIDFilterComboBox As ComboBox
    Public Property StockCageAssetStatusIDFilterComboBox_Label As Label
    ''' <summary>
    ''' The other filter control with its own security group, "Failure Categories". Its label reads
    ''' "Failure Category:", while the grid header adds "Critical" as a first line.
    ''' </summary>
    Public Property StockCageFailureCategoryIDFilterComboBox As ComboBox
    Public Property StockCageFailureCategoryIDFilterComboBox_Label As Label
    ''' <summary>
    ''' A single date picker, not a From and To pair like the stocktake filters. The only
    ''' Grid_Columns entry named with Added is AddedText, a Text column headed "Created By".
    ''' </summary>
    Public Property AddedDateFilterDatePicker As Controls.DateTimePickers.DatePicker
    Public Property AddedDateFilterDatePicker_Label As Label
    ''' <summary>
    ''' Its label says "Last Stocktake Date From:". It partners the LastNonAssetAuditStocktakeDate
    ''' column, headed "Last" and "Stocktake Date".
    ''' </summary>
    Public Property LastNonAssetAuditStocktakeDateFromFilterDatePicker As Controls.DateTimePickers.DatePicker
    Public Property LastNonAssetAuditStocktakeDateFromFilterDatePicker_Label As Label
    Public Property LastNonAssetAuditStocktakeDateToFilterDatePicker As Controls.DateTimePickers.DatePicker
    Public Property LastNonAssetAuditStocktakeDateToFilterDatePicker_Label As Label
    ''' <summary>
    ''' The captions for this range say "Last Asset Audit Date", which matches the header of the
    ''' LastAssetAuditStocktakeDate column.
    ''' </summary>
    Public Property LastAssetAuditStocktakeDateFromFilterDatePicker As Controls.DateTimePickers.DatePicker
    Public Property LastAssetAuditStocktakeDateFromFilterDatePicker_Label As Label
    Public Property LastAssetAuditStocktakeDateToFilterDatePicker As Controls.DateTimePickers.DatePicker
    Public Property LastAssetAuditStocktakeDateToFilterDatePicker_Label As Label
    ''' <summary>
    ''' The last filter built. Its check box stem matches the NoAccess IsActive CheckBox column.
    ''' </summary>
    Public Property IsActiveFilterCheckBox As CheckBox
    Public Property IsActiveFilterCheckBox_Label As Label

    ' Grid
    Public Property Grid() As Controls.Grids.Grid

#End Region

#Region " Constructor "

    ''' <summary>
    ''' The steps run in a fixed order. Labels and buttons come first, then the filters and the
    ''' shared grid columns. Next comes the grid built from the column type, then the tab strip
    ''' holding the grid tab, and last the key handlers on that strip.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        ' The field is ReadOnly, so only a constructor can set it. Nothing here checks
        ' configuration for Nothing; the value reaches Tabs.UseCustomKeyHandlers unchanged in the
        ' last statement.
        _cfg = configuration

        'Header 
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Stock Cages"}
        ' Of the three header labels, only this one uses GetFont(12.0F, False, False) and
        ' Color.Yellow; the other two use white.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
        ' The caption is read from WFSV.CurrentUser once, when Fields is built. It does not follow
        ' a later change of current user.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        'Filter Panel
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White}
        ' Both headings are built before the Hidden settings further down. Those settings read
        ' each label's ControlPermissions, which would fail on a property that was still Nothing.
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' Collapse and expand are built before Filter and Clear. No button in this class is hidden
        ' from design view.
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        ' Both panel toggles get only a caption and a height. No Name is set on them, unlike the
        ' grid panel buttons.
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' The ampersand sets the access key: Alt+F here and Alt+L for Clear. With A, X and K on
        ' the grid panel buttons, these letters must stay distinct across the screen so each Alt
        ' key reaches one button.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        ' With Filter this completes the four filter panel buttons. Neither Filter nor Clear has a
        ' Name.
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption and is hidden from design view below, along with the two
        ' filter headings.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        'Prevent label from being rendered to design view
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' Each label carries its own DesignPermissionType on its own ControlPermissions, so every
        ' control that should stay out of design view needs its own line.
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' Among the header and filter panel controls, only these three labels get a
        ' DesignPermissionType. The header labels and all buttons keep their defaults.
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

        'Main Tabs Init
        GridTab = New Tab With {.Name = "Grid", .Caption = "Stock Cages"}
        ' The tab's Name "Grid" is repeated as a literal where the TabStrip is built at the end of
        ' the constructor, so rename both together. Its group "Stock Cages" is also the group of
        ' the export button, the grid and every visible column.
        GridTab.ControlPermissions.SecurityGroup = "Stock Cages"

        ' Grid Panel Buttons
        AddStockLocation_StockCageButton = New Controls.Buttons.Button With
            {.Caption = "&Add Stock Cage", .Name = "AddStockLocation_StockCage", .Height = 29, .IsDataAction = True}

        ' Adding needs the separate "Stock Cage Add" group. Export below shares the screen-wide
        ' "Stock Cages" group.
        AddStockLocation_StockCageButton.ControlPermissions.SecurityGroup = "Stock Cage Add"

        ' Export is the only grid panel button with IsDataAction False.
        ExportReportButton = New Controls.Buttons.Button With
            {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}

        ' "Stock Cages" is written as a separate literal for GridTab, this button, the Grid and
        ' each visible column, not shared through a constant. Changing the group means changing
        ' every copy.
        ExportReportButton.ControlPermissions.SecurityGroup = "Stock Cages"

        'Grid Panel Buttons
        AssetStorage_AddButton = New Controls.Buttons.Button With
            {.Caption = "Start Stock Cage Storage", .Name = "AssetStorage_Add", .Height = 29, .IsDataAction = True}

        ' Start and end share the "Asset Storage" group, so one group setting covers both. The
        ' start caption has no ampersand, so unlike End (Alt+K) it has no access key.
        AssetStorage_AddButton.ControlPermissions.SecurityGroup = "Asset Storage"

        ' Each grid panel button's SecurityGroup is set on the line after its New, because the
        ' property is Nothing until the button exists.
        AssetStorage_EndButton = New Controls.Buttons.Button With
            {.Caption = "End Stoc&k Cage Storage", .Name = "AssetStorage_End", .Height = 29, .IsDataAction = True}

        ' This is the same "Asset Storage" literal as on the Start button. Change both together,
        ' or the two buttons no longer carry the same group string.
        AssetStorage_EndButton.ControlPermissions.SecurityGroup = "Asset Storage"

        'Filter Panel Filters
        FilterStockLocationStatusIDFilterComboBox = New ComboBox With {.Name = "FilterStockLocationStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' Every filter control and its label is hidden from design view, like the header labels
        ' above, and a new filter needs the same setting on both. The Name strings repeat the
        ' property names, and the compiler does not check them, so a property rename must update
        ' the string too.
        FilterStockLocationStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' The label caption is "Stock Cage Status:", while the status name column in the grid is
        ' headed just "Status".
        FilterStockLocationStatusIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Cage Status:"}
        ' The plain filter pattern has four steps: build the control, hide it, build its label,
        ' then hide the label.
        FilterStockLocationStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' This is the only filter with placeholder text.
        StockLocationNameFilterTextBox = New NonMaskedTextBox With {.Name = "StockLocationNameFilterTextBox", .IsFilter = True, .Height = 23, .PlaceholderText = "Super Filter"}
        StockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockLocationNameFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Cage Ref:"}
        StockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' Combo boxes get only Name, IsFilter and Height 23 here. New sets no items or data source
        ' on any of them.
        LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        LocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location:"}
        LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockLocationStockLocationIDFilterComboBox = New ComboBox With {.Name = "StockLocationStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockLocationStockLocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Location:"}
        StockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' Both text boxes are NonMaskedTextBox with Height 23, the height every filter control
        ' gets.
        HandlingUnitStockLocationNameFilterTextBox = New NonMaskedTextBox With {.Name = "HandlingUnitStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
        ' The Hidden design setting comes before the app-instance check. In VELDEVIK the box
        ' therefore carries both DesignPermissionType Hidden and AppInstancePermissionType
        ' Readonly, which are two separate properties.
        HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' The handling unit filter is made read-only only in the VELDEVIK app instance. Every
        ' other instance leaves AppInstancePermissionType at the control's own default. The label
        ' below gets only the design-view setting.
        If APSV.AppInstance = GALROREN.Common.DAL.Constants.Enums.DBAppInstance.VELDEVIK Then
            ' The check runs once, inside New, so this setting follows whatever APSV.AppInstance
            ' reports when this Fields is built.
            HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.AppInstancePermissionType = Security.PermissionType.Readonly
        End If
        ' Built after the If block, so the label exists in every app instance. Only the text box
        ' is affected by the check.
        HandlingUnitStockLocationNameFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Handling Unit:"}
        HandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' Check boxes take the same Name, IsFilter and Height 23 initializer as the combo boxes
        ' and text boxes.
        IsInternalFilterCheckBox = New CheckBox With {.Name = "IsInternalFilterCheckBox", .IsFilter = True, .Height = 23}
        IsInternalFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsInternalFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Internal Use Only?:"}
        IsInternalFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ConsignmentClientIDFilterComboBox = New ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ConsignmentClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
        ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageOwnerClientIDFilterComboBox = New ComboBox With {.Name = "StockCageOwnerClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockCageOwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageOwnerClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Owner:"}
        StockCageOwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageReturnReasonIDFilterComboBox = New ComboBox With {.Name = "StockCageReturnReasonIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockCageReturnReasonIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageReturnReasonIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Return Reason:"}
        StockCageReturnReasonIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        AssetTypeIDFilterComboBox = New ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        AssetTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageServiceContractIDFilterComboBox = New ComboBox With {.Name = "StockCageServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockCageServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageServiceContractIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Contract:"}
        StockCageServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' Here the SecurityGroup line falls between the New and the Hidden setting. The failure
        ' category combo further down uses the same three-line shape for its control.
        IsStockCageForeignAssetFilterCheckBox = New CheckBox With {.Name = "IsStockCageForeignAssetFilterCheckBox", .IsFilter = True, .Height = 23}
        ' Only the checkbox joins the "Foreign Asset Handling" group. Its label is built like the
        ' other filter labels, with no security group.
        IsStockCageForeignAssetFilterCheckBox.ControlPermissions.SecurityGroup = "Foreign Asset Handling"
        IsStockCageForeignAssetFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' The label is built after both control settings, as in the plain four-step pattern.
        IsStockCageForeignAssetFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Foreign Assets?:"}
        IsStockCageForeignAssetFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsStockCageRepatriationFilterCheckBox = New CheckBox With {.Name = "IsStockCageRepatriationFilterCheckBox", .IsFilter = True, .Height = 23}
        IsStockCageRepatriationFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsStockCageRepatriationFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Repat Assets?:"}
        IsStockCageRepatriationFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageAssetModelIDFilterComboBox = New ComboBox With {.Name = "StockCageAssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockCageAssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageAssetModelIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
        StockCageAssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageModelGroupIDFilterComboBox = New ComboBox With {.Name = "StockCageModelGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockCageModelGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageModelGroupIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model Group:"}
        StockCageModelGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageAssetStatusIDFilterComboBox = New ComboBox With {.Name = "StockCageAssetStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockCageAssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageAssetStatusIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Status:"}
        StockCageAssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' Built with the same initializer as the other combos; only the SecurityGroup on the next
        ' line sets it apart.
        StockCageFailureCategoryIDFilterComboBox = New ComboBox With {.Name = "StockCageFailureCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' Only the combo box joins the "Failure Categories" group. Its label carries no security
        ' group.
        StockCageFailureCategoryIDFilterComboBox.ControlPermissions.SecurityGroup = "Failure Categories"
        StockCageFailureCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        StockCageFailureCategoryIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Failure Category:"}
        StockCageFailureCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' "01/01/1900" and "01/01/2050" read the same whether CDate parses day-first or
        ' month-first, so these bounds do not shift with the current culture. The display format
        ' is fixed day-first, so 03/04 in the box always means the third day of the fourth month.
        ' No date after the 2050 maximum can be picked.
        AddedDateFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "AddedDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        AddedDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' The caption says "Created Date:" although the property name says Added.
        AddedDateFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Created Date:"}
        AddedDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' Each stocktake range is two separate pickers with the same bounds. Nothing here checks
        ' that the From value is on or before the To value.
        LastNonAssetAuditStocktakeDateFromFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "LastNonAssetAuditStocktakeDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        LastNonAssetAuditStocktakeDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        LastNonAssetAuditStocktakeDateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Last Stocktake Date From:"}
        LastNonAssetAuditStocktakeDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' Apart from its Name, this picker's initializer matches the From picker's: the same
        ' FormatString, bounds, IsFilter and Height.
        LastNonAssetAuditStocktakeDateToFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "LastNonAssetAuditStocktakeDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        LastNonAssetAuditStocktakeDateToFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        LastNonAssetAuditStocktakeDateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Last Stocktake Date To:"}
        LastNonAssetAuditStocktakeDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        ' The asset audit range follows the non-asset range, and each range builds its From picker
        ' before its To picker.
        LastAssetAuditStocktakeDateFromFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "LastAssetAuditStocktakeDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        LastAssetAuditStocktakeDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        LastAssetAuditStocktakeDateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Last Asset Audit Date From:"}
        LastAssetAuditStocktakeDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        LastAssetAuditStocktakeDateToFilterDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "LastAssetAuditStocktakeDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        LastAssetAuditStocktakeDateToFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        LastAssetAuditStocktakeDateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Last Asset Audit Date To:"}
        LastAssetAuditStocktakeDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsActiveFilterCheckBox = New CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
        IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        IsActiveFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Active Only?:"}
        ' This is the last design-view setting in New. After it, only the grid columns, the grid,
        ' the tab strip and the key handlers remain.
        IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

        '' grid
        ''Add any custom PINNED columns together
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The COLUMN_ entries use literal names, not field constants, and are all NoAccess Text
        ' columns. COLUMN_ERRORBUTTON is the only one of them given a width (21) and a pinned
        ' position (Left).
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Like ISVALID and HASCHANGED, this column has no header text in the third argument and no
        ' security group in the fourteenth.
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' COLUMN_ERRORFLAG and COLUMN_ERRORTEXT leave width at Nothing and pinning at None. Only
        ' the error button between them differs.
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is a Text column despite its name. The two button columns at the end of the list
        ' use ColumnType.Button.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' These names come from constants on StockLocation_StockCageList.Fields, a different type
        ' from this class despite the shared simple name. Renaming a constant there changes what
        ' this column binds to. The ID and flag columns from here to TrafficLightID are all
        ' NoAccess, unlike the Readonly display columns from StockLocationName on.
        Grid_Columns.AssetTypeID = New GridColumn(StockLocation_StockCageList.Fields.ASSETTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The hidden ID and flag columns are assigned in alphabetical order of property name, from
        ' AssetTypeID to TrafficLightID. Apart from name and type, they pass exactly the same
        ' arguments as the COLUMN_ entries.
        Grid_Columns.ConsignmentClientID = New GridColumn(StockLocation_StockCageList.Fields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterStockLocationStatusID = New GridColumn(StockLocation_StockCageList.Fields.FILTERSTOCKLOCATIONSTATUSID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The four Is columns are the only CheckBox columns. Each shares its stem with one of the
        ' four check box filters.
        Grid_Columns.IsActive = New GridColumn(StockLocation_StockCageList.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsInternal = New GridColumn(StockLocation_StockCageList.Fields.ISINTERNAL, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsStockCageForeignAsset = New GridColumn(StockLocation_StockCageList.Fields.ISSTOCKCAGEFOREIGNASSET, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsStockCageRepatriation = New GridColumn(StockLocation_StockCageList.Fields.ISSTOCKCAGEREPATRIATION, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' LocationID, AssetTypeID and ConsignmentClientID carry no StockCage prefix, unlike the
        ' seven StockCage…ID columns.
        Grid_Columns.LocationID = New GridColumn(StockLocation_StockCageList.Fields.LOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageAssetModelID = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEASSETMODELID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageAssetStatusID = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEASSETSTATUSID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageFailureCategoryID = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEFAILURECATEGORYID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageModelGroupID = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEMODELGROUPID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageOwnerClientID = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEOWNERCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageReturnReasonID = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGERETURNREASONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageServiceContractID = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGESERVICECONTRACTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' No filter control shares this stem. TrafficLightID is the other hidden ID without a
        ' matching filter.
        Grid_Columns.StockLocationID = New GridColumn(StockLocation_StockCageList.Fields.STOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockLocationStockLocationID = New GridColumn(StockLocation_StockCageList.Fields.STOCKLOCATIONSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The last of the eighteen hidden columns. The next column assigned is the first one with
        ' header text.
        Grid_Columns.TrafficLightID = New GridColumn(StockLocation_StockCageList.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Together with COLUMN_ERRORBUTTON and the separator after it, this makes three columns
        ' pinned Left.
        Grid_Columns.StockLocationName = New GridColumn(StockLocation_StockCageList.Fields.STOCKLOCATIONNAME, ColumnType.Text, "Stock Cage Ref", Nothing, PinnedColumnPosition.Left, Security.PermissionType.Readonly, False, False, False, False, 75, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A separator is a 5-pixel column whose literal name repeats its property name. A new
        ' separator needs a name no other column uses.
        Grid_Columns.PostSeparator106812 = New GridColumn("PostSeparator106812", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Header "Location", with 50 in the eleventh argument and the fourth argument left
        ' Nothing. No column in the grid sets both the fourth and the eleventh argument.
        Grid_Columns.LocationName = New GridColumn(StockLocation_StockCageList.Fields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header over two lines. Only the first line counts toward the header
        ' text a reader sees at a glance.
        Grid_Columns.StockLocationStockLocationName = New GridColumn(StockLocation_StockCageList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "Stock" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 75, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This column is Readonly in every instance. The HandlingUnitStockLocationName filter text
        ' box becomes read-only only in the VELDEVIK instance.
        Grid_Columns.HandlingUnitStockLocationName = New GridColumn(StockLocation_StockCageList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "Handling" & vbCrLf & "Unit", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 75, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "n0" shows whole numbers with group separators and no decimals, so 12345 shows as
        ' "12,345" under an English culture. Of the two counts, only AssetCount adds a Sum
        ' summary, so layer counts are not totalled.
        Grid_Columns.LayerCount = New GridColumn(StockLocation_StockCageList.Fields.LAYERCOUNT, ColumnType.Integer, "No of" & vbCrLf & "Layers", 60, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' The Sum summary also uses "n0", so rows of 1200 and 34 assets total as "1,234".
        Grid_Columns.AssetCount = New GridColumn(StockLocation_StockCageList.Fields.ASSETCOUNT, ColumnType.Integer, "No of" & vbCrLf & "Assets", 60, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Unpinned, unlike the first separator. At 5 wide it splits the two counts from the work
        ' flow and consignment columns.
        Grid_Columns.PostSeparator103669 = New GridColumn("PostSeparator103669", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The eleventh argument 25 recurs on the return reason, asset type and AddedText columns.
        ' The only other values used there are 50 and 75.
        Grid_Columns.WorkFlowTypeName = New GridColumn(StockLocation_StockCageList.Fields.WORKFLOWTYPENAME, ColumnType.Text, "Work Flow", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 25, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The last column before PostSeparator111740, so the work flow and consignment client
        ' columns form one block between two separators.
        Grid_Columns.ConsignmentClientName = New GridColumn(StockLocation_StockCageList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The third of seven separators. All seven use ColumnType.Separator, width 5, Readonly and
        ' no security group.
        Grid_Columns.PostSeparator111740 = New GridColumn("PostSeparator111740", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Opens a block of eight Text name columns that runs to the failure category column.
        Grid_Columns.StockCageOwnerClientName = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEOWNERCLIENTNAME, ColumnType.Text, "Owner", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageReturnReasonName = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGERETURNREASONNAME, ColumnType.Text, "Return" & vbCrLf & "Reason", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 25, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Header "Asset" and "Type"; the related filter and hidden ID use the stem AssetTypeID.
        Grid_Columns.StockCageAssetTypeName = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEASSETTYPENAME, ColumnType.Text, "Asset" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 25, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageAssetStatusName = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEASSETSTATUSNAME, ColumnType.Text, "Asset" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageServiceContractName = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGESERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageAssetModelName = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockCageModelGroupName = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEMODELGROUPNAME, ColumnType.Text, "Model" & vbCrLf & "Group", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The header splits "Critical" from "Failure Category". This is the last of the eight name
        ' columns before PreSeparator130974.
        Grid_Columns.StockCageFailureCategoryName = New GridColumn(StockLocation_StockCageList.Fields.STOCKCAGEFAILURECATEGORYNAME, ColumnType.Text, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A Pre and a Post separator bracket the day and date block: this one before it and
        ' PostSeparator130977 after it.
        Grid_Columns.PreSeparator130974 = New GridColumn("PreSeparator130974", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The day counts are right-aligned Integer columns in "n0", like the counts above. The two
        ' date columns after them are Text columns given "dd MMM yyyy": a two-digit day, an
        ' abbreviated month name and a four-digit year.
        Grid_Columns.DaysSinceLastAssetAuditStocktake = New GridColumn(StockLocation_StockCageList.Fields.DAYSSINCELASTASSETAUDITSTOCKTAKE, ColumnType.Integer, "Days Since" & vbCrLf & "Last Asset Audit", 60, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Width 60 and MiddleRight, the same as the two count columns. Unlike AssetCount, neither
        ' day column has a summary.
        Grid_Columns.DaysSinceLastNonAssetAuditStocktake = New GridColumn(StockLocation_StockCageList.Fields.DAYSSINCELASTNONASSETAUDITSTOCKTAKE, ColumnType.Integer, "Days Since" & vbCrLf & "Last Stocktake", 60, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Width 90 and MiddleCenter. These two date columns are the only MiddleCenter columns in
        ' the grid.
        Grid_Columns.LastAssetAuditStocktakeDate = New GridColumn(StockLocation_StockCageList.Fields.LASTASSETAUDITSTOCKTAKEDATE, ColumnType.Text, "Last" & vbCrLf & "Asset Audit Date", 90, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ' Partners the LastNonAssetAuditStocktakeDate From and To filter pickers. Those pickers
        ' show "dd/MM/yyyy", while this column formats with "dd MMM yyyy".
        Grid_Columns.LastNonAssetAuditStocktakeDate = New GridColumn(StockLocation_StockCageList.Fields.LASTNONASSETAUDITSTOCKTAKEDATE, ColumnType.Text, "Last" & vbCrLf & "Stocktake Date", 90, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.PostSeparator130977 = New GridColumn("PostSeparator130977", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Follows PostSeparator130977 directly, so two 5-wide separators give 10 of separation
        ' between the date block and AddedText.
        Grid_Columns.PreSeparator112506 = New GridColumn("PreSeparator112506", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Header "Created By". This is the last unpinned column; every column assigned after it is
        ' pinned Right.
        Grid_Columns.AddedText = New GridColumn(StockLocation_StockCageList.Fields.ADDEDTEXT, ColumnType.Text, "Created By", Nothing, PinnedColumnPosition.None, Security.PermissionType.Readonly, False, False, False, False, 25, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This separator, the status column and both button columns are pinned Right, so status
        ' and row actions stay in view while the middle columns scroll.
        Grid_Columns.PreSeparator125827 = New GridColumn("PreSeparator125827", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, Security.PermissionType.Readonly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Header "Status". Its filter counterpart is the combo labelled "Stock Cage Status:",
        ' whose stem matches the hidden FilterStockLocationStatusID column.
        Grid_Columns.StockLocationStatusName = New GridColumn(StockLocation_StockCageList.Fields.STOCKLOCATIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, Security.PermissionType.Readonly, False, False, False, False, 50, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The two button columns use literal GRID_ names, not field constants, and share the
        ' Hidden permission given to the grid itself.
        Grid_Columns.PrintLabelButton = New GridColumn("GRID_PRINTLABELBUTTON", ColumnType.Button, "Print Label", 88, PinnedColumnPosition.Right, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Its seventh argument is True, the only True in that position across all 55 columns; the
        ' Print Label column passes False there. Its width of 29 matches the Height 29 of the
        ' panel buttons.
        Grid_Columns.EditStockLocation_StockCageButton = New GridColumn("GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, Security.PermissionType.Hidden, True, False, False, False, Nothing, Nothing, Nothing, "Stock Cages", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The grid gets the Grid_Columns type, not the column objects. Every Shared property above
        ' must therefore be assigned before this line, or on the first construction the grid would
        ' find them still Nothing. The key argument is the same STOCKLOCATIONID constant the
        ' hidden StockLocationID column is built with. After this the tab strip is built around
        ' GridTab, and UseCustomKeyHandlers can only be called once that strip exists.
        Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), StockLocation_StockCageList.Fields.STOCKLOCATIONID, Security.PermissionType.Hidden, False, False, True, False, True, False, "Stock Cages", False, Nothing, Nothing, Nothing, False, False)

        'Tabs Final Prep
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")

        'Apply control keyboard handlers
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' Every column sits in a Shared property, so the columns belong to the type and not to a
    ''' Fields instance. Each new Fields replaces all of them, and any screen still holding an
    ''' earlier Fields then sees the newer GridColumn objects.
    ''' </summary>
    Friend Structure Grid_Columns

        ''' <summary>
        ''' Every property here is Nothing until the first Fields is constructed. The properties are
        ''' declared in the order New assigns them. No instance of this Structure is created here;
        ''' the grid receives the type through GetType.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn

        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn

        ''' <summary>
        ''' Eighteen NoAccess columns follow, declared in alphabetical order, matching the
        ''' assignment block in New.
        ''' </summary>
        Public Shared Property AssetTypeID As Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientID As Controls.Grids.GridColumn
        Public Shared Property FilterStockLocationStatusID As Controls.Grids.GridColumn
        Public Shared Property IsActive As Controls.Grids.GridColumn
        Public Shared Property IsInternal As Controls.Grids.GridColumn
        Public Shared Property IsStockCageForeignAsset As Controls.Grids.GridColumn
        Public Shared Property IsStockCageRepatriation As Controls.Grids.GridColumn
        Public Shared Property LocationID As Controls.Grids.GridColumn
        Public Shared Property StockCageAssetModelID As Controls.Grids.GridColumn
        Public Shared Property StockCageAssetStatusID As Controls.Grids.GridColumn
        Public Shared Property StockCageFailureCategoryID As Controls.Grids.GridColumn
        Public Shared Property StockCageModelGroupID As Controls.Grids.GridColumn
        Public Shared Property StockCageOwnerClientID As Controls.Grids.GridColumn
        Public Shared Property StockCageReturnReasonID As Controls.Grids.GridColumn
        Public Shared Property StockCageServiceContractID As Controls.Grids.GridColumn
        ''' <summary>
        ''' Holds the column built from STOCKLOCATIONID, the same constant the Grid constructor
        ''' receives as its key argument.
        ''' </summary>
        Public Shared Property StockLocationID As Controls.Grids.GridColumn
        Public Shared Property StockLocationStockLocationID As Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As Controls.Grids.GridColumn

        ''' <summary>
        ''' Assigned first among the visible columns, with the header "Stock Cage Ref".
        ''' </summary>
        Public Shared Property StockLocationName As Controls.Grids.GridColumn

        ''' <summary>
        ''' The only separator pinned Left. Five other separators are unpinned and one is pinned
        ''' Right.
        ''' </summary>
        Public Shared Property PostSeparator106812 As Controls.Grids.GridColumn

        Public Shared Property LocationName As Controls.Grids.GridColumn
        Public Shared Property StockLocationStockLocationName As Controls.Grids.GridColumn
        Public Shared Property HandlingUnitStockLocationName As Controls.Grids.GridColumn
        Public Shared Property LayerCount As Controls.Grids.GridColumn
        Public Shared Property AssetCount As Controls.Grids.GridColumn

        Public Shared Property PostSeparator103669 As Controls.Grids.GridColumn

        Public Shared Property WorkFlowTypeName As Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientName As Controls.Grids.GridColumn

        Public Shared Property PostSeparator111740 As Controls.Grids.GridColumn

        ''' <summary>
        ''' Eight Text name columns follow, each Readonly and in the "Stock Cages" group.
        ''' </summary>
        Public Shared Property StockCageOwnerClientName As Controls.Grids.GridColumn
        Public Shared Property StockCageReturnReasonName As Controls.Grids.GridColumn
        Public Shared Property StockCageAssetTypeName As Controls.Grids.GridColumn
        Public Shared Property StockCageAssetStatusName As Controls.Grids.GridColumn
        Public Shared Property StockCageServiceContractName As Controls.Grids.GridColumn
        Public Shared Property StockCageAssetModelName As Controls.Grids.GridColumn
        Public Shared Property StockCageModelGroupName As Controls.Grids.GridColumn
        Public Shared Property StockCageFailureCategoryName As Controls.Grids.GridColumn

        Public Shared Property PreSeparator130974 As Controls.Grids.GridColumn

        ''' <summary>
        ''' Two Integer day counts followed by two Text date columns.
        ''' </summary>
        Public Shared Property DaysSinceLastAssetAuditStocktake As Controls.Grids.GridColumn
        Public Shared Property DaysSinceLastNonAssetAuditStocktake As Controls.Grids.GridColumn
        Public Shared Property LastAssetAuditStocktakeDate As Controls.Grids.GridColumn
        Public Shared Property LastNonAssetAuditStocktakeDate As Controls.Grids.GridColumn

        ''' <summary>
        ''' Declared back to back with PreSeparator112506, matching the two consecutive separators
        ''' in New.
        ''' </summary>
        Public Shared Property PostSeparator130977 As Controls.Grids.GridColumn

        Public Shared Property PreSeparator112506 As Controls.Grids.GridColumn
        ''' <summary>
        ''' AddedText is the only column between PreSeparator112506 and the right-pinned block.
        ''' </summary>
        Public Shared Property AddedText As Controls.Grids.GridColumn

        ''' <summary>
        ''' The first of the four right-pinned columns.
        ''' </summary>
        Public Shared Property PreSeparator125827 As Controls.Grids.GridColumn

        ''' <summary>
        ''' Status sits between the right-pinned separator and the two button columns.
        ''' </summary>
        Public Shared Property StockLocationStatusName As Controls.Grids.GridColumn

        'Quick Action Button Columns
        Public Shared Property PrintLabelButton As Controls.Grids.GridColumn

        'Edit Menu Button Columns
        Public Shared Property EditStockLocation_StockCageButton As Controls.Grids.GridColumn

    End Structure

#End Region

End Class
End Namespace
