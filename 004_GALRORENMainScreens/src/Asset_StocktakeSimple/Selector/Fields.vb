' Builds the controls and grid layout for a screen that lists assets for stocktaking and lets the
' user pick one with a Select button. The Fields constructor creates the header labels, the Clear
' and Cancel buttons, and the search box with its label. It then fills every shared Grid_Columns
' slot, and only after that creates the Grid, passing it the Grid_Columns type and the ASSETID
' field. The Grid_DATA module keeps one shared CacheItem, and IsValid decides whether that item
' can still be used, dropping it once it is missing from the cache table or past its expiry.
Namespace Asset_StocktakeSimple.Selector
    ''' <summary>
    ''' Each instance gets its own labels, buttons and Grid. The column definitions, however, are
    ''' Shared properties of Grid_Columns, so every new Fields replaces the column objects seen by
    ''' all earlier instances.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

#Region "HEADER PANEL FIELDS"
        ''' <summary>
        ''' The title gets a fixed caption in the constructor, while the subtitle below is styled
        ''' but given no caption there.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

#End Region

#Region "MAIN STANDARD FOOTER BUTTON FIELDS"
        ''' <summary>
        ''' The constructor creates both footer buttons with DefaultTabStop set to False.
        ''' </summary>
        Public Property MainClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

#End Region

#Region "SEARCH FIELDS"
        'Label for Search TextBox
        Public Property SearchTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        'Search TextBox Trigger
        Public Property SearchTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "SPAWN PARAMS"
        ''' <summary>
        ''' Nullable so that Nothing can stand for "no value"; the constructor sets all three
        ''' properties to Nothing.
        ''' </summary>
        Public Property AssetID As Integer?
        Public Property AssetSerialNo As String
        Public Property StocktakeStockLocationID As Integer?
#End Region


        ''' <summary>
        ''' The steps run in a fixed order: controls first, then all grid columns, then the Grid
        ''' itself.
        ''' </summary>
        Public Sub New(configuration As Configuration)

#Region "CONSTRUCTOR - SPAWN PARAMS"
            'Spawn Fields
            AssetID = Nothing
            AssetSerialNo = Nothing
            StocktakeStockLocationID = Nothing
#End Region

#Region "CONSTRUCTOR - HEADER PANEL CONTROLS"
            ' Font size 14 for the white title, against 12 for the yellow subtitle.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
                                                                    .ForeColor = Color.White,
                                                                    .Caption = "Select Asset to Stocktake"}


            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
                                                                    .ForeColor = Color.Yellow}

#End Region

#Region "CONSTRUCTOR - MAIN STANDARD FOOTER BUTTON CONTROLS"
            ' The ampersand marks the next letter as the access key in the usual WinForms way,
            ' giving C for Cancel and l for Clear.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Cancel",
                                                                        .DefaultTabStop = False}
            MainClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear",
                                                                        .DefaultTabStop = False}


#End Region

#Region "CONSTRUCTOR - SEARCH CONTROLS"
            'Search Label
            SearchTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Search:"}
            ' The label gets a Full design permission but, unlike the search box, no security
            ' group.
            SearchTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

            'Search TextBox
            SearchTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SearchTextBox"}
            ' The search box uses the same "Universal Full Access" group as the visible grid
            ' columns, the Select button and the grid.
            SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
            SearchTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

#End Region

#Region "GRID COLUMNS"

            ' The three ID columns (AssetID, StocktakeStockLocationID, TrafficLightID) are
            ' declared Hidden, with Locked permission, no caption and no security group. The
            ' visible text columns differ on each of these points, using View permission, a
            ' caption and the group.
            Grid_Columns.AssetID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.Fields.ASSETID, RalnoRo.WinForms.Controls.Grids.ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Locked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StocktakeStockLocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.Fields.STOCKTAKESTOCKLOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Locked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Locked, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Serial No is pinned left. The separator that follows it is also pinned left, so the
            ' pair stays together when the other columns scroll.
            Grid_Columns.AssetSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.Fields.ASSETSERIALNO, RalnoRo.WinForms.Controls.Grids.ColumnType.RadGridViewTextBoxColumn, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Separator columns take their own literal name instead of a data field. They pass 5
            ' in the position where the Select button passes 55.
            Grid_Columns.PostSeparator128451 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator128451", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.Fields.ASSETTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.RadGridViewTextBoxColumn, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.Fields.ASSETMODELNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.RadGridViewTextBoxColumn, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.Fields.MANUFACTURERNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.RadGridViewTextBoxColumn, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BadgeClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.Fields.BADGECLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.RadGridViewTextBoxColumn, "Badge", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the separator after Serial No, this separator is not pinned. It sits just
            ' before the Status column.
            Grid_Columns.PreSeparator128486 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator128486", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StocktakeItemStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.Fields.STOCKTAKEITEMSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.RadGridViewTextBoxColumn, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Select column is the only one with Full permission and True as its seventh
            ' argument. It is pinned right and named GRID_SELECTBUTTON rather than after a search
            ' field.
            Grid_Columns.SelectButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
#End Region

            ' Created after every Grid_Columns property has been assigned. It is passed that type
            ' rather than the column objects, together with ASSETID, the same field as the hidden
            ' AssetID column.
            Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.Fields.ASSETID, RalnoRo.WinForms.Security.PermissionType.Full, False, False, True, False, False, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)

        End Sub


#Region "GRID"
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' The constructor never assigns this label, so it stays Nothing unless set from elsewhere.
        ''' </summary>
        Public Property Grid_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Holds no instance data: every member is Shared, so the structure acts as a named set of
        ''' column slots that the Grid receives through GetType.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property AssetID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StocktakeStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PostSeparator128451 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ManufacturerName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property BadgeClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PreSeparator128486 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StocktakeItemStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property SelectButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure
#End Region

    End Class

    ''' <summary>
    ''' Module members are shared across the whole program, so one CacheItem serves every Fields
    ''' instance in this namespace.
    ''' </summary>
    Friend Module Grid_DATA
        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when a CacheItem is held, its ID still exists in the cache table, and
        ''' its expiry is later than now. Example: with an expiry of 10:00 and a check at exactly
        ''' 10:00, the &lt;= test treats the item as expired. The combined condition uses Or, which
        ''' does not short-circuit, so the cache lookup runs even when the item has already expired.
        ''' </summary>
        Public Function IsValid() As Boolean

            'No Cache Object
            If CacheItem Is Nothing Then
                ' A missing item returns False without touching the data layer.
                Return False
            End If

            'Does it Exist in Cache Table,
            'If Not, we know it Has been Therefore Removed
            If APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheExists(CacheItem.CacheItemID) = False _
            Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' Clearing the item means any later call fails at the Nothing check above, without
                ' another cache lookup, until a new CacheItem is assigned.
                CacheItem = Nothing
                Return False
            End If

            'Otherwise valid data
            Return True

        End Function


    End Module
End Namespace
