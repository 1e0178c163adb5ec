' Builds, in one constructor, the controls for a service contract assignment details screen and
' exposes them through IFields as public properties: header labels, a collapsible filter panel,
' six filter combo boxes with labels, action buttons, one tab and an editable grid. Construction
' runs in a fixed order. Header and filter-panel controls come first, then the tab, buttons and
' filter combos, then the grid column definitions. Next comes the Grid, which receives those
' columns only through the Grid_Columns type, and last the TabStrip that wraps MainTab and takes
' the stored configuration for key handling. Column definitions are Shared, so every instance
' shares them, while all other controls belong to one instance.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.SpinnedControls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports SERVICECONTRACTASSIGNMENTLIST = GALROREN.Common.DAL.Silos.ServiceContractAssignment_List.Fields
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ServiceContractAssignment.Details

  ''' <summary>
  ''' Holds only control construction and property values; it contains no event handlers and no data
  ''' access.
  ''' </summary>
  Public Class Fields

    Implements IFields

    ''' <summary>
    ''' Assigned before any control is built; in this class its only use is the
    ''' Tabs.UseCustomKeyHandlers call at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Base.Configuration

#Region " Field Declarations 1 - Universal Fields "

    '-----------------------------------------------------------------------------------------------------------------------
    ' Universal Fields (not containing record-level permissions)
    '-----------------------------------------------------------------------------------------------------------------------

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    ''' <summary>
    ''' The constructor gives these four filter-panel buttons Height 29, the same height as the
    ''' save, cancel, add and calculate buttons, so a height change should be made to all of them
    ''' together.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    ''' <summary>
    ''' Created with fully opaque pale yellow text and a Hidden design permission, like the two
    ''' filter captions.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label

    ''' <summary>
    ''' Nullable, but the constructor always assigns it, so it is not Nothing right after
    ''' construction.
    ''' </summary>
    Public Property AppScreenID As Integer?

#End Region ' Universal Fields '

#Region " Field Declarations 2 - SpinnedControls (Tab) "

    '-----------------------------------------------------------------------------------------------------------------------
    ' SpinnedControls (Tabs)
    '-----------------------------------------------------------------------------------------------------------------------

    Public Property Tabs As TabStrip
    ''' <summary>
    ''' The only tab; it is the single entry in the list handed to the TabStrip, and its Name "Main"
    ''' is the same string passed as the TabStrip's second argument.
    ''' </summary>
    Public Property MainTab As Tab

#End Region ' SpinnedControls '

#Region " Field Declarations 3 - Buttons "

    '-----------------------------------------------------------------------------------------------------------------------
    ' Buttons
    '-----------------------------------------------------------------------------------------------------------------------

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    ''' <summary>
    ''' Like MainSaveButton, both of these are marked IsDataAction and use the "Service Contracts"
    ''' security group, while MainCancelButton has neither.
    ''' </summary>
    Public Property AddServiceContractAssignmentButton As Button
    Public Property CalcSuggestedServiceContractButton As Button

#End Region

#Region " Field Declarations 4 - FilterPanel Fields "

    '-----------------------------------------------------------------------------------------------------------------------
    ' FilterPanel Fields
    '-----------------------------------------------------------------------------------------------------------------------
    Public Property ClientIDFilterComboBox As ComboBox
    ''' <summary>
    ''' Each filter combo box is paired with a _Label property; all six combos and six labels get
    ''' DesignPermissionType Hidden in the constructor.
    ''' </summary>
    Public Property ClientIDFilterComboBox_Label As Label
    Public Property AssetTypeIDFilterComboBox As ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Label
    Public Property ServiceContractIDFilterComboBox As ComboBox
    Public Property ServiceContractIDFilterComboBox_Label As Label
    Public Property AssetModelIDFilterComboBox As ComboBox
    Public Property AssetModelIDFilterComboBox_Label As Label
    Public Property ModelGroupIDFilterComboBox As ComboBox
    Public Property ModelGroupIDFilterComboBox_Label As Label
    Public Property ManufacturerIDFilterComboBox As ComboBox
    Public Property ManufacturerIDFilterComboBox_Label As Label

