Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DatePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Menus
Imports RalnoRo.WinForms.Controls.MiscControls
Imports RalnoRo.WinForms.Controls.PropertyGrids
Imports RalnoRo.WinForms.Controls.Tables
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ToolStrips
Imports RalnoRo.WinForms.Controls.TreeViews
Imports RalnoRo.WinForms.Controls.Trees
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports Telerik.WinControls.UI
Imports GALROREN.Main.DALC

Namespace StockLocation_StockCage.Details
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Builds every label, button, field, grid column, grid and tab of the Stock Cage Details
        ''' screen. Statement order matters wherever a later argument refers to an object made
        ''' earlier, such as EnableColumn and the tab list. Those references are read at the moment
        ''' of the call, not looked up later.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' The screen ID is assigned first and is a fixed value. Nothing else in this
            ' constructor reads it, so moving it among the statements does not affect any object
            ' built after it.
            AppScreenID = 4706
            ' Nothing on a value-typed property gives its default, 0 or False. So unless a
            ' property is nullable, a zero ID or a False flag here looks the same as one that was
            ' never set.
            IsClosed = Nothing
            ' IsComplete, IsEmpty and IsGasRegulator are cleared one per line. The constructor
            ' derives none of them from the controls it builds, so each keeps the Nothing value
            ' until other code assigns it.
            IsComplete = Nothing
            IsEmpty = Nothing
            IsGasRegulator = Nothing
            ' IsClosed and IsNotClosed are both cleared here. If they are plain Booleans, both
            ' read False after construction, so the constructor does not keep them as opposites.
            ' Code that relies on one being the negation of the other has to set both together.
            IsNotClosed = Nothing
            ' LocationID, StockLocationID and StockCageStockLocationID are three separate IDs,
            ' each cleared on its own. None is copied from another here, so code that needs them
            ' to agree must assign each one.
            LocationID = Nothing
            ' PrevIsActive is cleared alongside the current-state flags. This constructor gives it
            ' no starting value of its own, so any later comparison against it begins from
            ' Nothing.
            PrevIsActive = Nothing
            ' Two traffic light IDs are kept, StockCageAssetStatusTrafficLightID and
            ' TrafficLightID, and both start cleared. The layer and asset grids each also carry a
            ' hidden TrafficLightID column. That column is a grid field and not either of these
            ' properties.
            StockCageAssetStatusTrafficLightID = Nothing
            StockCageStockLocationID = Nothing
            StockLocationID = Nothing
            TrafficLightID = Nothing
            ' Must be stored before Tabs.UseCustomKeyHandlers at the end of the constructor, which
            ' is passed this configuration.
            _cfg = configuration

            ' The three header labels step down in font size: 14 for the title, 12 for the
            ' subtitle and 8.25 for the user line. The title caption is fixed text, so renaming
            ' the screen means changing it here.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14.0F),
                .ForeColor = Drawing.Color.White,
                .Caption = "Stock Cage Details"
            }
            ' The subtitle gets a font and a yellow colour but no caption. Other code has to set
            ' its text before it shows anything.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12.0F),
                .ForeColor = Drawing.Color.Yellow
            }
            ' The caption is built once from WFSV.CurrentUser when the screen is constructed. It
            ' does not follow a later change of user while the screen stays open.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F),
                .ForeColor = Drawing.Color.White,
                .TextAlignment = Drawing.ContentAlignment.TopRight
            }
            ' Each tab's Name is its key and its Caption is its display text. The tabs are created
            ' in between the buttons, but that has no effect on their order on screen. Only the
            ' list handed to TabStrip at the end fixes the order.
            MainTab = New Tab With {.Name = "Main", .Caption = "Main Details"}
            ' ControlPermissions is filled in by a separate statement after each object
            ' initializer. The tabs, the buttons other than Cancel, and the fields and labels all
            ' follow this two-step pattern. All four tabs use the Stock Cages group.
            MainTab.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Height 29 is shared by the main action buttons: Cancel, Save, Print Label and Close
            ' Stock Cage. Buttons inside tabs and the header fields use 23.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Cancel gets no ControlPermissions statement at all, so this constructor gives it no
            ' security group. Save does get one, Stock Cages. Save is the only main action button
            ' with no Name. Both set DefaultTabStop to False, which no other control here sets.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Stock Cages"
            AssetTab = New Tab With {.Name = "Asset", .Caption = "Assets"}
            AssetTab.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Tab Names are plain strings with underscores that match the prefix of some controls,
            ' as Movement_StockCageAssetTab and Movement_StockCageAssetGrid do. Nothing in this
            ' constructor checks that the Names and the control names agree.
            Movement_StockCageAssetTab = New Tab With {.Name = "Movement_StockCageAsset", .Caption = "Asset Movements"}
            Movement_StockCageAssetTab.ControlPermissions.SecurityGroup = "Stock Cages"
            ' This tab's Name is StockLocationMovement_StockCage, but the grid built for the Stock
            ' Cage Movements data is called StockLocationMovementGrid, without the suffix. A
            ' search by tab name will not find the grid.
            StockLocationMovement_StockCageTab = New Tab With {.Name = "StockLocationMovement_StockCage", .Caption = "Stock Cage Movements"}
            StockLocationMovement_StockCageTab.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Print Label and Export Asset Report are the only buttons here with IsDataAction set
            ' to False. Cancel leaves it unset.
            PrintLabelButton = New Button With {.Caption = "&Print Label", .Name = "PrintLabel", .Height = 29, .IsDataAction = False}
            ' Print Label and Save both sit in the Stock Cages group. In this constructor they
            ' differ in IsDataAction, which is False here and True on Save, and in that only Print
            ' Label has a Name.
            PrintLabelButton.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Close Stock Cage has no & in its caption. Unlike Cancel, Save and Print Label, it
            ' therefore has no Alt access key. It is a data action, as Save is.
            CloseStockCageButton = New Button With {.Caption = "Close Stock Cage", .Name = "CloseStockCage", .Height = 29, .IsDataAction = True}
            ' Closing a cage is gated by its own group, Stock Cage Close, rather than by Stock
            ' Cages like the rest of the main tab.
            CloseStockCageButton.ControlPermissions.SecurityGroup = "Stock Cage Close"
            ' Mo&ve makes Alt+V the access key, and the >> is plain caption text. Among the
            ' height-23 buttons this is the only one whose field name starts with Main_. The other
            ' three start with Asset_.
            Main_EditStockLocation_MoveButton = New Button With {.Caption = "Mo&ve >>", .Name = "EditStockLocation_Move", .Height = 23, .IsDataAction = True}
            ' Moving uses the Stock Location Move group, not Stock Cages.
            Main_EditStockLocation_MoveButton.ControlPermissions.SecurityGroup = "Stock Location Move"
            ' The & sets the Alt access key, here Alt+A. The Asset tab's Export Asset Report to
            ' Excel button uses the same key.
            Main_StockLocation_CompleteStockCageButton = New Button With {.Caption = "Complete &All Layers", .Name = "StockLocation_CompleteStockCage", .Height = 23, .IsDataAction = True}
            ' Complete All Layers uses the Stock Cages group. The per-layer Mark as Complete and
            ' Mark as Not Complete items in the layer grid use Stock Cage Layer Complete. Because
            ' the groups differ, permission for one action does not imply permission for the
            ' other.
            Main_StockLocation_CompleteStockCageButton.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Stoc&k gives this button Alt+K. The matching Start button has no & and so no access
            ' key.
            Asset_AssetStorage_EndButton = New Button With {.Caption = "End Stoc&k Cage Storage", .Name = "AssetStorage_End", .Height = 23, .IsDataAction = True}
            ' Both storage buttons, End and Start, use the Asset Storage group.
            Asset_AssetStorage_EndButton.ControlPermissions.SecurityGroup = "Asset Storage"
            ' The Start and End storage buttons are both data actions in the same group. Their
            ' captions differ only in the first word and the access key.
            Asset_AssetStorage_AddButton = New Button With {.Caption = "Start Stock Cage Storage", .Name = "AssetStorage_Add", .Height = 23, .IsDataAction = True}
            Asset_AssetStorage_AddButton.ControlPermissions.SecurityGroup = "Asset Storage"
            Asset_ExportAssetReportToExcelButton = New Button With {.Caption = "Export &Asset Report to Excel", .Name = "ExportAssetReportToExcel", .Height = 23, .IsDataAction = False}
            ' Export uses Stock Cages, not the Asset Storage group given to the two storage
            ' buttons. Holding the Asset Storage group alone therefore does not cover exporting.
            Asset_ExportAssetReportToExcelButton.ControlPermissions.SecurityGroup = "Stock Cages"
            ' The layer filter and its label set only a design permission and no security group,
            ' unlike every data field on the screen.
            Asset_StockLayerStockLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "Asset_StockLayerStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' The filter combo box is typed by its full namespace, so the name ComboBox cannot
            ' resolve to a same-named type from another imported namespace. IsFilter marks it as a
            ' filter. Its design permission is ReadWrite, whereas almost every header data field
            ' here is Read.
            Asset_StockLayerStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            ' The filter label is built after its combo box, as every field and label pair in this
            ' constructor is. IsFilterLabel on the label pairs with IsFilter on the combo.
            Asset_StockLayerStockLocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .Caption = "Stock Cage Layer:"}
            Asset_StockLayerStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            ' Header fields that hold names or text use NonMaskedTextBox. The two counts use
            ' MaskedNumericTextBox(Of Integer). Each field is created, given a group and a design
            ' permission, and then followed by its label, always in that order.
            AddedTextTextBox = New NonMaskedTextBox With {.Name = "AddedTextTextBox", .Height = 23}
            AddedTextTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            AddedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            AddedTextTextBox_Label = New Label With {.Caption = "Added:"}
            ' Field labels get a security group but no design permission. The filter label is the
            ' reverse, with a design permission and no group.
            AddedTextTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' The asset count is Read, with "n0" and no minimum or maximum, unlike the layer
            ' count.
            AssetCountTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "AssetCountTextBox", .FormatString = "n0", .Height = 23}
            ' The Integer type argument keeps the asset count to whole numbers. With no MinValue
            ' or MaxValue set, only the Integer range bounds it, from -2,147,483,648 to
            ' 2,147,483,647.
            AssetCountTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            AssetCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            AssetCountTextBox_Label = New Label With {.Caption = "No of Assets:"}
            AssetCountTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Closed and Completed are shown as text in their own boxes, separate from the
            ' IsClosed and IsComplete properties cleared at the top. Nothing in this constructor
            ' ties the text to those flags.
            ClosedTextTextBox = New NonMaskedTextBox With {.Name = "ClosedTextTextBox", .Height = 23}
            ClosedTextTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            ClosedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            ClosedTextTextBox_Label = New Label With {.Caption = "Closed:"}
            ClosedTextTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            CompletedTextTextBox = New NonMaskedTextBox With {.Name = "CompletedTextTextBox", .Height = 23}
            CompletedTextTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            CompletedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            CompletedTextTextBox_Label = New Label With {.Caption = "Completed:"}
            CompletedTextTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Consignment Client here holds one value for the screen. The asset grid and the asset
            ' movement grid each also show a ConsignmentClientName column, with a two-line
            ' caption, once per row.
            ConsignmentClientNameTextBox = New NonMaskedTextBox With {.Name = "ConsignmentClientNameTextBox", .Height = 23}
            ConsignmentClientNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            ConsignmentClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            ConsignmentClientNameTextBox_Label = New Label With {.Caption = "Consignment Client:"}
            ConsignmentClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Handling Unit is a single header value. The Stock Cage Movements grid shows handling
            ' units on both its From and To sides as separate columns.
            HandlingUnitStockLocationNameTextBox = New NonMaskedTextBox With {.Name = "HandlingUnitStockLocationNameTextBox", .Height = 23}
            HandlingUnitStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            HandlingUnitStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            HandlingUnitStockLocationNameTextBox_Label = New Label With {.Caption = "Handling Unit:"}
            HandlingUnitStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' IsActive and the layer count are the only header fields set to ReadWrite. Every
            ' other header field is Read.
            IsActiveCheckBox = New CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
            ' The header IsActive check box and the layer grid's IsActive column are separate
            ' objects. Changing the permission or group of one does not change the other.
            IsActiveCheckBox.ControlPermissions.SecurityGroup = "Stock Cages"
            IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            IsActiveCheckBox_Label = New Label With {.Caption = "Active?:"}
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Internal Use, Foreign Assets and Repat Assets follow the same pattern as IsActive.
            ' Each is a check box of height 23 in the Stock Cages group, but their design
            ' permission is Read rather than ReadWrite.
            IsInternalCheckBox = New CheckBox With {.Name = "IsInternalCheckBox", .Height = 23}
            IsInternalCheckBox.ControlPermissions.SecurityGroup = "Stock Cages"
            IsInternalCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            IsInternalCheckBox_Label = New Label With {.Caption = "Internal Use?:"}
            IsInternalCheckBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            IsStockCageForeignAssetCheckBox = New CheckBox With {.Name = "IsStockCageForeignAssetCheckBox", .Height = 23}
            IsStockCageForeignAssetCheckBox.ControlPermissions.SecurityGroup = "Stock Cages"
            IsStockCageForeignAssetCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            IsStockCageForeignAssetCheckBox_Label = New Label With {.Caption = "Foreign Assets?:"}
            IsStockCageForeignAssetCheckBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' The caption abbreviates the flag as Repat Assets?, while the control keeps the full
            ' name IsStockCageRepatriationCheckBox.
            IsStockCageRepatriationCheckBox = New CheckBox With {.Name = "IsStockCageRepatriationCheckBox", .Height = 23}
            IsStockCageRepatriationCheckBox.ControlPermissions.SecurityGroup = "Stock Cages"
            IsStockCageRepatriationCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            IsStockCageRepatriationCheckBox_Label = New Label With {.Caption = "Repat Assets?:"}
            IsStockCageRepatriationCheckBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Min 0 lets a cage record zero layers. If MaxLength counts digits, the largest value
            ' that can be typed is 999,999,999, so the 2,000,000,000 ceiling is never reached from
            ' the keyboard. Both limits sit below Integer.MaxValue, 2,147,483,647. IsRequired goes
            ' with the asterisk in the label caption, so keep the two in step.
            LayerCountTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "LayerCountTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
            ' As a worked case, 0 passes MinValue and shows as 0. A value such as 123456789 fits
            ' within nine digits and shows as 123,456,789 under "n0" in an English culture.
            LayerCountTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            LayerCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            ' The asterisk mirrors IsRequired on the layer count box. No other label on this
            ' screen has one.
            LayerCountTextBox_Label = New Label With {.Caption = "No of Layers: *"}
            LayerCountTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Location, Stock Location and Handling Unit are three separate read-only name fields.
            ' They match the three levels that the Stock Cage Movements grid shows on each of its
            ' From and To sides.
            LocationNameTextBox = New NonMaskedTextBox With {.Name = "LocationNameTextBox", .Height = 23}
            LocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            LocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            LocationNameTextBox_Label = New Label With {.Caption = "Location:"}
            LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' The StockCageAsset model, model group and type boxes each hold one value for the
            ' screen. The asset grid shows the same kinds of name, AssetModelName, ModelGroupName
            ' and AssetTypeName, once per row.
            StockCageAssetModelNameTextBox = New NonMaskedTextBox With {.Name = "StockCageAssetModelNameTextBox", .Height = 23}
            StockCageAssetModelNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockCageAssetModelNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockCageAssetModelNameTextBox_Label = New Label With {.Caption = "Model:"}
            StockCageAssetModelNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Asset Status here and Status further down are different fields,
            ' StockCageAssetStatusName and StockLocationStatusName. Only the captions tell them
            ' apart on screen.
            StockCageAssetStatusNameTextBox = New NonMaskedTextBox With {.Name = "StockCageAssetStatusNameTextBox", .Height = 23}
            StockCageAssetStatusNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockCageAssetStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockCageAssetStatusNameTextBox_Label = New Label With {.Caption = "Asset Status:"}
            StockCageAssetStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            StockCageAssetTypeNameTextBox = New NonMaskedTextBox With {.Name = "StockCageAssetTypeNameTextBox", .Height = 23}
            StockCageAssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockCageAssetTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockCageAssetTypeNameTextBox_Label = New Label With {.Caption = "Asset Type:"}
            StockCageAssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' The caption adds the word Critical, which the control name lacks. The asset grid's
            ' matching column is named CriticalFailureCategoryName.
            StockCageFailureCategoryNameTextBox = New NonMaskedTextBox With {.Name = "StockCageFailureCategoryNameTextBox", .Height = 23}
            StockCageFailureCategoryNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockCageFailureCategoryNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockCageFailureCategoryNameTextBox_Label = New Label With {.Caption = "Critical Failure Category:"}
            StockCageFailureCategoryNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            StockCageModelGroupNameTextBox = New NonMaskedTextBox With {.Name = "StockCageModelGroupNameTextBox", .Height = 23}
            StockCageModelGroupNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockCageModelGroupNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockCageModelGroupNameTextBox_Label = New Label With {.Caption = "Model Group:"}
            StockCageModelGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' The header owner field shows StockCageOwnerClientName. Both asset-related grids
            ' instead show CompositeOwnerClientName, captioned Owner (or Suggested).
            StockCageOwnerClientNameTextBox = New NonMaskedTextBox With {.Name = "StockCageOwnerClientNameTextBox", .Height = 23}
            StockCageOwnerClientNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockCageOwnerClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockCageOwnerClientNameTextBox_Label = New Label With {.Caption = "Owner:"}
            StockCageOwnerClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' Return Reason is a header field with no matching column in any of the four grids
            ' built in this constructor.
            StockCageReturnReasonNameTextBox = New NonMaskedTextBox With {.Name = "StockCageReturnReasonNameTextBox", .Height = 23}
            StockCageReturnReasonNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockCageReturnReasonNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockCageReturnReasonNameTextBox_Label = New Label With {.Caption = "Return Reason:"}
            StockCageReturnReasonNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' The header service contract has a matching ServiceContractName column in the asset
            ' grid and in the asset movement grid. That column is captioned on one line in the
            ' asset grid and on two lines in the movement grid.
            StockCageServiceContractNameTextBox = New NonMaskedTextBox With {.Name = "StockCageServiceContractNameTextBox", .Height = 23}
            StockCageServiceContractNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockCageServiceContractNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockCageServiceContractNameTextBox_Label = New Label With {.Caption = "Service Contract:"}
            StockCageServiceContractNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            ' StockLocationName carries the caption Stock Cage Ref:, so the cage's reference is
            ' held as a stock location name. StockLocationStockLocationName, captioned Stock
            ' Location:, is a different field.
            StockLocationNameTextBox = New NonMaskedTextBox With {.Name = "StockLocationNameTextBox", .Height = 23}
            StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockLocationNameTextBox_Label = New Label With {.Caption = "Stock Cage Ref:"}
            StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            StockLocationStatusNameTextBox = New NonMaskedTextBox With {.Name = "StockLocationStatusNameTextBox", .Height = 23}
            StockLocationStatusNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockLocationStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockLocationStatusNameTextBox_Label = New Label With {.Caption = "Status:"}
            StockLocationStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"
            StockLocationStockLocationNameTextBox = New NonMaskedTextBox With {.Name = "StockLocationStockLocationNameTextBox", .Height = 23}
            StockLocationStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Cages"
            StockLocationStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read
            StockLocationStockLocationNameTextBox_Label = New Label With {.Caption = "Stock Location:"}
            StockLocationStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Cages"

            ' Each grid gets the same six bookkeeping columns with these exact names. Five of them
            ' are not data bound. The error button column is the only one given a width of 21 and
            ' pinned left, and it does not set IsDataBound to False.
            StockLocation_StockLayerGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, IsDataBound:=False)
            ' These six names are string literals rather than list field constants, and they are
            ' spelt identically in all four grids. Renaming one in a single grid would leave that
            ' grid out of step with the others.
            StockLocation_StockLayerGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, IsDataBound:=False)
            StockLocation_StockLayerGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, IsDataBound:=False)
            StockLocation_StockLayerGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, IsDataBound:=False)
            StockLocation_StockLayerGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Width:=21, PinnedPosition:=PinnedColumnPosition.Left)
            StockLocation_StockLayerGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, IsDataBound:=False)
            ' Each menu item below takes a single EnableColumn, so the negated completion flag is
            ' kept as its own hidden column rather than being inverted in the menu. Both flag
            ' columns must be assigned before the GridDropdownButton column is built. If they were
            ' built afterwards, the menu items would receive Nothing as their EnableColumn.
            StockLocation_StockLayerGrid_Columns.IsNotStockLayerComplete = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.ISNOTSTOCKLAYERCOMPLETE, ColumnType.Bool)
            ' IsStockLayerComplete and IsNotStockLayerComplete both come from the list, so the
            ' grid relies on the data to keep them opposite. If a row had both True or both False,
            ' both marking items would be enabled together or both hidden together.
            StockLocation_StockLayerGrid_Columns.IsStockLayerComplete = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.ISSTOCKLAYERCOMPLETE, ColumnType.Bool)
            ' Columns without a caption hold IDs and flags for the grid's own use. Only the
            ' captioned columns below carry a design permission and a security group.
            StockLocation_StockLayerGrid_Columns.StockCageStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.STOCKCAGESTOCKLOCATIONID, ColumnType.Numeric)
            ' Both layer and cage name columns take a list field name but are marked not data
            ' bound, unlike the hidden ID and flag columns around them.
            StockLocation_StockLayerGrid_Columns.StockCageStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.Text, IsDataBound:=False)
            StockLocation_StockLayerGrid_Columns.StockLayerStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.STOCKLAYERSTOCKLOCATIONNAME, ColumnType.Text, IsDataBound:=False)
            ' StockLocationID is the hidden column for the grid's key field, which is passed again
            ' as the third Grid argument.
            StockLocation_StockLayerGrid_Columns.StockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.STOCKLOCATIONID, ColumnType.Numeric)
            ' StockLocationNo and TrafficLightID are hidden numeric columns. The visible Layer
            ' column that follows shows StockLocationName rather than the number.
            StockLocation_StockLayerGrid_Columns.StockLocationNo = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.STOCKLOCATIONNO, ColumnType.Numeric)
            StockLocation_StockLayerGrid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.TRAFFICLIGHTID, ColumnType.Numeric)
            ' Layer is the first captioned column, with a MinWidth of 75. The other captioned
            ' columns in this grid use MinWidth 25 or 50, or a fixed Width of 60.
            StockLocation_StockLayerGrid_Columns.StockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.STOCKLOCATIONNAME, ColumnType.Text, "Layer", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=75, ControlPermissionsSecurityGroup:="Stock Cages")
            ' "n0" groups thousands and shows no decimals, and it is applied to the format, the
            ' cell style and the footer alike. For example, 1234 shows as "1,234" under an English
            ' culture. vbNewLine splits the header over two lines.
            StockLocation_StockLayerGrid_Columns.AssetCount = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.ASSETCOUNT, ColumnType.Numeric, "No of" & vbNewLine & "Assets", PinnedPosition:=PinnedColumnPosition.None, Width:=60, DesignPermissionType:=PermissionType.Read, Alignment:=Drawing.ContentAlignment.MiddleRight, ControlPermissionsSecurityGroup:="Stock Cages", SummaryType:=ColumnSummaryType.Sum, FormatString:="n0", DefaultCellStyleFormat:="n0", SummaryFormatString:="n0")
            ' IsActive is also the EnableColumn for the whole View Related dropdown, so it has to
            ' be created before that column. Moved after it, the dropdown would be handed Nothing.
            StockLocation_StockLayerGrid_Columns.IsActive = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.ISACTIVE, ColumnType.Bool, "Active?", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, Width:=60, Alignment:=Drawing.ContentAlignment.MiddleCenter, ControlPermissionsSecurityGroup:="Stock Cages")
            ' Completed By shows STOCKLAYERCOMPLETEDTEXT, a text field. It is independent of the
            ' two hidden completion flags that enable the marking menu items.
            StockLocation_StockLayerGrid_Columns.StockLayerCompletedText = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.STOCKLAYERCOMPLETEDTEXT, ColumnType.Text, "Completed By", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=25, ControlPermissionsSecurityGroup:="Stock Cages")
            StockLocation_StockLayerGrid_Columns.StockLocationStatusName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.STOCKLOCATIONSTATUSNAME, ColumnType.Text, "Status", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            ' The button sits in the Universal Full Access group, while each menu item names its
            ' own group. Assets >> uses Stock Cages, and both marking items use Stock Cage Layer
            ' Complete. The two marking items are enabled from opposite flags and are hidden when
            ' disabled. Assets >> has no EnableColumn of its own and stays visible when disabled.
            StockLocation_StockLayerGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton",
                                                                                     ColumnType.DropdownButton,
                                                                                     "View Related >>",
                                                                                     Width:=100,
                                                                                     PinnedPosition:=PinnedColumnPosition.Right,
                                                                                     DesignPermissionType:=PermissionType.ReadWrite,
                                                                                     ControlPermissionsSecurityGroup:="Universal Full Access",
                                                                                     DropdownButtonMenuItems:=New List(Of DropDownButtonMenuItem)(
                                                                                        {
                                                                                            New DropDownButtonMenuItem(
                                                                                                "STOCKLOCATION_STOCKLAYERGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON",
                                                                                                "Assets >>",
                                                                                                ControlPermissionsSecurityGroup:="Stock Cages",
                                                                                                ImageKey:="GridDropdownButton",
                                                                                                IsDataAction:=True,
                                                                                                HideOnDisable:=False),
                                                                                            New DropDownButtonMenuItem(
                                                                                                "STOCKLOCATION_STOCKLAYERGRID_STOCKLOCATION_COMPLETESTOCKLAYERBUTTON",
                                                                                                "Mark as Complete",
                                                                                                ControlPermissionsSecurityGroup:="Stock Cage Layer Complete",
                                                                                                ImageKey:="GridDropdownButton",
                                                                                                IsDataAction:=False,
                                                                                                HideOnDisable:=True,
                                                                                                EnableColumn:=StockLocation_StockLayerGrid_Columns.IsNotStockLayerComplete),
                                                                                            New DropDownButtonMenuItem(
                                                                                                "STOCKLOCATION_STOCKLAYERGRID_STOCKLOCATION_NOTCOMPLETESTOCKLAYERBUTTON",
                                                                                                "Mark as Not Complete",
                                                                                                ControlPermissionsSecurityGroup:="Stock Cage Layer Complete",
                                                                                                ImageKey:="GridDropdownButton",
                                                                                                IsDataAction:=False,
                                                                                                HideOnDisable:=True,
                                                                                                EnableColumn:=StockLocation_StockLayerGrid_Columns.IsStockLayerComplete)
                                                                                         }),
                                                                                     EnableColumn:=StockLocation_StockLayerGrid_Columns.IsActive)
            ' The Grid arguments are positional, and the four grids differ only in the third and
            ' fifth booleans after the permission type. This grid has True, True; the asset grid
            ' has True, False; both movement grids have False, False. Compare all four before
            ' changing a flag. The key field is STOCKLOCATIONID, which has a hidden
            ' StockLocationID column above.
            StockLocation_StockLayerGrid = New Grid("StockLocation_StockLayerGrid", GetType(StockLocation_StockLayerGrid_Columns), GALROREN.Common.DAL.Silos.StockLocation_StockLayerList.Fields.STOCKLOCATIONID, PermissionType.ReadWrite, False, False, True, False, True, False, "Stock Cages", False, Nothing, Nothing, Nothing, False, False)

            ' The asset grid repeats the six bookkeeping columns of the layer grid unchanged.
            Asset_StockCageGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, IsDataBound:=False)
            Asset_StockCageGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, IsDataBound:=False)
            Asset_StockCageGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, IsDataBound:=False)
            Asset_StockCageGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, IsDataBound:=False)
            Asset_StockCageGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Width:=21, PinnedPosition:=PinnedColumnPosition.Left)
            Asset_StockCageGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, IsDataBound:=False)
            ' AssetID is the hidden column for the grid's key. The Grid call further down passes
            ' the same ASSETID field as its key argument.
            Asset_StockCageGrid_Columns.AssetID = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.ASSETID, ColumnType.Numeric)
            Asset_StockCageGrid_Columns.StockCageStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.STOCKCAGESTOCKLOCATIONID, ColumnType.Numeric)
            ' StockLayerStockLocationID shares its name with the Assets tab filter combo box
            ' created earlier. This constructor makes no link between the two.
            Asset_StockCageGrid_Columns.StockLayerStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.STOCKLAYERSTOCKLOCATIONID, ColumnType.Numeric)
            Asset_StockCageGrid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.TRAFFICLIGHTID, ColumnType.Numeric)
            ' This Layer column shows STOCKLAYERSTOCKLOCATIONNAME for each asset. It uses the same
            ' MinWidth of 75 as the layer grid's Layer column.
            Asset_StockCageGrid_Columns.StockLayerStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.STOCKLAYERSTOCKLOCATIONNAME, ColumnType.Text, "Layer", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=75, ControlPermissionsSecurityGroup:="Stock Cages")
            Asset_StockCageGrid_Columns.AssetSerialNo = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=25, ControlPermissionsSecurityGroup:="Stock Cages")
            Asset_StockCageGrid_Columns.ServiceContractName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service Contract", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            ' AssetMatchTypeName appears on screen as Check In Status, so search by field name
            ' rather than by caption.
            Asset_StockCageGrid_Columns.AssetMatchTypeName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.ASSETMATCHTYPENAME, ColumnType.Text, "Check In Status", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=40, ControlPermissionsSecurityGroup:="Stock Cages")
            Asset_StockCageGrid_Columns.AssetStatusName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            ' Separator columns are 5 wide, bind to no field and have no security group.
            Asset_StockCageGrid_Columns.PostSeparator112447 = New GridColumn("PostSeparator112447", ColumnType.Separator, Width:=5, PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read)
            ' The first separator sets off Layer, Serial No, Service Contract, Check In Status and
            ' Asset Status from the block of critical failure, owner, type, model, group and
            ' manufacturer columns.
            Asset_StockCageGrid_Columns.CriticalFailureCategoryName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.Text, "Critical Failure Category", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            ' At 103, Critical Failure Notes has the largest MinWidth in this grid.
            Asset_StockCageGrid_Columns.CriticalFailServiceItemShortNotes = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.CRITICALFAILSERVICEITEMSHORTNOTES, ColumnType.Text, "Critical Failure Notes", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=103, ControlPermissionsSecurityGroup:="Stock Cages")
            ' vbNewLine splits Owner (or Suggested) over two lines, as it does for Model Group and
            ' Consignment Client.
            Asset_StockCageGrid_Columns.CompositeOwnerClientName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.Text, "Owner" & vbNewLine & "(or Suggested)", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            Asset_StockCageGrid_Columns.AssetTypeName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=25, ControlPermissionsSecurityGroup:="Stock Cages")
            Asset_StockCageGrid_Columns.AssetModelName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            Asset_StockCageGrid_Columns.ModelGroupName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.MODELGROUPNAME, ColumnType.Text, "Model" & vbNewLine & "Group", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            Asset_StockCageGrid_Columns.ManufacturerName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            ' The second separator sets off the consignment client and the two order number
            ' columns at the end of the grid.
            Asset_StockCageGrid_Columns.PostSeparator112451 = New GridColumn("PostSeparator112451", ColumnType.Separator, Width:=5, PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read)
            Asset_StockCageGrid_Columns.ConsignmentClientName = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbNewLine & "Client", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            ' The custom format "################0" prints the whole number with no group
            ' separators and always shows at least one digit. So 1234567 shows as "1234567" and 0
            ' shows as "0". Digits beyond the count of # are still printed, so long order numbers
            ' are not cut short. For integral values, the footer format "d0" also prints no
            ' separators.
            Asset_StockCageGrid_Columns.SalesOrderNo = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.SALESORDERNO, ColumnType.Numeric, "Consignment" & vbNewLine & "Order No", Width:=60, PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, ControlPermissionsSecurityGroup:="Stock Cages", DefaultCellStyleFormat:="################0", SummaryFormatString:="d0")
            ' Same formats as the consignment order column, but this one is right aligned.
            Asset_StockCageGrid_Columns.DispatchOrderNo = New GridColumn(GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.DISPATCHORDERNO, ColumnType.Numeric, "Dispatch" & vbNewLine & "Order No", Width:=60, PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, ControlPermissionsSecurityGroup:="Stock Cages", DefaultCellStyleFormat:="################0", SummaryFormatString:="d0", Alignment:=Drawing.ContentAlignment.MiddleRight)
            ' Opening an asset needs the Assets group rather than Stock Cages. The 29 is the
            ' column width, passed by position.
            Asset_StockCageGrid_Columns.EditAssetButton = New GridColumn("ASSET_STOCKCAGEGRID_EDITASSETBUTTON", ColumnType.Button, ">>", 29, PinnedPosition:=PinnedColumnPosition.Right, DesignPermissionType:=PermissionType.ReadWrite, IsDataBound:=True, CanChange:=False, ControlPermissionsSecurityGroup:="Assets")

            ' The key field is ASSETID, matched by the hidden AssetID column. The third boolean is
            ' True, as in the layer grid, and the fifth is False.
            Asset_StockCageGrid = New Grid("Asset_StockCageGrid", GetType(Asset_StockCageGrid_Columns), GALROREN.Common.DAL.Silos.Asset_StockCageList.Fields.ASSETID, PermissionType.ReadWrite, False, False, True, False, False, False, "Stock Cages", False, Nothing, Nothing, Nothing, False, False)

            ' The asset movement grid again starts with the same six bookkeeping columns.
            Movement_StockCageAssetGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, IsDataBound:=False)
            Movement_StockCageAssetGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, IsDataBound:=False)
            Movement_StockCageAssetGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, IsDataBound:=False)
            Movement_StockCageAssetGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, IsDataBound:=False)
            Movement_StockCageAssetGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Width:=21, PinnedPosition:=PinnedColumnPosition.Left)
            Movement_StockCageAssetGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, IsDataBound:=False)
            ' FilterStockCageStockLocationID is a hidden numeric column. This constructor gives it
            ' no caption, security group or other role.
            Movement_StockCageAssetGrid_Columns.FilterStockCageStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.FILTERSTOCKCAGESTOCKLOCATIONID, ColumnType.Numeric)
            ' HasStocktakeID is the EnableColumn of the Stocktake >> button column further down,
            ' so it must be assigned before that column.
            Movement_StockCageAssetGrid_Columns.HasStocktakeID = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.HASSTOCKTAKEID, ColumnType.Bool)
            ' MovementID is the hidden column for this grid's key field.
            Movement_StockCageAssetGrid_Columns.MovementID = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.MOVEMENTID, ColumnType.Numeric)
            ' StocktakeID sits beside HasStocktakeID. The Stocktake >> button is enabled from the
            ' flag column, not from the ID, so the data has to keep the two consistent.
            Movement_StockCageAssetGrid_Columns.StocktakeID = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.STOCKTAKEID, ColumnType.Numeric)
            Movement_StockCageAssetGrid_Columns.AssetSerialNo = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=25, ControlPermissionsSecurityGroup:="Stock Cages")
            ' Movement Type has a MinWidth of 30, the same as the matching column in the Stock
            ' Cage Movements grid.
            Movement_StockCageAssetGrid_Columns.MovementTypeName = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.MOVEMENTTYPENAME, ColumnType.Text, "Movement" & vbNewLine & "Type", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=30, ControlPermissionsSecurityGroup:="Stock Cages")
            ' The From and To full-name columns each take a MinWidth of 154, the widest in this
            ' grid. Together they need at least 154 + 154 = 308.
            Movement_StockCageAssetGrid_Columns.FromStockLocationFullName = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.FROMSTOCKLOCATIONFULLNAME, ColumnType.Text, "From Stock Item" & vbNewLine & "Ref & Layer", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=154, ControlPermissionsSecurityGroup:="Stock Cages")
            Movement_StockCageAssetGrid_Columns.ToStockLocationFullName = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.TOSTOCKLOCATIONFULLNAME, ColumnType.Text, "To Stock Cage" & vbNewLine & "Ref & Layer", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=154, ControlPermissionsSecurityGroup:="Stock Cages")
            Movement_StockCageAssetGrid_Columns.AssetTypeName = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset" & vbNewLine & "Type", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=25, ControlPermissionsSecurityGroup:="Stock Cages")
            Movement_StockCageAssetGrid_Columns.AssetModelName = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            Movement_StockCageAssetGrid_Columns.ManufacturerName = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            ' The owner column copies the asset grid's field, caption and MinWidth of 50.
            Movement_StockCageAssetGrid_Columns.CompositeOwnerClientName = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.Text, "Owner" & vbNewLine & "(or Suggested)", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            Movement_StockCageAssetGrid_Columns.ConsignmentClientName = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbNewLine & "Client", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            ' This column sets the footer format d0 but no SummaryType. The layer grid's asset
            ' count, by contrast, sets SummaryType Sum.
            Movement_StockCageAssetGrid_Columns.SalesOrderNo = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.SALESORDERNO, ColumnType.Numeric, "Consignment" & vbNewLine & "Order No", Width:=60, PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, ControlPermissionsSecurityGroup:="Stock Cages", DefaultCellStyleFormat:="################0", SummaryFormatString:="d0")
            Movement_StockCageAssetGrid_Columns.ServiceContractName = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbNewLine & "Contract", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            Movement_StockCageAssetGrid_Columns.PostSeparator121764 = New GridColumn("PostSeparator121764", ColumnType.Separator, Width:=5, PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read)
            ' Stocktake Ref has a separator on each side, PostSeparator before it and PreSeparator
            ' after it. Its MinWidth of 5 lets it shrink almost to nothing.
            Movement_StockCageAssetGrid_Columns.StocktakeRef = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.STOCKTAKEREF, ColumnType.Text, "Stocktake Ref", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=5, ControlPermissionsSecurityGroup:="Stock Cages")
            Movement_StockCageAssetGrid_Columns.PreSeparator121758 = New GridColumn("PreSeparator121758", ColumnType.Separator, Width:=5, PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read)
            ' Movement By here has a MinWidth of 25. The same AddedText column in the Stock Cage
            ' Movements grid has a MinWidth of 53.
            Movement_StockCageAssetGrid_Columns.AddedText = New GridColumn(GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.ADDEDTEXT, ColumnType.Text, "Movement By", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=25, ControlPermissionsSecurityGroup:="Stock Cages")
            ' Enabled only from HasStocktakeID, and it needs the Stocktake group rather than Stock
            ' Cages. The 95 is the column width, passed by position.
            Movement_StockCageAssetGrid_Columns.EditStocktakeButton = New GridColumn("MOVEMENT_STOCKCAGEASSETGRID_EDITSTOCKTAKEBUTTON", ColumnType.Button, "Stocktake >>", 95, PinnedPosition:=PinnedColumnPosition.Right, DesignPermissionType:=PermissionType.ReadWrite, IsDataBound:=True, CanChange:=False, ControlPermissionsSecurityGroup:="Stocktake", EnableColumn:=Movement_StockCageAssetGrid_Columns.HasStocktakeID)

            ' The key field is MOVEMENTID. The flags match StockLocationMovementGrid exactly.
            Movement_StockCageAssetGrid = New Grid("Movement_StockCageAssetGrid", GetType(Movement_StockCageAssetGrid_Columns), GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.Fields.MOVEMENTID, PermissionType.ReadWrite, False, False, False, False, False, False, "Stock Cages", False, Nothing, Nothing, Nothing, False, False)

            ' The Stock Cage Movements tab takes its columns from
            ' StockLocationMovement_ItemStockLocationList, not from a list specific to stock
            ' cages.
            StockLocationMovementGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, IsDataBound:=False)
            ' The Stock Cage Movements grid also begins with the six bookkeeping columns, named
            ' exactly as in the other three grids.
            StockLocationMovementGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, IsDataBound:=False)
            StockLocationMovementGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, IsDataBound:=False)
            StockLocationMovementGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, IsDataBound:=False)
            StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Width:=21, PinnedPosition:=PinnedColumnPosition.Left)
            StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, IsDataBound:=False)
            ' HasPickListID and HasStocktakeID are the EnableColumns of the two dropdown items
            ' below, so both must exist before the dropdown column is built.
            StockLocationMovementGrid_Columns.HasPickListID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.HASPICKLISTID, ColumnType.Bool)
            StockLocationMovementGrid_Columns.HasStocktakeID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.HASSTOCKTAKEID, ColumnType.Bool)
            ' ItemStockLocationID is a hidden column, distinct from MovementID, which serves as
            ' this grid's key.
            StockLocationMovementGrid_Columns.ItemStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.ITEMSTOCKLOCATIONID, ColumnType.Numeric)
            StockLocationMovementGrid_Columns.MovementID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.MOVEMENTID, ColumnType.Numeric)
            ' PickListID and StocktakeID are kept as hidden numeric columns next to their Has
            ' flags. The dropdown items are enabled from the flags only.
            StockLocationMovementGrid_Columns.PickListID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.PICKLISTID, ColumnType.Numeric)
            StockLocationMovementGrid_Columns.StocktakeID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.STOCKTAKEID, ColumnType.Numeric)
            ' From and To each get three name columns: location at MinWidth 50, then stock
            ' location and handling unit at 75 each. The six together need at least 2 × (50 + 75 +
            ' 75) = 400.
            StockLocationMovementGrid_Columns.MovementTypeName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.MOVEMENTTYPENAME, ColumnType.Text, "Movement" & vbNewLine & "Type", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=30, ControlPermissionsSecurityGroup:="Stock Cages")
            StockLocationMovementGrid_Columns.FromLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.FROMLOCATIONNAME, ColumnType.Text, "From" & vbNewLine & "Location", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            StockLocationMovementGrid_Columns.FromStockLocationStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.FROMSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "From" & vbNewLine & "Stock Location", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=75, ControlPermissionsSecurityGroup:="Stock Cages")
            StockLocationMovementGrid_Columns.FromHandlingUnitStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.FROMHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "From" & vbNewLine & "Handling Unit", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=75, ControlPermissionsSecurityGroup:="Stock Cages")
            StockLocationMovementGrid_Columns.ToLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.TOLOCATIONNAME, ColumnType.Text, "To" & vbNewLine & "Location", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=50, ControlPermissionsSecurityGroup:="Stock Cages")
            StockLocationMovementGrid_Columns.ToStockLocationStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.TOSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "To" & vbNewLine & "Stock Location", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=75, ControlPermissionsSecurityGroup:="Stock Cages")
            StockLocationMovementGrid_Columns.ToHandlingUnitStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.TOHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "To" & vbNewLine & "Handling Unit", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=75, ControlPermissionsSecurityGroup:="Stock Cages")
            ' This separator opens the block of reference columns, Transfer List Ref and Stocktake
            ' Ref.
            StockLocationMovementGrid_Columns.PreSeparator129363 = New GridColumn("PreSeparator129363", ColumnType.Separator, Width:=5, PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read)
            ' PickList data carries the caption Transfer List Ref. The dropdown below calls the
            ' same data Transfer List.
            StockLocationMovementGrid_Columns.PickListRef = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.PICKLISTREF, ColumnType.Text, "Transfer List Ref", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=5, ControlPermissionsSecurityGroup:="Stock Cages")
            ' Stocktake Ref keeps the MinWidth of 5 it has in the asset movement grid.
            StockLocationMovementGrid_Columns.StocktakeRef = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.STOCKTAKEREF, ColumnType.Text, "Stocktake Ref", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=5, ControlPermissionsSecurityGroup:="Stock Cages")
            ' This separator closes the reference block before the Movement By column.
            StockLocationMovementGrid_Columns.PostSeparator129371 = New GridColumn("PostSeparator129371", ColumnType.Separator, Width:=5, PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read)
            ' Movement By here has a MinWidth of 53, wider than the 25 used for the same field in
            ' the asset movement grid.
            StockLocationMovementGrid_Columns.AddedText = New GridColumn(GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.ADDEDTEXT, ColumnType.Text, "Movement By", PinnedPosition:=PinnedColumnPosition.None, DesignPermissionType:=PermissionType.Read, MinWidth:=53, ControlPermissionsSecurityGroup:="Stock Cages")
            ' Unlike the layer grid's dropdown, this one sets no EnableColumn on the button
            ' itself. Each item is enabled from its own Has flag and stays visible when disabled.
            ' Pick lists are shown to the user as Transfer Lists, both here and in the PickListRef
            ' column, and the item's security group is Transfer Lists.
            StockLocationMovementGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton",
                                                                                          ColumnType.DropdownButton,
                                                                                          "View Related >>",
                                                                                          Width:=100,
                                                                                          PinnedPosition:=PinnedColumnPosition.Right,
                                                                                          DesignPermissionType:=PermissionType.ReadWrite,
                                                                                          ControlPermissionsSecurityGroup:="Universal Full Access",
                                                                                          DropdownButtonMenuItems:=New List(Of DropDownButtonMenuItem)(
                                                                                              {
                                                                                                New DropDownButtonMenuItem(
                                                                                                    "STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON",
                                                                                                    "Transfer List >>",
                                                                                                    ControlPermissionsSecurityGroup:="Transfer Lists",
                                                                                                    ImageKey:="GridDropdownButton",
                                                                                                    IsDataAction:=True,
                                                                                                    HideOnDisable:=False,
                                                                                                    EnableColumn:=StockLocationMovementGrid_Columns.HasPickListID
                                                                                                ),
                                                                                                New DropDownButtonMenuItem(
                                                                                                    "STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON",
                                                                                                    "Stocktake >>",
                                                                                                    ControlPermissionsSecurityGroup:="Stocktake",
                                                                                                    ImageKey:="GridDropdownButton",
                                                                                                    IsDataAction:=False,
                                                                                                    HideOnDisable:=False,
                                                                                                    EnableColumn:=StockLocationMovementGrid_Columns.HasStocktakeID
                                                                                                )
                                                                                              }))

            ' Same flag set as the asset movement grid. The key MOVEMENTID here comes from the
            ' ItemStockLocation list rather than the stock cage asset list.
            StockLocationMovementGrid = New Grid("StockLocationMovementGrid", GetType(StockLocationMovementGrid_Columns), GALROREN.Common.DAL.Silos.StockLocationMovement_ItemStockLocationList.Fields.MOVEMENTID, PermissionType.ReadWrite, False, False, False, False, False, False, "Stock Cages", False, Nothing, Nothing, Nothing, False, False)

            ' The list fixes the order of the four tabs. "Main" matches MainTab's Name, so keep
            ' the two in step if either is renamed.
            Tabs = New TabStrip(New List(Of Tab)({MainTab,
                AssetTab,
                Movement_StockCageAssetTab,
                StockLocationMovement_StockCageTab}),
                 "Main")
            ' Called last, once Tabs holds all four tabs, and it uses the configuration stored at
            ' the start of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
    End Class

End Namespace
