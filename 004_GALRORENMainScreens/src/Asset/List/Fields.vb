Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Constants
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Asset.List
    ''' <summary>
    ''' Builds every control, grid column and the tab strip of the asset list screen in its
    ''' constructor; nothing is laid out or bound here. Only the header, filter panel, AppScreenID
    ''' and Tabs members implement IFields. The filter controls, GridTab, ExportAssetsReportButton
    ''' and Grid are reached through the concrete type.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only to hand to Tabs.UseCustomKeyHandlers at the end of New; no other member of
        ''' this class reads it. Being ReadOnly, only the constructor can assign it, and a Nothing
        ''' configuration is stored as given and passed on to that call without a check.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Header"

        ''' <summary>
        ''' The three header labels differ in size and colour. The title is 14-point white with the
        ''' fixed caption Assets. The subtitle is 12-point yellow and gets no caption anywhere in
        ''' this class. The user line is 8.25-point white and right-aligned.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label
        Public Property HeaderPanelSubTitleLabel As Labels.Label
        Public Property HeaderPanelUserInfoLabel As Labels.Label

#End Region

#Region "FilterPanel"

        ''' <summary>
        ''' Both buttons are 29 high, with the access keys F and L taken from their captions. This
        ''' class creates them but attaches no click handlers, so filtering and clearing are not
        ''' carried out by code here.
        ''' </summary>
        Public Property FilterPanelClearButton As Buttons.Button
        Public Property FilterPanelFilterButton As Buttons.Button

        ''' <summary>
        ''' The expanded and collapsed labels carry the same caption, Filters, in the same 14-point
        ''' white font. Only the collapsed one sets TextOrientation to Vertical, so its text runs
        ''' top to bottom instead of left to right.
        ''' </summary>
        Public Property FilterPanelExpandedFilterLabel As Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As Labels.Label

        ''' <summary>
        ''' Collapse shows &lt;&lt; and Expand shows &gt;&gt;, and both are 29 high like the other
        ''' panel buttons. Neither caption contains an ampersand, so neither button has an access
        ''' key.
        ''' </summary>
        Public Property FilterPanelCollapseButton As Buttons.Button
        Public Property FilterPanelExpandButton As Buttons.Button

        ''' <summary>
        ''' Starts with an empty caption, in bold pale yellow. No code in this class writes a
        ''' message to it after construction.
        ''' </summary>
        Public Property Filter_ValidationLabel As Labels.Label

#End Region

#Region "Screen"

        ''' <summary>
        ''' The initializer value 4048 is applied before the constructor body runs, and New never
        ''' changes it. Because the type is Nullable(Of Integer) and the setter is public, any
        ''' caller can later replace it or set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Nullable(Of Integer) = 4048

        ''' <summary>
        ''' Stays Nothing until the last steps of New, which fill it with a strip holding GridTab as
        ''' its one tab. The key-handler call comes after that assignment so it never runs against a
        ''' Nothing strip.
        ''' </summary>
        Public Property Tabs As TabStrip

#Region "GridTab"

        ''' <summary>
        ''' Its Name, Grid, is the same string passed as the second TabStrip argument, and the Grid
        ''' control is also named Grid. Keep these strings in step if any of them is renamed.
        ''' </summary>
        Public Property GridTab As Tab

        ''' <summary>
        ''' The caption E&amp;xport Assets Report to CSV gives it the access key X. It shares the
        ''' Asset Full List security group with GridTab and the Grid. No click handler is attached
        ''' here, so no export runs from this class.
        ''' </summary>
        Public Property ExportAssetsReportButton As Buttons.Button