#End Region ' FilterPanel Fields '

#Region " Field Declarations 5 - Grids "

    '-----------------------------------------------------------------------------------------------------------------------
    ' Grids
    '-----------------------------------------------------------------------------------------------------------------------
    Public Property Grid As Grid
    ''' <summary>
    ''' Every property is Shared and the Grid receives only GetType(Grid_Columns), so columns reach
    ''' the grid through this type rather than through an instance. Constructing a second Fields
    ''' replaces the column objects for every instance.
    ''' </summary>
    Friend Class Grid_Columns

      ''' <summary>
      ''' Bookkeeping columns bound by NameOf, so each bound name equals its property name, e.g.
      ''' NameOf(Grid_Columns.COLUMN_ISVALID) gives "COLUMN_ISVALID"; renaming a property also
      ''' renames the column.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      ''' <summary>
      ''' Key columns bound to SERVICECONTRACTASSIGNMENTLIST constants; ServiceContractAssignmentID
      ''' uses the same constant the Grid receives as its key field, so it must stay defined.
      ''' </summary>
      Public Shared Property AssetModelID As GridColumn
      Public Shared Property AssetTypeID As GridColumn
      Public Shared Property ClientID As GridColumn
      Public Shared Property ManufacturerID As GridColumn
      Public Shared Property ModelGroupID As GridColumn
      Public Shared Property ServiceContractAssignmentID As GridColumn

      ''' <summary>
      ''' ServiceContractID is declared here but built with the numeric, uncaptioned, NotApplicable
      ''' settings of the ID columns above; the rest of this group carries captions, Visible
      ''' permission and the "Service Contracts" group.
      ''' </summary>
      Public Shared Property ServiceContractID As GridColumn
      Public Shared Property ServiceContractName As GridColumn
      Public Shared Property ModelGroupName As GridColumn
      Public Shared Property AssetModelName As GridColumn
      Public Shared Property ManufacturerName As GridColumn
      Public Shared Property ManufactureYearFrom As GridColumn
      Public Shared Property ManufactureYearTo As GridColumn
      Public Shared Property IsInclUnknownManufactureYear As GridColumn

      ''' <summary>
      ''' Button columns bound to literal "GRID_" names rather than list constants, since no data
      ''' field backs them; all are pinned to the right edge.
      ''' </summary>
      Public Shared Property EditServiceContractButton As GridColumn
      Public Shared Property EditServiceContractAssignmentButton As GridColumn
      Public Shared Property DeleteButton As GridColumn

    End Class

#End Region ' Grids '

