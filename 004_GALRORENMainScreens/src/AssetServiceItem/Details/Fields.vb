' Builds the controls and grid column definitions for the asset processing details screen and
' exposes them through the IFields properties. The constructor creates, in order, the header
' labels, the filter panel buttons and labels, the three action buttons, the asset and step type
' filter controls, the grid columns, the Grid and the tab strip. Grid column definitions live in
' shared properties of Grid_Columns, so every new instance overwrites the definitions seen by all
' others. The column properties are filled before the Grid is built from GetType(Grid_Columns),
' and the tab strip is wired to the stored configuration last. The nullable record properties
' start as Nothing and nothing in this class assigns them.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL.Silos.SalesOrderLineAll_List
Imports GALROREN.Common.DAL.Silos.AssetServiceItem_List
Imports RalnoRo.WinForms.Base.Interfaces

Imports Telerik.WinControls

Namespace AssetServiceItem.Details
Public Class Fields
    Implements IFields

#Region "Public"

    ''' <summary>
    ''' Stores the configuration first because the last step, UseCustomKeyHandlers on the tab strip,
    ''' reads it.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        Me._cfg = configuration

        ' The title caption is fixed text, while the subtitle label below gets only a font and
        ' colour here, so its caption stays unset until other code assigns one.
        Me.HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Asset Processing"
        }

        Me.HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' The caption is read from WFSV.CurrentUser once, when the screen is built. Turning
        ' AutoSize off keeps the label at the size the layout gives it, so TopRight alignment pins
        ' the text to the right edge.
        Me.HeaderPanelUserInfoLabel = New Label() With {
            .Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25, False, False),
            .ForeColor = Color.White,
            .TextAlignment = Drawing.ContentAlignment.TopRight
        }

        Me.FilterPanelExpandedFilterLabel = New Label() With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White
        }

        ' Carries the same caption as the expanded label but is drawn vertically, for the narrow
        ' strip shown when the filter panel is collapsed.
        Me.FilterPanelCollapsedFilterLabel = New Label() With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .TextOrientation = System.Windows.Forms.Orientation.Vertical
        }

        ' All four filter panel buttons use a height of 29. The ampersand in "&Filter" and
        ' "C&lear" marks the access key, Alt+F and Alt+L.
        Me.FilterPanelCollapseButton = New Button() With {
                .Caption = "<<",
                .Height = 29
            }
        Me.FilterPanelExpandButton = New Button() With {
                .Caption = ">>",
                .Height = 29
            }
        Me.FilterPanelFilterButton = New Button() With {
                .Caption = "&Filter",
                .Height = 29
            }
        Me.FilterPanelClearButton = New Button() With {
                .Caption = "C&lear",
                .Height = 29
            }

        ' Starts with an empty caption, so nothing shows until a validation message is written
        ' into it.
        Me.Filter_ValidationLabel = New Label() With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True, False),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' These three filter panel labels are marked AlwaysVisibleToAll, so the panel text does
        ' not depend on a security group.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysVisibleToAll
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysVisibleToAll
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.AlwaysVisibleToAll

        ' The tab's Name "Main" is the same string later passed to the TabStrip as its selected or
        ' default key, so the two must change together.
        Me.MainTab = New Tab() With {
            .Name = "Main",
            .Caption = "Asset Processing"
        }
        MainTab.ControlPermissions.SecurityGroup = "Asset Processing"

        ' Each action button has its own security group ("Assets", "Asset Processing", "Asset
        ' Query"), so a user's permissions decide them one by one. Only the query button sets
        ' IsDataAction to True. The F1 to F3 text is part of the caption only.
        Me.EditSalesOrderLine_StockLayerStockLocationIDButton = New Button() With {.Caption = "Move to Stock C&age (F1)", .Name = "EditSalesOrderLine_StockLayerStockLocationID", .Height = 29, .IsDataAction = False}
        EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.SecurityGroup = "Assets"
        Me.EditAssetServiceItemButton = New Button() With {.Caption = "&Process Item (F2)", .Name = "EditAssetServiceItem", .Height = 29, .IsDataAction = False}
        EditAssetServiceItemButton.ControlPermissions.SecurityGroup = "Asset Processing"
        Me.AddAsset_QueryButton = New Button() With {.Caption = "Asset &Query (F3)", .Name = "AddAsset_Query", .Height = 29, .IsDataAction = True}
        AddAsset_QueryButton.ControlPermissions.SecurityGroup = "Asset Query"


        ' The asset filter is required, as the asterisk in its label shows, yet marked
        ' ReadOnlyToAll, so the user cannot type in it directly. The ">>" button built next sits
        ' beside it as the way to set it.
        Me.SalesOrderLineIDFilterSelector = New NonMaskedTextBox() With {.Name = "SalesOrderLineIDFilterSelector", .IsRequired = True, .IsFilter = True, .Height = 23}
        SalesOrderLineIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyToAll
        Me.SalesOrderLineIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset: *"}
        SalesOrderLineIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyToAll
        Me.SalesOrderLineIDFilterSelector_Button = New Button With {.Caption = ">>"}

        ' The step type combo is a filter without IsRequired, so it may be left empty. No items
        ' are added here.
        Me.ServiceItemTypeIDFilterComboBox = New ComboBox() With {
            .Name = "ServiceItemTypeIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        Me.ServiceItemTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AlwaysVisibleToAll

        Me.ServiceItemTypeIDFilterComboBox_Label = New Label() With {
            .IsFilterLabel = True,
            .ForeColor = Color.White,
            .Caption = "Step Type:"
        }
        Me.ServiceItemTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AlwaysVisibleToAll

        ' AssetServiceItem_List Locked grid columns 
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from the other locked columns by a fourth argument of 21 and by being pinned to
        ' the left.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Define normal grid columns
        Grid_Columns.AssetServiceItemID = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.ASSETSERVICEITEMID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Boolean column with no caption and FullAccess. The Images button column later takes it
        ' as its last argument, so it has to be assigned first.
        Grid_Columns.CanHaveAssetServiceFile = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.CANHAVEASSETSERVICEFILE, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesOrderLineID = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.SALESORDERLINEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ServiceItemTypeID = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.SERVICEITEMTYPEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The visible columns have captions, are ReadOnlyToAll and use the "Asset Processing"
        ' security group. vbCrLf in a caption splits the header over two lines, as in "Process"
        ' and "Result".
        Grid_Columns.ServiceItemFullName = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.SERVICEITEMFULLNAME, ColumnType.Text, "Service Step", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyToAll, False, False, False, False, 83, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CompositeFailureCode = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.COMPOSITEFAILURECODE, ColumnType.Text, "Process" & vbCrLf & "Result", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyToAll, False, False, False, False, 50, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ResultsText = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.RESULTSTEXT, ColumnType.Text, "Results", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyToAll, False, False, False, False, 211, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetServiceItemStatusName = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.ASSETSERVICEITEMSTATUSNAME, ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyToAll, False, False, False, False, 50, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProcessedText = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.PROCESSEDTEXT, ColumnType.Text, "Processed By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyToAll, False, False, False, False, 25, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Right aligned with "n0" format strings, so the .NET numeric format shows whole numbers
        ' with group separators. For example, 1234 displays as "1,234" under an English culture.
        Grid_Columns.AssetServiceFileCount = New GridColumn(GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.ASSETSERVICEFILECOUNT, ColumnType.Number, "No of" & vbCrLf & "Images", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyToAll, False, False, False, False, Nothing, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        'Define Edit Buttons
        Grid_Columns.EditAssetServiceItem_FileButton = New GridColumn("GRID_EDITASSETSERVICEITEM_FILEBUTTON", ColumnType.Button, "Images >>", 75, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.AlwaysVisibleToAll, True, False, False, False, Nothing, Nothing, Nothing, "Asset Processing", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.CanHaveAssetServiceFile)

        ' The grid is keyed on ASSETSERVICEITEMID and is given GetType(Grid_Columns) rather than a
        ' list, so every shared column property above is set before this call. That includes the
        ' Images button column, which depends on CanHaveAssetServiceFile.
        Me.Grid = New Grid("Grid" _
                   , GetType(Grid_Columns) _
                   , GALROREN.Common.DAL.Silos.AssetServiceItem_List.Fields.ASSETSERVICEITEMID _
                   , PermissionType.AlwaysVisibleToAll _
                   , False _
                   , False _
                   , True _
                   , False _
                   , False _
                   , False _
                   , "Asset Processing" _
                   , False _
                   , Nothing _
                   , Nothing _
                   , Nothing _
                   , False _
                   , False
                 )

        ' The strip holds a single tab, MainTab, and selects it by the name "Main".
        Me.Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
        ' The cast to the base Configuration type relies on _cfg having been assigned at the top
        ' of the constructor.
        Me.Tabs.UseCustomKeyHandlers(CType(_cfg, RalnoRo.WinForms.Base.Configuration))
    End Sub

#End Region

#Region "Private"

    ''' <summary>
    ''' Assigned only in the constructor and read once, by the tab strip key handler setup.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "IFields"

#Region "Properties"

    ''' <summary>
    ''' These three labels make up the header panel. Only the title and the user info get captions
    ''' here.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label

    Public Property HeaderPanelSubTitleLabel As Label

    Public Property HeaderPanelUserInfoLabel As Label

    Public Property FilterPanelClearButton As Button

    Public Property FilterPanelFilterButton As Button

    Public Property FilterPanelExpandedFilterLabel As Label

    Public Property FilterPanelCollapsedFilterLabel As Label

    Public Property FilterPanelCollapseButton As Button

    Public Property FilterPanelExpandButton As Button

    ''' <summary>
    ''' Holds filter validation text, which starts empty.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label

    ' Asset Processing Main Details Screen App Screen ID . 
    Public Property AppScreenID As Integer? = 4058

    ''' <summary>
    ''' Holds only MainTab, built in the constructor.
    ''' </summary>
    Public Property Tabs As TabStrip

    Public Property MainTab As Tab

    Public Property EditSalesOrderLine_StockLayerStockLocationIDButton As Button

    Public Property EditAssetServiceItemButton As Button

    Public Property AddAsset_QueryButton As Button

    ''' <summary>
    ''' The text box shows the asset filter, while SalesOrderLineID below holds the numeric ID as a
    ''' separate value. Nothing in this class keeps the two in step.
    ''' </summary>
    Public Property SalesOrderLineIDFilterSelector As NonMaskedTextBox

    Public Property SalesOrderLineID As Integer?

    Public Property SalesOrderLineIDFilterSelector_Button As Button

    Public Property SalesOrderLineIDFilterSelector_Label As Label

    Public Property ServiceItemTypeIDFilterComboBox As ComboBox

    Public Property ServiceItemTypeIDFilterComboBox_Label As Label

    ''' <summary>
    ''' These record context values are nullable and start as Nothing. For the Booleans, Nothing is
    ''' a third state that is neither True nor False, and no code here assigns any of them.
    ''' </summary>
    Public Property DeliveryPalletStockLocationID As Integer? = Nothing

    Public Property DeliveryPalletStockLocationName As String = Nothing

    Public Property IsDispatchApproved As Boolean? = Nothing

    Public Property IsProcessingLocked As Boolean? = Nothing

    Public Property IsStockLocationRequiredAfterProcessing As Boolean? = Nothing

    Public Property IsTransferredOrDispatchOrDestructionApproved As Boolean? = Nothing

    Public Property NextAssetServiceItemID As Integer? = Nothing

    Public Property SalesOrderID As Integer? = Nothing

    Public Property SalesOrderLineText As String = Nothing

    Public Property StockLocationID As Integer? = Nothing

    ''' <summary>
    ''' Built from the Grid_Columns definitions in the constructor, after all of those properties
    ''' are set.
    ''' </summary>
    Public Property Grid As Grid

#End Region

#End Region

#Region "Grid Columns"

    ''' <summary>
    ''' Serves as a type that groups the column definitions as shared properties, and is handed to
    ''' the Grid by type. Because the properties are shared, one set exists for the whole process
    ''' and each Fields constructor replaces it.
    ''' </summary>
    Friend Structure Grid_Columns

        ''' <summary>
        ''' Visual Basic requires a Structure to declare at least one instance variable or event.
        ''' This field exists to meet that rule and holds no data.
        ''' </summary>
        Private _unused As Integer

        ''' <summary>
        ''' The six COLUMN_ properties are the locked columns. They are created with names in
        ''' capitals rather than with data field constants.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn

        Public Shared Property COLUMN_HASCHANGED As GridColumn

        Public Shared Property COLUMN_ISDELETED As GridColumn

        Public Shared Property COLUMN_ERRORFLAG As GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As GridColumn

        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' These columns take their names from the AssetServiceItem_List.Fields constants, so their
        ''' names follow those constants rather than literal text.
        ''' </summary>
        Public Shared Property AssetServiceItemID As GridColumn

        Public Shared Property CanHaveAssetServiceFile As GridColumn

        Public Shared Property SalesOrderLineID As GridColumn

        Public Shared Property ServiceItemTypeID As GridColumn

        Public Shared Property TrafficLightID As GridColumn

        Public Shared Property ServiceItemFullName As GridColumn

        Public Shared Property CompositeFailureCode As GridColumn

        Public Shared Property ResultsText As GridColumn

        Public Shared Property AssetServiceItemStatusName As GridColumn

        Public Shared Property ProcessedText As GridColumn

        Public Shared Property AssetServiceFileCount As GridColumn

        ''' <summary>
        ''' The only button column, pinned to the right under the caption "Images &gt;&gt;". It is
        ''' built with CanHaveAssetServiceFile as its last constructor argument.
        ''' </summary>
        Public Shared Property EditAssetServiceItem_FileButton As GridColumn

    End Structure

#End Region

End Class
End Namespace