#Region "Filters"

        ''' <summary>
        ''' A NonMaskedTextBox with the caption Serial No:, the same wording as the header of the
        ''' pinned AssetSerialNo grid column.
        ''' </summary>
        Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
        Public Property AssetSerialNoFilterTextBox_Label As Labels.Label

        ''' <summary>
        ''' Every ComboBox filter in this region is created empty. Nothing in this class fills its
        ''' items or sets a selection.
        ''' </summary>
        Public Property LocationIDFilterComboBox As ComboBoxes.ComboBox
        Public Property LocationIDFilterComboBox_Label As Labels.Label

        ''' <summary>
        ''' This combo box and the three stock text boxes below are captioned Stock Location:,
        ''' Handling Unit:, Stock Item Ref: and Layer:. These match the headers of the four stock
        ''' columns pinned on the left of the grid.
        ''' </summary>
        Public Property InStockStockLocationStockLocationIDFilterComboBox As ComboBoxes.ComboBox
        Public Property InStockStockLocationStockLocationIDFilterComboBox_Label As Labels.Label
        Public Property InStockHandlingUnitStockLocationNameFilterTextBox As NonMaskedTextBox
        Public Property InStockHandlingUnitStockLocationNameFilterTextBox_Label As Labels.Label
        Public Property InStockStockLocationNameFilterTextBox As NonMaskedTextBox
        Public Property InStockStockLocationNameFilterTextBox_Label As Labels.Label
        ''' <summary>
        ''' The only numeric filter in the class. Of Integer fixes its value type, and the MinValue
        ''' and MaxValue set in New keep every accepted entry inside that type.
        ''' </summary>
        Public Property InStockStockLocationNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property InStockStockLocationNoFilterTextBox_Label As Labels.Label

        ''' <summary>
        ''' Each combo box from here down to LabelClientIDFilterComboBox has a hidden grid column
        ''' with the same base name in Grid_Columns, so AssetTypeIDFilterComboBox pairs with
        ''' Grid_Columns.AssetTypeID. The sales order selector among them is a text box, not a combo
        ''' box.
        ''' </summary>
        Public Property AssetTypeIDFilterComboBox As ComboBoxes.ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Labels.Label
        Public Property AssetModelIDFilterComboBox As ComboBoxes.ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Labels.Label
        Public Property CompositeOwnerClientIDFilterComboBox As ComboBoxes.ComboBox
        Public Property CompositeOwnerClientIDFilterComboBox_Label As Labels.Label
        Public Property ConsignmentClientIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As Labels.Label
        ''' <summary>
        ''' Unlike every other filter here, this text box is paired with a &gt;&gt; button and a
        ''' separate SalesOrderID value. The text it shows and the order ID are therefore held in
        ''' two members.
        ''' </summary>
        Public Property SalesOrderIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' Not set anywhere in this class, so it starts as Nothing. It is the only plain value
        ''' property in the filter region; every other member here is a control. It shares its name
        ''' with Grid_Columns.SalesOrderID, but that member is a Shared column, while this one
        ''' belongs to each Fields instance.
        ''' </summary>
        Public Property SalesOrderID As Nullable(Of Integer)
        Public Property SalesOrderIDFilterSelector_Button As Buttons.Button
        Public Property SalesOrderIDFilterSelector_Label As Labels.Label
        Public Property ServiceContractIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ServiceContractIDFilterComboBox_Label As Labels.Label
        Public Property WorkflowTypeIDFilterComboBox As ComboBoxes.ComboBox
        Public Property WorkflowTypeIDFilterComboBox_Label As Labels.Label
        Public Property ModelGroupIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ModelGroupIDFilterComboBox_Label As Labels.Label
        Public Property ManufacturerIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ManufacturerIDFilterComboBox_Label As Labels.Label
        Public Property BadgeClientIDFilterComboBox As ComboBoxes.ComboBox
        Public Property BadgeClientIDFilterComboBox_Label As Labels.Label
        Public Property LabelClientIDFilterComboBox As ComboBoxes.ComboBox
        Public Property LabelClientIDFilterComboBox_Label As Labels.Label

        ''' <summary>
        ''' The year filter is a combo box like the ID filters, not the MaskedNumericTextBox used
        ''' for Layer. The grid shows the same field in the visible ManufactureYear column.
        ''' </summary>
        Public Property ManufactureYearFilterComboBox As ComboBoxes.ComboBox
        Public Property ManufactureYearFilterComboBox_Label As Labels.Label

        ''' <summary>
        ''' These five filters each pair by name with a hidden ID column. The Filter prefix on three
        ''' of them belongs to that shared name, so FilterAssetStatusIDFilterComboBox pairs with
        ''' Grid_Columns.FilterAssetStatusID, not with a column named AssetStatusID.
        ''' </summary>
        Public Property FilterAssetStatusIDFilterComboBox As ComboBoxes.ComboBox
        Public Property FilterAssetStatusIDFilterComboBox_Label As Labels.Label
        Public Property ReturnReasonIDFilterComboBox As ComboBoxes.ComboBox
        Public Property ReturnReasonIDFilterComboBox_Label As Labels.Label
        Public Property FilterAssetMatchTypeIDFilterComboBox As ComboBoxes.ComboBox
        Public Property FilterAssetMatchTypeIDFilterComboBox_Label As Labels.Label
        Public Property FilterServiceTypeIDFilterComboBox As ComboBoxes.ComboBox
        Public Property FilterServiceTypeIDFilterComboBox_Label As Labels.Label
        Public Property CriticalFailureCategoryIDFilterComboBox As ComboBoxes.ComboBox
        Public Property CriticalFailureCategoryIDFilterComboBox_Label As Labels.Label

        ''' <summary>
        ''' The two pickers are captioned Consignment Arrival From Date and To Date, and they share
        ''' the Arrival wording with the CompositeDeliveryDate column. Nothing in this class ties
        ''' the From picker to the To picker. Each accepts any date within its own bounds.
        ''' </summary>
        Public Property DeliveryFromDateFilterDatePicker As DatePicker
        Public Property DeliveryFromDateFilterDatePicker_Label As Labels.Label
        Public Property DeliveryToDateFilterDatePicker As DatePicker
        Public Property DeliveryToDateFilterDatePicker_Label As Labels.Label
        ''' <summary>
        ''' Pairs by name with the hidden HasNoManufactureYear CheckBox column. The ManufactureYear
        ''' combo box above pairs with the visible year column, and nothing here disables one of
        ''' these filters when the other is in use.
        ''' </summary>
        Public Property HasNoManufactureYearFilterCheckBox As CheckBoxes.CheckBox
        Public Property HasNoManufactureYearFilterCheckBox_Label As Labels.Label

        ''' <summary>
        ''' Two independent check boxes, and nothing in this class stops both being ticked.
        ''' IsInStorage matches a visible grid column, while IsNotInStorage matches a hidden one.
        ''' </summary>
        Public Property IsInStorageFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsInStorageFilterCheckBox_Label As Labels.Label
        Public Property IsNotInStorageFilterCheckBox As CheckBoxes.CheckBox
        Public Property IsNotInStorageFilterCheckBox_Label As Labels.Label

#End Region

        ''' <summary>
        ''' Built in the last steps of New, from the Grid_Columns type. None of its constructor
        ''' arguments refers to this Fields instance; the columns reach it only through the type.
        ''' </summary>
        Public Property Grid As Grid

#End Region

#End Region

        ''' <summary>
        ''' Builds everything in one fixed pass: the header labels, the filter panel controls, the
        ''' tab and export button, each filter with its caption label, the Shared grid columns, the
        ''' Grid, and finally the tab strip and its key handlers. The Grid is created only after
        ''' every column is assigned, and UseCustomKeyHandlers runs only after Tabs exists.
        ''' WFSV.CurrentUser and Common.Helpers.APSV.AppInstance are read as they stand during this
        ''' call. If CurrentUser is Nothing, reading DisplayName throws, so a user must be set
        ''' before this object is built.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' Assigned first so the field is set before the key handlers are attached at the end
            ' of the constructor.
            _cfg = configuration

            ' The caption Assets is the same text as GridTab's caption, so renaming the screen
            ' means changing both strings.
            HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Assets"}
            HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is built once from the current user at construction. A later change of
            ' user or role does not update this label.
            HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

            ' At a height of 29, these two buttons match the Filter, Clear and Export buttons,
            ' while the filter controls below use 23.
            FilterPanelCollapseButton = New Buttons.Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Buttons.Button With {.Caption = ">>", .Height = 29}

            ' The ampersand marks the access-key letter. Filter, Clear and Export use F, L and X,
            ' so no two of these buttons share one.
            FilterPanelFilterButton = New Buttons.Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Buttons.Button With {.Caption = "C&lear", .Height = 29}

            ' The label starts with no caption and shows bold 8-point text in pale yellow; the
            ' three-argument FromArgb is red, green and blue at full opacity.
            Filter_ValidationLabel = New Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' These three labels get DesignPermissionType None, the same setting given to every
            ' filter control except the sales order selector and its label. The header labels and
            ' the panel buttons get no permission setting in this class.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Created before the filters and the grid, but added to Tabs only in the last steps of
            ' New.
            GridTab = New Tab() With {
                .Name = "Grid",
                .Caption = "Assets"
            }

            ' GridTab, ExportAssetsReportButton, the Grid and most of the captioned columns use
            ' the group Asset Full List, so one group string covers the visible list. The
            ' exceptions are the two failure columns, the storage column and the two button
            ' columns.
            GridTab.ControlPermissions.SecurityGroup = "Asset Full List"

            ExportAssetsReportButton = New Buttons.Button() With {
                .Caption = "E&xport Assets Report to CSV",
                .Name = "ExportAssetsReport",
                .Height = 29,
                .IsDataAction = False
            }

            ExportAssetsReportButton.ControlPermissions.SecurityGroup = "Asset Full List"

            ' Each filter's Name repeats its property name, and each caption label sets
            ' IsFilterLabel.
            AssetSerialNoFilterTextBox = New NonMaskedTextBox() With {
                .Name = "AssetSerialNoFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

            AssetSerialNoFilterTextBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Serial No:"
                       }
            ' Each caption label gets the same DesignPermissionType as its control. The sales
            ' order label is the only caption label set to Disabled.
            AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            LocationIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "LocationIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Location: is the LocationName column header plus a colon. The combo box itself pairs
            ' with the hidden LocationID column, not with the name column.
            LocationIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Location:"
                       }
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' The caption Stock Location: matches the header of the visible
            ' InStockStockLocationStockLocationName column. The combo box pairs by name with the
            ' hidden InStockStockLocationStockLocationID column.
            InStockStockLocationStockLocationIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "InStockStockLocationStockLocationIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            InStockStockLocationStockLocationIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Stock Location:"
                       }
            InStockStockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Like every text and combo filter here, it is 23 high. Under LegacyWebApp it also
            ' gets an app-instance setting of Disabled.
            InStockHandlingUnitStockLocationNameFilterTextBox = New NonMaskedTextBox() With {
                .Name = "InStockHandlingUnitStockLocationNameFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
            ' AppInstance is read once, at construction, so the screen keeps the instance it was
            ' built under. AppInstancePermissionType is a separate property from the
            ' DesignPermissionType set just above, so neither assignment overwrites the other.
            If Common.Helpers.APSV.AppInstance = Enums.DBAppInstance.LegacyWebApp Then
                ' Under any other AppInstance value, this class does not touch
                ' AppInstancePermissionType, so the control keeps whatever value it starts with.
                InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.AppInstancePermissionType = PermissionType.Disabled
            End If

            InStockHandlingUnitStockLocationNameFilterTextBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Handling Unit:"
                       }
            InStockHandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' The property name says StockLocationName, but the caption reads Stock Item Ref:,
            ' matching the grid column InStockStockLocationName headed Stock Item Ref. Search the
            ' code by property name, not by caption.
            InStockStockLocationNameFilterTextBox = New NonMaskedTextBox() With {
                .Name = "InStockStockLocationNameFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            InStockStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

            InStockStockLocationNameFilterTextBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Stock Item Ref:"
                       }
            InStockStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' The bounds of plus and minus 2,000,000,000 sit inside Integer's range of plus and
            ' minus 2,147,483,647, so any accepted value fits the Of Integer type. "n0" shows
            ' whole numbers with grouping, so 1234567 appears as 1,234,567 under a comma-grouping
            ' culture.
            InStockStockLocationNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "InStockStockLocationNoFilterTextBox",
                .FormatString = "n0",
                .MinValue = -2000000000,
                .MaxValue = 2000000000,
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            InStockStockLocationNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ' The caption Layer: matches the InStockStockLocationNo column. That column shows the
            ' same field with an ungrouped format, while this box uses n0. Under a comma-grouping
            ' culture, 1234 therefore reads 1,234 here but 1234 in the grid.
            InStockStockLocationNoFilterTextBox_Label = New Labels.Label() With {
                                       .IsFilterLabel = True,
                                       .ForeColor = Color.White,
                                       .Caption = "Layer:"
                                   }
            InStockStockLocationNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            AssetTypeIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "AssetTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            AssetTypeIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Asset Type:"
                       }
            AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            AssetModelIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "AssetModelIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            AssetModelIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Model:"
                       }
            AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Its caption matches the CompositeOwnerClientName column header, which is split there
            ' over two lines as Owner and (or Suggested).
            CompositeOwnerClientIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "CompositeOwnerClientIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            CompositeOwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            CompositeOwnerClientIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Owner (or Suggested):"
                       }
            CompositeOwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ConsignmentClientIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "ConsignmentClientIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ' The filter says Current Consignment Client:, while the matching visible column is
            ' headed Consignment Client without the word Current.
            ConsignmentClientIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Current Consignment Client:"
                       }
            ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' The only filter text box paired with a button and a separate SalesOrderID value.
            ' Like the other filters, its Name repeats its property name.
            SalesOrderIDFilterSelector = New NonMaskedTextBox() With {
                .Name = "SalesOrderIDFilterSelector",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ' The selector and this label are the only filter pair set to Disabled rather than
            ' None. The button created next gets no DesignPermissionType in this class.
            SalesOrderIDFilterSelector_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Current Consignment Order:"
                       }
            SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ' Only the caption >> is set. The button gets no Name, IsFilter or Height, unlike the
            ' 23-high filter controls and the 29-high panel buttons, so its size comes from the
            ' control's own defaults or from layout.
            SalesOrderIDFilterSelector_Button = New Buttons.Button() With {
                .Caption = ">>"
            }

            ServiceContractIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "ServiceContractIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ' The caption Current Service Contract: matches the two-line ServiceContractName
            ' column header, which drops the word Current.
            ServiceContractIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Current Service Contract:"
                       }
            ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            WorkflowTypeIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "WorkflowTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            WorkflowTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ' The caption Current Workflow: matches the WorkflowTypeName column headed Workflow,
            ' which is one of the scrolling columns just after the pinned block.
            WorkflowTypeIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Current Workflow:"
                       }
            WorkflowTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ModelGroupIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "ModelGroupIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            ModelGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ModelGroupIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Current Model Group:"
                       }
            ModelGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ManufacturerIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "ManufacturerIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ManufacturerIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Manufacturer:"
                       }
            ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            BadgeClientIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "BadgeClientIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            BadgeClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Badge: and the Label: caption below match the BadgeClientName and LabelClientName
            ' column headers, and each combo box pairs by name with its hidden BadgeClientID or
            ' LabelClientID column.
            BadgeClientIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Badge:"
                       }
            BadgeClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            LabelClientIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "LabelClientIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            LabelClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            LabelClientIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Label:"
                       }
            LabelClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ManufactureYearFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "ManufactureYearFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            ManufactureYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Year of Manufacture: matches the two-line ManufactureYear column header, which shows
            ' the year with an ungrouped whole-number format.
            ManufactureYearFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Year of Manufacture:"
                       }
            ManufactureYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None


            FilterAssetStatusIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "FilterAssetStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            FilterAssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Asset Status: matches the AssetStatusName column, while the combo box pairs by name
            ' with the hidden FilterAssetStatusID column.
            FilterAssetStatusIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Asset Status:"
                       }
            FilterAssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None


            ReturnReasonIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "ReturnReasonIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            ReturnReasonIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            ' Under PortalWebApp this filter is disabled, and further down the ReturnReasonName
            ' column is set to Removed under the same test. Change the two together so that the
            ' filter and the column follow the same instance rule.
            If Common.Helpers.APSV.AppInstance = Enums.DBAppInstance.PortalWebApp Then
                ReturnReasonIDFilterComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.Disabled
            End If

            ReturnReasonIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Return Reason:"
                       }
            ReturnReasonIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            FilterAssetMatchTypeIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "FilterAssetMatchTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ' The caption Check In Status: matches the AssetMatchTypeName column header. The
            ' property and its hidden column use the name FilterAssetMatchTypeID instead.
            FilterAssetMatchTypeIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Check In Status:"
                       }
            FilterAssetMatchTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            FilterServiceTypeIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "FilterServiceTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            FilterServiceTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

            ' No visible grid column is headed Service Type. This filter pairs only with the
            ' hidden FilterServiceTypeID column.
            FilterServiceTypeIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Service Type:"
                       }
            FilterServiceTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Under LegacyWebApp this filter is disabled, but the CriticalFailureCategoryName and
            ' CriticalFailServiceItemShortNotes columns keep only their design setting and the
            ' Failure Categories group.
            CriticalFailureCategoryIDFilterComboBox = New ComboBoxes.ComboBox() With {
                .Name = "CriticalFailureCategoryIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            CriticalFailureCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            ' Like the handling unit filter and both storage boxes, this filter is disabled only
            ' when the app instance is LegacyWebApp.
            If Common.Helpers.APSV.AppInstance = Enums.DBAppInstance.LegacyWebApp Then
                CriticalFailureCategoryIDFilterComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.Disabled
            End If

            CriticalFailureCategoryIDFilterComboBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Critical Failure Category:"
                       }
            ' When the app instance is neither LegacyWebApp nor PortalWebApp, none of the If
            ' blocks in New runs, and every control keeps only its design permission.
            CriticalFailureCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None


            ' CDate parses with the current culture, but with day and month both 01 the string
            ' gives the same day under day-first and month-first settings. A string with a day
            ' above 12 would parse differently or fail depending on the culture.
            DeliveryFromDateFilterDatePicker = New DatePicker() With {
                .Name = "DeliveryFromDateFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .IsFilter = True,
                .Height = 23
            }
            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            DeliveryFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None

            DeliveryFromDateFilterDatePicker_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Consignment Arrival From Date:"
                       }
            DeliveryFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None
            ' The bounds and display format repeat those of the From picker; change both pickers
            ' together.
            DeliveryToDateFilterDatePicker = New DatePicker() With {
                .Name = "DeliveryToDateFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .IsFilter = True,
                .Height = 23
            }
            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            DeliveryToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Its caption differs from the From picker's only in the word To; the two pickers are
            ' otherwise built identically.
            DeliveryToDateFilterDatePicker_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Consignment Arrival To Date:"
                       }
            DeliveryToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Check boxes get the same Height 23 and IsFilter flag as the text and combo filters,
            ' so all filter controls share one height.
            HasNoManufactureYearFilterCheckBox = New CheckBoxes.CheckBox() With {
                .Name = "HasNoManufactureYearFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            HasNoManufactureYearFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None

            HasNoManufactureYearFilterCheckBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Year of Manufacture Unknown?:"
                       }
            HasNoManufactureYearFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None


            ' Under LegacyWebApp both storage check boxes are disabled, and the visible
            ' IsInStorage column is set to Removed. All three storage controls therefore get an
            ' app-instance setting in that instance.
            IsInStorageFilterCheckBox = New CheckBoxes.CheckBox() With {
                .Name = "IsInStorageFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            IsInStorageFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
            If Common.Helpers.APSV.AppInstance = Enums.DBAppInstance.LegacyWebApp Then
                IsInStorageFilterCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.Disabled
            End If

            IsInStorageFilterCheckBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "In Storage?:"
                       }
            IsInStorageFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' Pairs by name with the hidden IsNotInStorage CheckBox column, while its sibling
            ' pairs with the visible IsInStorage column.
            IsNotInStorageFilterCheckBox = New CheckBoxes.CheckBox() With {
                .Name = "IsNotInStorageFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }

            ''' need to override runtime field, which wont wont be created when row, for visibility otherwise controlpermisions are grayed (permission type none)
            IsNotInStorageFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
            If Common.Helpers.APSV.AppInstance = Enums.DBAppInstance.LegacyWebApp Then
                IsNotInStorageFilterCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.Disabled
            End If

            IsNotInStorageFilterCheckBox_Label = New Labels.Label() With {
                           .IsFilterLabel = True,
                           .ForeColor = Color.White,
                           .Caption = "Not In Storage?:"
                       }
            IsNotInStorageFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ''' Columns

            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' These six COLUMN_ columns, starting with COLUMN_ISVALID above, are Removed in every
            ' instance and take no Asset_List field name. Only the error button gets a width, 21,
            ' and is pinned left.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                            ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                             ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' The hidden columns from AssetID to WorkflowTypeID are listed alphabetically, and
            ' each is Removed, captionless and without a security group. Most are ValueCell.
            ' HasNoManufactureYear, IsDispatchLayer, IsInStockAndDispatchLayerOrStockLayer,
            ' IsNotInStorage and IsStockLayer use CheckBox. AssetID carries ASSETID, the same
            ' field the Grid receives as its third argument.
            Grid_Columns.AssetID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ASSETID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                  ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.AssetModelID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ASSETMODELID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.AssetTypeID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ASSETTYPEID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.BadgeClientID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.BADGECLIENTID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.CompositeOwnerClientID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.COMPOSITEOWNERCLIENTID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ConsignmentClientID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.CONSIGNMENTCLIENTID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                              ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This hidden ID column pairs with the critical failure filter, while the visible
            ' category name column sits under the Failure Categories group.
            Grid_Columns.CriticalFailureCategoryID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.CRITICALFAILURECATEGORYID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.FilterAssetMatchTypeID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.FILTERASSETMATCHTYPEID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.FilterAssetStatusID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.FILTERASSETSTATUSID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                              ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.FilterServiceTypeID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.FILTERSERVICETYPEID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                              ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.HasNoManufactureYear = New GridColumn(Common.DAL.Silos.Asset_List.Fields.HASNOMANUFACTUREYEAR, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                               ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The dispatch pallet and stock cage ID columns have no filter control and no visible
            ' name column in this class.
            Grid_Columns.InStockDispatchPalletStockLocationID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.INSTOCKDISPATCHPALLETSTOCKLOCATIONID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                               ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.InStockStockCageStockLocationID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.INSTOCKSTOCKCAGESTOCKLOCATIONID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.InStockStockLocationStockLocationID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                              ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.IsDispatchLayer = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ISDISPATCHLAYER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This hidden CheckBox column is passed as the last argument of the Cage / Pallet
            ' button column, so it must be assigned before that button is built. Because the
            ' properties are Shared, an out-of-order assignment on a second construction would
            ' hand the button the previous instance's column, and on the first construction it
            ' would hand over Nothing.
            Grid_Columns.IsInStockAndDispatchLayerOrStockLayer = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ISINSTOCKANDDISPATCHLAYERORSTOCKLAYER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' IsNotInStorage stays hidden in every instance, while IsInStorage is a visible column
            ' that is removed only under LegacyWebApp.
            Grid_Columns.IsNotInStorage = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ISNOTINSTORAGE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.IsStockLayer = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ISSTOCKLAYER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.LabelClientID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.LABELCLIENTID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.LocationID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.LOCATIONID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ManufacturerID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.MANUFACTURERID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ModelGroupID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.MODELGROUPID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ReturnReasonID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.RETURNREASONID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' This Shared column and the Fields.SalesOrderID value property share a name but are
            ' separate members. One is a GridColumn, the other a per-instance nullable Integer.
            Grid_Columns.SalesOrderID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.SALESORDERID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ServiceContractID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.SERVICECONTRACTID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                            ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' TrafficLightID has no filter control, no visible column and no other reference in
            ' this class.
            Grid_Columns.TrafficLightID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.TRAFFICLIGHTID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.WorkflowTypeID = New GridColumn(Common.DAL.Silos.Asset_List.Fields.WORKFLOWTYPEID, ColumnType.ValueCell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Removed, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' The captioned columns start here. Each passes a caption and PermissionType.Disabled,
            ' and all but the separators name a security group. These first seven and the
            ' separator after them are pinned left, so they stay in view while the rest of the
            ' grid scrolls.
            Grid_Columns.AssetSerialNo = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, 25, Nothing, Nothing, "Asset Full List",
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Joining with vbCrLf gives a two-line header, Receipt above Ref No. Every split
            ' caption below works the same way. WeighbridgeTicketName has no filter control in
            ' this class.
            Grid_Columns.WeighbridgeTicketName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.WEIGHBRIDGETICKETNAME, ColumnType.Text, "Receipt" & vbCrLf & "Ref No", Nothing, PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, 20, Nothing, Nothing, "Asset Full List",
                                                                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.LocationName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The two-line Stock Location header is the visible side of the Stock Location: combo
            ' box, which pairs with the hidden InStockStockLocationStockLocationID column.
            Grid_Columns.InStockStockLocationStockLocationName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "Stock" & vbCrLf & "Location", Nothing, PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, 75, Nothing, Nothing, "Asset Full List",
                                                                                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' The Handling Unit column keeps its design setting in every instance, including
            ' LegacyWebApp, where its filter is disabled.
            Grid_Columns.InStockHandlingUnitStockLocationName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "Handling" & vbCrLf & "Unit", Nothing, PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, 75, Nothing, Nothing, "Asset Full List",
                                                                               ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.InStockStockLocationName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.INSTOCKSTOCKLOCATIONNAME, ColumnType.Text, "Stock Item" & vbCrLf & "Ref", Nothing, PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, 75, Nothing, Nothing, "Asset Full List",
                                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A right-aligned value column. The trailing 0 in the custom pattern makes a layer of
            ' 0 show as 0 rather than blank, and the # placeholders add no leading zeros, so layer
            ' 3 shows as 3.
            Grid_Columns.InStockStockLocationNo = New GridColumn(Common.DAL.Silos.Asset_List.Fields.INSTOCKSTOCKLOCATIONNO, ColumnType.ValueCell, "Layer", 60, PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Asset Full List",
                                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)


            ' This separator closes the pinned-left block; columns after it scroll.
            Grid_Columns.PostSeparator133703 = New GridColumn("PostSeparator133703", ColumnType.SeparatorCell, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                              ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Service Contract, Check In Status, Workflow and Asset Status form the group between
            ' the two Post separators.
            Grid_Columns.ServiceContractName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                              ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.AssetMatchTypeName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ASSETMATCHTYPENAME, ColumnType.Text, "Check In" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 40, Nothing, Nothing, "Asset Full List",
                                                             ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.WorkflowTypeName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.WORKFLOWTYPENAME, ColumnType.Text, "Workflow", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 25, Nothing, Nothing, "Asset Full List",
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.AssetStatusName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Unlike PostSeparator133703, this separator is not pinned, so it scrolls with the
            ' columns around it.
            Grid_Columns.PostSeparator102434 = New GridColumn("PostSeparator102434", ColumnType.SeparatorCell, Nothing, 5, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                              ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ReturnReasonName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.RETURNREASONNAME, ColumnType.Text, "Return Reason", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 25, Nothing, Nothing, "Asset Full List",
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Under PortalWebApp this column is set to Removed, while the Return Reason filter is
            ' only set to Disabled. Both tests read the same AppInstance value.
            If Common.Helpers.APSV.AppInstance = Enums.DBAppInstance.PortalWebApp Then
                Grid_Columns.ReturnReasonName.ControlPermissions.AppInstancePermissionType = PermissionType.Removed
            End If


            ' This column and the next fall under the Failure Categories security group rather
            ' than Asset Full List.
            Grid_Columns.CriticalFailureCategoryName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.Text, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Failure Categories",
                                                                      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The notes column has no filter control in this class. It shares the Failure
            ' Categories group with the category name column before it.
            Grid_Columns.CriticalFailServiceItemShortNotes = New GridColumn(Common.DAL.Silos.Asset_List.Fields.CRITICALFAILSERVICEITEMSHORTNOTES, ColumnType.Text, "Critical" & vbCrLf & "Failure Notes", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 103, Nothing, Nothing, "Failure Categories",
                                                                            ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.CompositeOwnerClientName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.Text, "Owner" & vbCrLf & "(or Suggested)", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Asset Type, Model, Model Group and Manufacturer are, by name, the visible
            ' counterparts of the hidden AssetTypeID, AssetModelID, ModelGroupID and
            ' ManufacturerID columns, each of which has a combo-box filter.
            Grid_Columns.AssetTypeName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 25, Nothing, Nothing, "Asset Full List",
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.AssetModelName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ModelGroupName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.MODELGROUPNAME, ColumnType.Text, "Model" & vbCrLf & "Group", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ManufacturerName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' ModuleSerialNo and ManufacturerSerialNo have no filter control in this class.
            ' AssetSerialNo is the only serial field with a filter.
            Grid_Columns.ModuleSerialNo = New GridColumn(Common.DAL.Silos.Asset_List.Fields.MODULESERIALNO, ColumnType.Text, "Module" & vbCrLf & "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 20, Nothing, Nothing, "Asset Full List",
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' Badge and Label are the visible counterparts of the hidden BadgeClientID and
            ' LabelClientID columns, which share their names with the two client combo-box
            ' filters.
            Grid_Columns.BadgeClientName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.BADGECLIENTNAME, ColumnType.Text, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.LabelClientName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.LABELCLIENTNAME, ColumnType.Text, "Label", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ManufacturerSerialNo = New GridColumn(Common.DAL.Silos.Asset_List.Fields.MANUFACTURERSERIALNO, ColumnType.Text, "Manufacturer" & vbCrLf & "Serial / GUID", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                               ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Both format strings lack a group separator, so year 2015 shows as 2015, not 2,015.
            Grid_Columns.ManufactureYear = New GridColumn(Common.DAL.Silos.Asset_List.Fields.MANUFACTUREYEAR, ColumnType.ValueCell, "Year of" & vbCrLf & "Manufacture", 60, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Asset Full List",
                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

            ' PreSeparator104160 and PreSeparator102437 sit on either side of the order count
            ' column, so SalesOrderLineCount stands apart from the year before it and the
            ' consignment client after it.
            Grid_Columns.PreSeparator104160 = New GridColumn("PreSeparator104160", ColumnType.SeparatorCell, Nothing, 5, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                             ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Unlike the year and order number columns, "n0" groups thousands, so a count of 1200
            ' shows as 1,200.
            Grid_Columns.SalesOrderLineCount = New GridColumn(Common.DAL.Silos.Asset_List.Fields.SALESORDERLINECOUNT, ColumnType.ValueCell, "No of Consignment" & vbCrLf & "Orders", 60, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Asset Full List",
                                                              ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

            Grid_Columns.PreSeparator102437 = New GridColumn("PreSeparator102437", ColumnType.SeparatorCell, Nothing, 5, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                             ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The header reads Consignment Client, while its filter label reads Current
            ' Consignment Client:.
            Grid_Columns.ConsignmentClientName = New GridColumn(Common.DAL.Silos.Asset_List.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Asset Full List",
                                                                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This uses the same ungrouped formats as the year column, so order 12345 shows as
            ' 12345.
            Grid_Columns.SalesOrderNo = New GridColumn(Common.DAL.Silos.Asset_List.Fields.SALESORDERNO, ColumnType.ValueCell, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Asset Full List",
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

            ' The pickers labelled Consignment Arrival show dd/MM/yyyy, while this column uses dd
            ' MMM yyyy with an abbreviated month name.
            Grid_Columns.CompositeDeliveryDate = New GridColumn(Common.DAL.Silos.Asset_List.Fields.COMPOSITEDELIVERYDATE, ColumnType.Text, "Arrival Date", 90, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Asset Full List",
                                                                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)


            ' This column falls under the Asset Storage security group rather than Asset Full
            ' List.
            Grid_Columns.IsInStorage = New GridColumn(Common.DAL.Silos.Asset_List.Fields.ISINSTORAGE, ColumnType.CheckBox, "In" & vbCrLf & "Storage?", 60, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Asset Storage",
                                                      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Under LegacyWebApp this column is set to Removed, while the two storage check boxes
            ' are only set to Disabled in that instance.
            If Common.Helpers.APSV.AppInstance = Enums.DBAppInstance.LegacyWebApp Then
                Grid_Columns.IsInStorage.ControlPermissions.AppInstancePermissionType = PermissionType.Removed
            End If


            ' LastProcessedText has no filter control in this class.
            Grid_Columns.LastProcessedText = New GridColumn(Common.DAL.Silos.Asset_List.Fields.LASTPROCESSEDTEXT, ColumnType.Text, "Last Processed By", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 25, Nothing, Nothing, "Asset Full List",
                                                            ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Both button columns use PermissionType.None, unlike the Disabled captioned data
            ' columns. They take their names from GRID_ strings rather than Asset_List fields and
            ' are pinned right. This one falls under the Stock Cages group.
            Grid_Columns.EditStockLocation_StockCageButton = New GridColumn("GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", ColumnType.Button, "Cage / Pallet >>", 121, PinnedColumnPosition.Right, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Stock Cages",
                                                                            ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.IsInStockAndDispatchLayerOrStockLayer)

            ' Pinned right with the cage or pallet button, so both stay in view. This one falls
            ' under the Assets group and the cage button under Stock Cages.
            Grid_Columns.EditAssetButton = New GridColumn("GRID_EDITASSETBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Assets",
                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Every Shared column has been assigned above, so by this call each Grid_Columns
            ' property holds the column built in this construction. The Grid gets the type itself,
            ' ASSETID, PermissionType.None and the Asset Full List group.
            Grid = New Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.Asset_List.Fields.ASSETID, PermissionType.None, False, False, True, False, False, False, "Asset Full List", False, Nothing, Nothing, Nothing, False, False)

            ' The list holds GridTab alone, and the second argument repeats its Name, Grid.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' This reads _cfg, which is why the field is assigned first in the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub


        ''' <summary>
        ''' The columns live in Shared properties, so there is one set per process, not one per
        ''' Fields instance. Each call to New replaces all of them, and a Fields built earlier sees
        ''' the newest column objects whenever it reads through Grid_Columns.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' The six COLUMN_ properties hold the Removed columns built first in New, in the same
            ''' order.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The hidden columns from AssetID to WorkflowTypeID are declared in the same
            ''' alphabetical order in which New assigns them. Keep both lists in that order when
            ''' adding one.
            ''' </summary>
            Public Shared Property AssetID As GridColumn
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property BadgeClientID As GridColumn
            Public Shared Property CompositeOwnerClientID As GridColumn
            Public Shared Property ConsignmentClientID As GridColumn
            Public Shared Property CriticalFailureCategoryID As GridColumn
            Public Shared Property FilterAssetMatchTypeID As GridColumn
            Public Shared Property FilterAssetStatusID As GridColumn
            Public Shared Property FilterServiceTypeID As GridColumn
            Public Shared Property HasNoManufactureYear As GridColumn
            Public Shared Property InStockDispatchPalletStockLocationID As GridColumn
            Public Shared Property InStockStockCageStockLocationID As GridColumn
            Public Shared Property InStockStockLocationStockLocationID As GridColumn
            Public Shared Property IsDispatchLayer As GridColumn
            Public Shared Property IsInStockAndDispatchLayerOrStockLayer As GridColumn
            Public Shared Property IsNotInStorage As GridColumn
            Public Shared Property IsStockLayer As GridColumn
            Public Shared Property LabelClientID As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property ManufacturerID As GridColumn
            Public Shared Property ModelGroupID As GridColumn
            Public Shared Property ReturnReasonID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property ServiceContractID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property WorkflowTypeID As GridColumn

            ''' <summary>
            ''' From AssetSerialNo to EditAssetButton, the declarations follow the assignment order
            ''' in New, separators included. Add a new column at the same place in both lists.
            ''' </summary>
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property WeighbridgeTicketName As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property InStockStockLocationStockLocationName As GridColumn
            Public Shared Property InStockHandlingUnitStockLocationName As GridColumn
            Public Shared Property InStockStockLocationName As GridColumn
            Public Shared Property InStockStockLocationNo As GridColumn
            Public Shared Property PostSeparator133703 As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property AssetMatchTypeName As GridColumn
            Public Shared Property WorkflowTypeName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property PostSeparator102434 As GridColumn
            Public Shared Property ReturnReasonName As GridColumn
            Public Shared Property CriticalFailureCategoryName As GridColumn
            Public Shared Property CriticalFailServiceItemShortNotes As GridColumn
            Public Shared Property CompositeOwnerClientName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ModelGroupName As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property ModuleSerialNo As GridColumn
            Public Shared Property BadgeClientName As GridColumn
            Public Shared Property LabelClientName As GridColumn
            Public Shared Property ManufacturerSerialNo As GridColumn
            Public Shared Property ManufactureYear As GridColumn
            Public Shared Property PreSeparator104160 As GridColumn
            Public Shared Property SalesOrderLineCount As GridColumn
            Public Shared Property PreSeparator102437 As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property CompositeDeliveryDate As GridColumn
            Public Shared Property IsInStorage As GridColumn
            Public Shared Property LastProcessedText As GridColumn
            ''' <summary>
            ''' The two button columns come last, as in New. The cage button is built with the
            ''' IsInStockAndDispatchLayerOrStockLayer column declared above.
            ''' </summary>
            Public Shared Property EditStockLocation_StockCageButton As GridColumn
            Public Shared Property EditAssetButton As GridColumn

        End Structure

    End Class
End Namespace