#Region " Sub New() "

    ''' <summary>
    ''' The steps must keep this order: _cfg before UseCustomKeyHandlers, every Grid_Columns
    ''' property before the Grid, and MainTab before the TabStrip that lists it.
    ''' </summary>
    Public Sub New(configuration As Base.Configuration)

      Me.AppScreenID = 4138
      _cfg = configuration

      HeaderPanelTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(14),
        .ForeColor = System.Drawing.Color.White,
        .Caption = "Contract Assignments"
      }

      HeaderPanelSubTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(12),
        .ForeColor = System.Drawing.Color.Yellow
      }

      ' Reads WFSV.CurrentUser during construction, so a current user must already be set; with
      ' display name "Name" and role "Role" the caption becomes "Name - Role", aligned top-right.
      HeaderPanelUserInfoLabel = New Label With {
        .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = StyleHelper.GetFont(8.25),
        .ForeColor = System.Drawing.Color.White,
        .TextAlignment = ContentAlignment.TopRight
      }

      FilterPanelExpandedFilterLabel = New Label With {
        .Caption = "Filters",
        .Font = StyleHelper.GetFont(14),
        .ForeColor = System.Drawing.Color.White
      }

      ' Same caption, font and colour as the expanded label but with vertical text, for the
      ' collapsed state of the filter panel.
      FilterPanelCollapsedFilterLabel = New Label With {
        .Caption = "Filters",
        .Font = StyleHelper.GetFont(14),
        .ForeColor = System.Drawing.Color.White,
        .TextOrientation = Orientation.Vertical
      }

      ' Collapse and expand are two separate buttons with "<<" and ">>" captions rather than one
      ' toggling button.
      FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}

      FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

      ' By the WinForms convention the ampersand marks the access key letter; across this class
      ' the keys are F, L, C, S, A and V, all distinct, so a new caption should avoid reusing one.
      FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}

      FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

      ' The three-integer FromArgb overload takes red, green and blue, giving an opaque pale
      ' yellow (255, 247, 91).
      Filter_ValidationLabel = New Label With {
        .Caption = "",
        .Font = StyleHelper.GetFont(8, True),
        .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
      }

      ' These three filter-panel labels get a Hidden design permission; the filter buttons and
      ' header labels get no permission setting here.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden

