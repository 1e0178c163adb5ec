' Builds and holds the controls for a list screen that summarises asset pre check in items by
' status. It covers header labels, a collapsible filter panel with two required date pickers, and
' a grid inside a single tab. The constructor creates every control up front with its font,
' caption and permission type. It then fills the Shared column definitions in Grid_Columns before
' it builds the Grid, which is given that structure's type. The configuration passed in is kept
' and later handed to the tab strip's key handler setup. Because the column definitions are
' Shared, each new Fields instance overwrites the ones an earlier instance assigned.
Imports RalnoRo.WinForms.Security

Namespace AssetPreCheckInItem_Summary.List
  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Set once in the constructor. In this class it is used only when the tab strip's custom key
    ''' handlers are wired up.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Overloads Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

    Public Overloads Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Overloads Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Overloads Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Overloads Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Overloads Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Preset on every instance by the property initializer. Being nullable, it can be cleared as
    ''' well as replaced by the caller.
    ''' </summary>
    Public Overloads Property AppScreenID As Integer? = 6123

    Public Overloads Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

    Public Overloads Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Overloads Property AddedFromDateFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Overloads Property AddedFromDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Overloads Property AddedToDateFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Overloads Property AddedToDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Built after all Grid_Columns properties are assigned, so the grid is created only once its
    ''' column definitions exist.
    ''' </summary>
    Public Overloads Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Holds the grid's column definitions as Shared properties. They belong to the type, not to a
    ''' Fields instance, so they are replaced each time a Fields object is constructed. The type
    ''' itself is passed to the Grid constructor.
    ''' </summary>
    Friend Structure Grid_Columns

      ''' <summary>
      ''' Bookkeeping columns for row state and errors. They carry no caption and use the Hidden
      ''' permission type.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

      ''' <summary>
      ''' Data columns, each named after a field constant from the summary list data layer, plus one
      ''' button column.
      ''' </summary>
      Public Shared Property AssetPreCheckInStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property AssetPreCheckInStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property AssetPreCheckInItemCount As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property ViewAssetPreCheckInItem_FullButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure


    ''' <summary>
    ''' Every control is created here and not lazily, so all properties are non-null once
    ''' construction finishes.
    ''' </summary>
    Public Sub New(configuration As Configuration)

      _cfg = configuration

      Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Pre Check In Summary"}
      Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The caption is built from the current user's display name and role when the constructor
      ' runs. It does not follow later changes to the current user.
      Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
      Me.FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
      ' Same caption and font as the expanded label, but drawn vertically for the collapsed form
      ' of the filter panel. The << and >> buttons below switch between the two states.
      Me.FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
      Me.FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
      Me.FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
      Me.FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
      Me.FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
      ' Starts empty and is left for filter validation messages. It uses a bold 8 point font in a
      ' yellow colour.
      Me.Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

      ' The two filter titles and the validation label get the Edit design permission type, like
      ' the date filter controls further down.
      With Me.FilterPanelExpandedFilterLabel
        .ControlPermissions.DesignPermissionType = PermissionType.Edit
      End With
      With Me.FilterPanelCollapsedFilterLabel
        .ControlPermissions.DesignPermissionType = PermissionType.Edit
      End With
      With Me.Filter_ValidationLabel
        .ControlPermissions.DesignPermissionType = PermissionType.Edit
      End With

      ' The tab's Name "Grid" is the same text as the second argument given to the TabStrip. Its
      ' security group is the same string as the one given to the grid and most of its columns.
      Me.GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Pre Check In Summary"}
      Me.GridTab.ControlPermissions.SecurityGroup = "Asset Pre Check In Summary"
      ' Both date pickers use the dd/MM/yyyy pattern, and their min and max strings are written in
      ' that same order. Both are required filters, which is why their label captions end with an
      ' asterisk.
      Me.AddedFromDateFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "AddedFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
      With Me.AddedFromDateFilterDatePicker
        .ControlPermissions.DesignPermissionType = PermissionType.Edit
      End With
      Me.AddedFromDateFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Pre Check In Date From: *"}
      With Me.AddedFromDateFilterDatePicker_Label
        .ControlPermissions.DesignPermissionType = PermissionType.Edit
      End With
      ' Built the same way as the from-date picker. Only its name differs, and nothing here checks
      ' that the to-date is not earlier than the from-date.
      Me.AddedToDateFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "AddedToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
      With Me.AddedToDateFilterDatePicker
        .ControlPermissions.DesignPermissionType = PermissionType.Edit
      End With
      Me.AddedToDateFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Pre Check In Date To: *"}
      With Me.AddedToDateFilterDatePicker_Label
        .ControlPermissions.DesignPermissionType = PermissionType.Edit
      End With

      ' The six bookkeeping columns share the same argument list apart from their names. The
      ' exception is COLUMN_ERRORBUTTON, which also passes 21 in the fourth position and is pinned
      ' to the left edge.
      Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' A HiddenID column with no caption. Its field constant is also the third argument to the
      ' Grid constructor.
      Grid_Columns.AssetPreCheckInStatusID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckInItem_SummaryList.Fields.ASSETPRECHECKINSTATUSID, RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenID, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The only visible text column. It is captioned Status, is view only, and passes 50 in the
      ' eleventh position.
      Grid_Columns.AssetPreCheckInStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckInItem_SummaryList.Fields.ASSETPRECHECKINSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Pre Check In Summary", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Right aligned and captioned "No of Assets". It is the only column with the Total summary
      ' type, and it passes the "n0" format in three places.
      Grid_Columns.AssetPreCheckInItemCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.AssetPreCheckInItem_SummaryList.Fields.ASSETPRECHECKINITEMCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.HiddenID, "No of Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In Summary", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Total, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      ' Named by a literal and not by a data field constant. It is pinned to the right edge with
      ' the Edit permission type, and it is the only column that passes True in the seventh
      ' position.
      Grid_Columns.ViewAssetPreCheckInItem_FullButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_VIEWASSETPRECHECKINITEM_FULLBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "Asset Pre Check In Summary", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Receives the Grid_Columns type, so every column property above must already be assigned at
      ' this point. The status ID field is passed as the third argument.
      Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.AssetPreCheckInItem_SummaryList.Fields.ASSETPRECHECKINSTATUSID, PermissionType.Edit, False, False, False, False, False, False, "Asset Pre Check In Summary", False, Nothing, Nothing, Nothing, False, False)

      ' The strip holds just the one tab, and "Grid" matches that tab's Name.
      Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({Me.GridTab}), "Grid")
      ' Must run after Tabs is assigned on the line above. It passes along the configuration kept
      ' from the constructor.
      Me.Tabs.UseCustomKeyHandlers(_cfg)


    End Sub


  End Class
End Namespace