#Region " Tab 1: Main "

      ' The tab and the save, add and calculate buttons all share the "Service Contracts" security
      ' group, as do the visible grid columns and the Grid itself.
      MainTab = New Tab With {.Name = "Main", .Caption = "Contract Assignments"}
      MainTab.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Unlike Save, Cancel gets no IsDataAction flag and no security group, and it carries an
      ' explicit Name.
      MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel"}
      MainCancelButton.Height = 29
      MainCancelButton.DefaultTabStop = False

      ' Save has no Name set, while Cancel, Add and Calculate do.
      MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save"}
      MainSaveButton.Height = 29
      MainSaveButton.DefaultTabStop = False
      MainSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Add and calculate set IsDataAction after the initializer, while Save sets it inside it;
      ' the result is the same.
      AddServiceContractAssignmentButton = New Button With {.Caption = "&Add Contract Assignment", .Name = "AddServiceContractAssignment"}
      AddServiceContractAssignmentButton.Height = 29
      AddServiceContractAssignmentButton.IsDataAction = True
      AddServiceContractAssignmentButton.ControlPermissions.SecurityGroup = "Service Contracts"

      CalcSuggestedServiceContractButton = New Button With {.Caption = "Calculate Suggested Ser&vice Contracts", .Name = "CalcSuggestedServiceContract"}
      CalcSuggestedServiceContractButton.Height = 29
      CalcSuggestedServiceContractButton.IsDataAction = True
      CalcSuggestedServiceContractButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Client and Asset Type are the only filters with IsRequired; their label captions end with
      ' " *" by hand, so the text and the flag have to be kept in step.
      ClientIDFilterComboBox = New ComboBox With {.Name = "ClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
      ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
      ClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Client: *"}
      ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      AssetTypeIDFilterComboBox = New ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
      AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
      AssetTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Asset Type: *"}
      AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      ServiceContractIDFilterComboBox = New ComboBox With {.Name = "ServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}
      ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
      ServiceContractIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Service Contract:"}
      ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      AssetModelIDFilterComboBox = New ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
      AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
      AssetModelIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Model:"}
      AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      ModelGroupIDFilterComboBox = New ComboBox With {.Name = "ModelGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
      ModelGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
      ModelGroupIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Model Group:"}
      ModelGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      ManufacturerIDFilterComboBox = New ComboBox With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}
      ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
      ManufacturerIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Manufacturer:"}
      ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      ' All six bookkeeping columns share the same arguments apart from their names: String type,
      ' no caption, NotApplicable permission and every flag False.
      Grid_Columns.COLUMN_ISVALID = New GridColumn(NameOf(Grid_Columns.COLUMN_ISVALID), ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn(NameOf(Grid_Columns.COLUMN_HASCHANGED), ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn(NameOf(Grid_Columns.COLUMN_ISDELETED), ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORFLAG), ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Differs from its siblings only by the value 21 in the fourth argument and by being pinned
      ' left, so it stays at the left edge while the button columns stay at the right.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORBUTTON), ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORTEXT), ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Numeric ID columns with no caption and NotApplicable permission, the same settings as the
      ' bookkeeping columns, unlike the named columns below them.
      Grid_Columns.AssetModelID = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.ASSETMODELID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AssetTypeID = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.ASSETTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ClientID = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ManufacturerID = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.MANUFACTURERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ModelGroupID = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.MODELGROUPID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ServiceContractAssignmentID = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.SERVICECONTRACTASSIGNMENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ServiceContractID = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.SERVICECONTRACTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NotApplicable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The four name columns share one pattern: a caption, Visible permission, the value 50 in
      ' the eleventh argument and the "Service Contracts" group.
      Grid_Columns.ServiceContractName = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.SERVICECONTRACTNAME, ColumnType.String, "Service Contract", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ModelGroupName = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.MODELGROUPNAME, ColumnType.String, "Model Group", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AssetModelName = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.ASSETMODELNAME, ColumnType.String, "Model", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ManufacturerName = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.MANUFACTURERNAME, ColumnType.String, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Read as .NET numeric formats, both patterns show an integer with no grouping or decimals,
      ' so 2015 appears as 2015 rather than 2,015.00; vbCrLf splits the caption into two header
      ' lines.
      Grid_Columns.ManufactureYearFrom = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.MANUFACTUREYEARFROM, ColumnType.Numeric, "Year of Manufacture" & vbCrLf & "From", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
      Grid_Columns.ManufactureYearTo = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.MANUFACTUREYEARTO, ColumnType.Numeric, "Year of Manufacture" & vbCrLf & "To", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
      ' The only Boolean column, centred rather than right or left aligned, with a two-line
      ' caption like the year columns.
      Grid_Columns.IsInclUnknownManufactureYear = New GridColumn(SERVICECONTRACTASSIGNMENTLIST.ISINCLUNKNOWNMANUFACTUREYEAR, ColumnType.Boolean, "Include Unknown" & vbCrLf & "Year of Manufacture?", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The three button columns pass a Hidden permission, unlike the Visible data columns, and
      ' rely on the "Service Contracts" group.
      Grid_Columns.EditServiceContractButton = New GridColumn("GRID_EDITSERVICECONTRACTBUTTON", ColumnType.Button, "Service Contract / Models >>", 200, PinnedColumnPosition.Right, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Differs from the other two button columns in its flags: its first flag is True, while
      ' DeleteButton sets the second flag instead.
      Grid_Columns.EditServiceContractAssignmentButton = New GridColumn("GRID_EDITSERVICECONTRACTASSIGNMENTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Hidden, True, False, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Hidden, False, True, False, False, Nothing, Nothing, Nothing, "Service Contracts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Must come after every Grid_Columns assignment, because the grid gets the columns only
      ' through the type passed here.
      Grid = New Grid("Grid", GetType(Grid_Columns), SERVICECONTRACTASSIGNMENTLIST.SERVICECONTRACTASSIGNMENTID, PermissionType.Hidden, False, False, False, False, False, False, "Service Contracts", False, Nothing, Nothing, Nothing, False, False)

#End Region

#Region " Tab Strip "

      ' The second argument "Main" matches MainTab.Name, which is the tab's only link to this
      ' call.
      Tabs = New TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {MainTab}, "Main")
      ' Uses _cfg, which the constructor sets first, so moving this call earlier would not change
      ' it, but running it before that assignment would pass Nothing.
      Tabs.UseCustomKeyHandlers(_cfg)

#End Region ' Tab Strip '

    End Sub

#End Region ' Sub New() '

  End Class

End Namespace
