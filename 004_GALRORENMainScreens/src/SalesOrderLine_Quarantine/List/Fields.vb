' Builds the control set for a quarantine request list screen: header labels, a collapsible filter
' panel with one consignment client filter, a service contract action button, and one grid inside
' one tab. The constructor does all the setup in a fixed order. The grid columns are assigned
' first, then the drop-down menu items that point at some of those columns, then the drop-down
' column that holds the items, then the grid, and last the tab strip. Column definitions live in
' shared properties of the nested Grid_Columns structure, and the grid receives that type rather
' than a column list. The class's own properties only hand out the finished controls.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports System.Drawing
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SalesOrderLine_Quarantine.List

  ''' <summary>
  ''' Implements IFields purely by exposing pre-built controls through read/write properties; no
  ''' event handlers are attached anywhere in this class.
  ''' </summary>
  Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept only so the tab strip's custom key handlers can be given the configuration at the end
    ''' of the constructor; ReadOnly, so it can be set nowhere but the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Private _HeaderPanelTitleLabel As Label
    Private _HeaderPanelSubTitleLabel As Label
    Private _HeaderPanelUserInfoLabel As Label
    Private _FilterPanelClearButton As Button
    Private _FilterPanelFilterButton As Button
    Private _FilterPanelExpandedFilterLabel As Label
    Private _FilterPanelCollapsedFilterLabel As Label
    Private _FilterPanelCollapseButton As Button
    Private _FilterPanelExpandButton As Button
    Private _Filter_ValidationLabel As Label
    ''' <summary>
    ''' Nullable so a caller can clear it, but the constructor always starts it at a fixed literal
    ''' rather than reading it from configuration.
    ''' </summary>
    Private _AppScreenID As Integer?

    ''' <summary>
    ''' Controls specific to this screen; the tab and the grid are tied together only through the
    ''' matching name string "Grid" used when both are built.
    ''' </summary>
    Private _Tabs As TabStrip
    Private _GridTab As Tab
    Private _CalcSuggestedServiceContractButton As Button
    Private _ConsignmentClientIDFilterComboBox As ComboBox
    Private _ConsignmentClientIDFilterComboBox_Label As Label
    Private _Grid As Grid


    ''' <summary>
    ''' Every property in this class is a plain pass-through with no validation. Assigning a new
    ''' control replaces the reference only, so the fonts, colours, heights and permissions set in
    ''' the constructor are not carried over and must be set again on the replacement.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label
      Get
        Return _HeaderPanelTitleLabel
      End Get
      Set(value As Label)
        _HeaderPanelTitleLabel = value
      End Set
    End Property

    Public Property HeaderPanelSubTitleLabel As Label
      Get
        Return _HeaderPanelSubTitleLabel
      End Get
      Set(value As Label)
        _HeaderPanelSubTitleLabel = value
      End Set
    End Property

    Public Property HeaderPanelUserInfoLabel As Label
      Get
        Return _HeaderPanelUserInfoLabel
      End Get
      Set(value As Label)
        _HeaderPanelUserInfoLabel = value
      End Set
    End Property

    Public Property FilterPanelClearButton As Button
      Get
        Return _FilterPanelClearButton
      End Get
      Set(value As Button)
        _FilterPanelClearButton = value
      End Set
    End Property

    Public Property FilterPanelFilterButton As Button
      Get
        Return _FilterPanelFilterButton
      End Get
      Set(value As Button)
        _FilterPanelFilterButton = value
      End Set
    End Property

    Public Property FilterPanelExpandedFilterLabel As Label
      Get
        Return _FilterPanelExpandedFilterLabel
      End Get
      Set(value As Label)
        _FilterPanelExpandedFilterLabel = value
      End Set
    End Property

    Public Property FilterPanelCollapsedFilterLabel As Label
      Get
        Return _FilterPanelCollapsedFilterLabel
      End Get
      Set(value As Label)
        _FilterPanelCollapsedFilterLabel = value
      End Set
    End Property

    Public Property FilterPanelCollapseButton As Button
      Get
        Return _FilterPanelCollapseButton
      End Get
      Set(value As Button)
        _FilterPanelCollapseButton = value
      End Set
    End Property

    Public Property FilterPanelExpandButton As Button
      Get
        Return _FilterPanelExpandButton
      End Get
      Set(value As Button)
        _FilterPanelExpandButton = value
      End Set
    End Property

    Public Property Filter_ValidationLabel As Label
      Get
        Return _Filter_ValidationLabel
      End Get
      Set(value As Label)
        _Filter_ValidationLabel = value
      End Set
    End Property

    ''' <summary>
    ''' Returns the constructor's literal unless a caller has overwritten it; it is Nothing only
    ''' after a caller explicitly assigns Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer?
      Get
        Return _AppScreenID
      End Get
      Set(value As Integer?)
        _AppScreenID = value
      End Set
    End Property

    Public Property Tabs As TabStrip
      Get
        Return _Tabs
      End Get
      Set(value As TabStrip)
        _Tabs = value
      End Set
    End Property

    Public Property GridTab As Tab
      Get
        Return _GridTab
      End Get
      Set(value As Tab)
        _GridTab = value
      End Set
    End Property

    ''' <summary>
    ''' The only control in this class flagged IsDataAction, and the only button given a security
    ''' group.
    ''' </summary>
    Public Property CalcSuggestedServiceContractButton As Button
      Get
        Return _CalcSuggestedServiceContractButton
      End Get
      Set(value As Button)
        _CalcSuggestedServiceContractButton = value
      End Set
    End Property

    ''' <summary>
    ''' Built as a filter control, with its caption supplied by the separate label property below
    ''' rather than by the combo box itself.
    ''' </summary>
    Public Property ConsignmentClientIDFilterComboBox As ComboBox
      Get
        Return _ConsignmentClientIDFilterComboBox
      End Get
      Set(value As ComboBox)
        _ConsignmentClientIDFilterComboBox = value
      End Set
    End Property

    Public Property ConsignmentClientIDFilterComboBox_Label As Label
      Get
        Return _ConsignmentClientIDFilterComboBox_Label
      End Get
      Set(value As Label)
        _ConsignmentClientIDFilterComboBox_Label = value
      End Set
    End Property

    ''' <summary>
    ''' Returns the grid built from Grid_Columns. Because those columns are shared, the grid
    ''' returned by one instance reflects whichever instance was constructed last.
    ''' </summary>
    Public Property Grid As Grid
      Get
        Return _Grid
      End Get
      Set(value As Grid)
        _Grid = value
      End Set
    End Property


    ''' <summary>
    ''' The order of the steps matters. The checkbox columns must exist before the menu items read
    ''' them, the items must exist before the drop-down column collects them, and the columns and
    ''' the tab must exist before the grid and the tab strip are built.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      ' A fixed literal; no other value in this class is derived from it.
      _AppScreenID = 5438

      _cfg = configuration

      _HeaderPanelTitleLabel = New Label With {
          .Font = StyleHelper.GetFont(14, False, False),
          .ForeColor = Color.White,
          .Caption = "Quarantine Req"
        }


      _HeaderPanelSubTitleLabel = New Label With {
          .Font = StyleHelper.GetFont(12, False, False),
          .ForeColor = Color.Yellow
        }


      ' The caption is concatenated once, at construction, so it will not follow a later change of
      ' the current user. VB's & treats a Nothing operand as empty, so a missing role gives "Name
      ' - " rather than an exception.
      _HeaderPanelUserInfoLabel = New Label With {
          .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
          .AutoSize = False,
          .Font = StyleHelper.GetFont(8.25, False, False),
          .ForeColor = Color.White,
          .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }


      ' The expanded and collapsed filter labels share the caption "Filters". Only the collapsed
      ' one is vertical, which fits the narrow strip left when the panel is folded.
      _FilterPanelExpandedFilterLabel = New Label With {
          .Caption = "Filters",
          .Font = StyleHelper.GetFont(14, False, False),
          .ForeColor = Color.White
        }


      _FilterPanelCollapsedFilterLabel = New Label With {
          .Caption = "Filters",
          .Font = StyleHelper.GetFont(14, False, False),
          .ForeColor = Color.White,
          .TextOrientation = System.Windows.Forms.Orientation.Vertical
        }


      ' The four filter panel buttons all use a height of 29, the same height as the action button
      ' further down.
      _FilterPanelCollapseButton = New Button With {
          .Caption = "<<",
          .Height = 29
        }


      _FilterPanelExpandButton = New Button With {
          .Caption = ">>",
          .Height = 29
        }


      ' The & in a caption marks the access-key letter, following the WinForms convention: F for
      ' Filter, L for Clear, and later V for the revalidate button.
      _FilterPanelFilterButton = New Button With {
          .Caption = "&Filter",
          .Height = 29
        }


      _FilterPanelClearButton = New Button With {
          .Caption = "C&lear",
          .Height = 29
        }


      ' The three-argument FromArgb overload takes red, green and blue values and makes the colour
      ' fully opaque.
      _Filter_ValidationLabel = New Label With {
          .Caption = "",
          .Font = StyleHelper.GetFont(8, True, False),
          .ForeColor = Color.FromArgb(255, 247, 91)
        }


      ' Only these three filter labels and the consignment filter controls get a design permission
      ' of Hidden; the header labels and panel buttons keep the library default.
      _FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden


      _FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden


      _Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      ' The tab's Name "Grid" matches both the grid's name and the selected-tab argument passed to
      ' the TabStrip below. Renaming only one of them breaks that match.
      _GridTab = New Tab With {
          .Name = "Grid",
          .Caption = "Quarantine Req"}
      ' The same "Quarantine Req" string is used as the tab caption, several security groups and
      ' the column groups of the visible grid columns, so changing it in one place separates them.
      _GridTab.ControlPermissions.SecurityGroup = "Quarantine Req"

      _CalcSuggestedServiceContractButton = New Button With {
          .Caption = "Re-&validate Service Contracts",
          .Name = "CalcSuggestedServiceContract",
          .Height = 29}
      ' Flagged as a data action and placed in the same security group as the tab, unlike the
      ' filter panel buttons.
      _CalcSuggestedServiceContractButton.IsDataAction = True
      _CalcSuggestedServiceContractButton.ControlPermissions.SecurityGroup = "Quarantine Req"

      _ConsignmentClientIDFilterComboBox = New ComboBox With {
          .Name = "ConsignmentClientIDFilterComboBox"}
      ' IsFilter pairs this combo box with the label below, which is flagged IsFilterLabel. Its
      ' height of 23 differs from the button height of 29.
      _ConsignmentClientIDFilterComboBox.IsFilter = True
      _ConsignmentClientIDFilterComboBox.Height = 23
      _ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      _ConsignmentClientIDFilterComboBox_Label = New Label With {
          .IsFilterLabel = True,
          .ForeColor = Color.White,
          .Caption = "Consignment Client:"}
      _ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      ' These assignments write shared properties, so every Fields instance overwrites the columns
      ' left by the previous one. The first six are system bookkeeping columns with
      ' PermissionType.System and no caption.
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Differs from the other system columns only by the 21 in the fourth argument and by being
      ' pinned to the left.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The field name constants come from SalesOrderLine_QuarantineList.Fields. Inside this class
      ' an unqualified Fields would resolve to this class itself, so the full qualification is
      ' needed. This is also the field name later passed to the Grid constructor.
      Grid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_QuarantineList.Fields.CONSIGNMENTCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' These four CheckBox columns are system columns that each feed one drop-down menu item. The
      ' HasNo... columns go to the two "Add ... Order" items and the Has... columns to the two
      ' "... Order >>" items.
      Grid_Columns.HasNoQuarantineAddSalesOrder = New GridColumn(SalesOrderLine_QuarantineList.Fields.HASNOQUARANTINEADDSALESORDER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.HasNoQuarantineRemoveSalesOrder = New GridColumn(SalesOrderLine_QuarantineList.Fields.HASNOQUARANTINEREMOVESALESORDER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.HasQuarantineAddSalesOrder = New GridColumn(SalesOrderLine_QuarantineList.Fields.HASQUARANTINEADDSALESORDER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.HasQuarantineRemoveSalesOrder = New GridColumn(SalesOrderLine_QuarantineList.Fields.HASQUARANTINEREMOVESALESORDER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Order IDs are kept as hidden Number columns, while the human-facing order numbers appear
      ' as separate visible columns further on.
      Grid_Columns.QuarantineAddSalesOrderID = New GridColumn(SalesOrderLine_QuarantineList.Fields.QUARANTINEADDSALESORDERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.QuarantineRemoveSalesOrderID = New GridColumn(SalesOrderLine_QuarantineList.Fields.QUARANTINEREMOVESALESORDERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.System, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The first visible column and the only visible text column. Its caption differs from its
      ' field name, and it joins the "Quarantine Req" group.
      Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_QuarantineList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment Client", Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 50, Nothing, Nothing, "Quarantine Req", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Separator columns are Standard, caption-less and pass 5 where the count columns pass 60.
      ' Their names differ only by numeric suffix and are used purely as identifiers.
      Grid_Columns.PostSeparator121265 = New GridColumn("PostSeparator121265", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Count columns are right-aligned and summed. The pattern "################0" prints an
      ' integer with no grouping and no decimals, and the trailing 0 keeps at least one digit:
      ' 1234.6 gives "1235" and 0 gives "0". For an integer 42, "d0" also gives "42".
      Grid_Columns.QuarantineAddCount = New GridColumn(SalesOrderLine_QuarantineList.Fields.QUARANTINEADDCOUNT, ColumnType.Number, "No of Assets" & vbCrLf & "to Add", 60, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Quarantine Req", ColumnSummaryType.Sum, "################0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
      ' Same settings as the add count, with a two-line caption split by vbCrLf so the header
      ' stays narrow at the same 60 passed in the fourth argument.
      Grid_Columns.QuarantineAddPendingTransferCount = New GridColumn(SalesOrderLine_QuarantineList.Fields.QUARANTINEADDPENDINGTRANSFERCOUNT, ColumnType.Number, "No of Assets to Add" & vbCrLf & "(Pending Transfer)", 60, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Quarantine Req", ColumnSummaryType.Sum, "################0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
      Grid_Columns.PostSeparator121272 = New GridColumn("PostSeparator121272", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' A Number column but left-aligned and with ColumnSummaryType.None, since summing order
      ' numbers has no meaning. It still receives the same display patterns as the count columns.
      Grid_Columns.QuarantineAddSalesOrderNo = New GridColumn(SalesOrderLine_QuarantineList.Fields.QUARANTINEADDSALESORDERNO, ColumnType.Number, "Quarantine Transfer (Add)" & vbCrLf & "Consignment Order No", 60, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Quarantine Req", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
      Grid_Columns.PostSeparator121280 = New GridColumn("PostSeparator121280", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Mirrors the add counts for the remove side, using the same patterns, summing and
      ' alignment, so the two halves of the grid read alike.
      Grid_Columns.QuarantineRemoveCount = New GridColumn(SalesOrderLine_QuarantineList.Fields.QUARANTINEREMOVECOUNT, ColumnType.Number, "No of Assets" & vbCrLf & "to Remove", 60, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Quarantine Req", ColumnSummaryType.Sum, "################0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
      Grid_Columns.QuarantineRemovePendingTransferCount = New GridColumn(SalesOrderLine_QuarantineList.Fields.QUARANTINEREMOVEPENDINGTRANSFERCOUNT, ColumnType.Number, "No of Assets to Remove" & vbCrLf & "(Pending Transfer)", 60, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Quarantine Req", ColumnSummaryType.Sum, "################0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
      Grid_Columns.PostSeparator121273 = New GridColumn("PostSeparator121273", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Remove-side counterpart of the add order number column, again left-aligned and not summed.
      Grid_Columns.QuarantineRemoveSalesOrderNo = New GridColumn(SalesOrderLine_QuarantineList.Fields.QUARANTINEREMOVESALESORDERNO, ColumnType.Number, "Quarantine Transfer (Remove)" & vbCrLf & "Consignment Order No", 60, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "Quarantine Req", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
      Grid_Columns.PostSeparator121282 = New GridColumn("PostSeparator121282", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Each item receives the current value of a Grid_Columns property. Because that value is
      ' read here, the referenced columns must already be assigned above, or the item would hold
      ' Nothing. The string "GridDropdownButton" matches the name of the column that holds these
      ' items.
      Dim addQuarantineAddItem As New DropDownButtonMenuItem("GRID_ADDQUARANTINEADDSALESORDERBUTTON", "Add Quarantine Transfer (Add) Order", Nothing, "GridDropdownButton", "Quarantine Req", True, True, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasNoQuarantineAddSalesOrder)
      Dim addQuarantineRemoveItem As New DropDownButtonMenuItem("GRID_ADDQUARANTINEREMOVESALESORDERBUTTON", "Add Quarantine Transfer (Remove) Order", Nothing, "GridDropdownButton", "Quarantine Req", False, True, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasNoQuarantineRemoveSalesOrder)
      ' The two navigation items use the "Consignment Order Details" security group, while the two
      ' "Add" items use "Quarantine Req". Their two Boolean arguments are both False.
      Dim editQuarantineAddItem As New DropDownButtonMenuItem("GRID_EDITSALESORDER_QUARANTINEADDBUTTON", "Quarantine Transfer (Add) Order >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasQuarantineAddSalesOrder)
      Dim editQuarantineRemoveItem As New DropDownButtonMenuItem("GRID_EDITSALESORDER_QUARANTINEREMOVEBUTTON", "Quarantine Transfer (Remove) Order >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasQuarantineRemoveSalesOrder)

      ' Pinned to the right with PermissionType.Hidden under "Universal Full Access". The menu
      ' shows its items in the order given in the list: the two add actions first, then the two
      ' navigation items.
      Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
          New List(Of DropDownButtonMenuItem) From {addQuarantineAddItem, addQuarantineRemoveItem, editQuarantineAddItem, editQuarantineRemoveItem},
          Nothing, Nothing, Nothing)

      ' The grid gets the Grid_Columns type rather than column instances, so the shared properties
      ' assigned above are the only column objects this class supplies, and all of them are set
      ' before this call. The third argument is the same consignment client field used by the
      ' hidden ConsignmentClientID column.
      _Grid = New Grid(
          "Grid",
          GetType(Grid_Columns),
          SalesOrderLine_QuarantineList.Fields.CONSIGNMENTCLIENTID,
          PermissionType.Hidden,
          False, False, False, False, False, False,
          "Quarantine Req",
          False, Nothing, Nothing, Nothing, False, False)


      ' The strip holds a single tab, and "Grid" matches that tab's Name.
      _Tabs = New TabStrip(New List(Of Tab) From {
          _GridTab
        },
        "Grid")

      ' Done last, once the strip and its tab exist; it is the only place the stored configuration
      ' is used.
      _Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Holds only shared members and no instance data, so there is exactly one set of columns per
    ''' process, no matter how many Fields instances exist. Every property is Nothing until a Fields
    ''' constructor has run.
    ''' </summary>
    Friend Structure Grid_Columns

      ''' <summary>
      ''' Backing fields for the shared column properties; nothing in this structure initialises
      ''' them.
      ''' </summary>
      Private Shared _COLUMN_ISVALID As GridColumn
      Private Shared _COLUMN_HASCHANGED As GridColumn
      Private Shared _COLUMN_ISDELETED As GridColumn
      Private Shared _COLUMN_ERRORFLAG As GridColumn
      Private Shared _COLUMN_ERRORBUTTON As GridColumn
      Private Shared _COLUMN_ERRORTEXT As GridColumn
      Private Shared _ConsignmentClientID As GridColumn
      Private Shared _HasNoQuarantineAddSalesOrder As GridColumn
      Private Shared _HasNoQuarantineRemoveSalesOrder As GridColumn
      Private Shared _HasQuarantineAddSalesOrder As GridColumn
      Private Shared _HasQuarantineRemoveSalesOrder As GridColumn
      Private Shared _QuarantineAddSalesOrderID As GridColumn
      Private Shared _QuarantineRemoveSalesOrderID As GridColumn
      Private Shared _ConsignmentClientName As GridColumn
      Private Shared _PostSeparator121265 As GridColumn
      Private Shared _QuarantineAddCount As GridColumn
      Private Shared _QuarantineAddPendingTransferCount As GridColumn
      Private Shared _PostSeparator121272 As GridColumn
      Private Shared _QuarantineAddSalesOrderNo As GridColumn
      Private Shared _PostSeparator121280 As GridColumn
      Private Shared _QuarantineRemoveCount As GridColumn
      Private Shared _QuarantineRemovePendingTransferCount As GridColumn
      Private Shared _PostSeparator121273 As GridColumn
      Private Shared _QuarantineRemoveSalesOrderNo As GridColumn
      Private Shared _PostSeparator121282 As GridColumn
      Private Shared _GridDropdownButton As GridColumn

      ''' <summary>
      ''' Like every property in this structure, it is an unchecked shared pass-through: reading it
      ''' before any Fields is constructed returns Nothing, and assigning it changes the column for
      ''' all instances.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
        Get
          Return _COLUMN_ISVALID
        End Get
        Set(value As GridColumn)
          _COLUMN_ISVALID = value
        End Set
      End Property

      Public Shared Property COLUMN_HASCHANGED As GridColumn
        Get
          Return _COLUMN_HASCHANGED
        End Get
        Set(value As GridColumn)
          _COLUMN_HASCHANGED = value
        End Set
      End Property

      Public Shared Property COLUMN_ISDELETED As GridColumn
        Get
          Return _COLUMN_ISDELETED
        End Get
        Set(value As GridColumn)
          _COLUMN_ISDELETED = value
        End Set
      End Property

      Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Get
          Return _COLUMN_ERRORFLAG
        End Get
        Set(value As GridColumn)
          _COLUMN_ERRORFLAG = value
        End Set
      End Property

      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Get
          Return _COLUMN_ERRORBUTTON
        End Get
        Set(value As GridColumn)
          _COLUMN_ERRORBUTTON = value
        End Set
      End Property

      Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Get
          Return _COLUMN_ERRORTEXT
        End Get
        Set(value As GridColumn)
          _COLUMN_ERRORTEXT = value
        End Set
      End Property

      ''' <summary>
      ''' Holds the column built on the same field name that the Grid constructor receives.
      ''' </summary>
      Public Shared Property ConsignmentClientID As GridColumn
        Get
          Return _ConsignmentClientID
        End Get
        Set(value As GridColumn)
          _ConsignmentClientID = value
        End Set
      End Property

      ''' <summary>
      ''' Read by the first menu item at construction; a later reassignment does not update the
      ''' item, which keeps the column object it was given.
      ''' </summary>
      Public Shared Property HasNoQuarantineAddSalesOrder As GridColumn
        Get
          Return _HasNoQuarantineAddSalesOrder
        End Get
        Set(value As GridColumn)
          _HasNoQuarantineAddSalesOrder = value
        End Set
      End Property

      Public Shared Property HasNoQuarantineRemoveSalesOrder As GridColumn
        Get
          Return _HasNoQuarantineRemoveSalesOrder
        End Get
        Set(value As GridColumn)
          _HasNoQuarantineRemoveSalesOrder = value
        End Set
      End Property

      Public Shared Property HasQuarantineAddSalesOrder As GridColumn
        Get
          Return _HasQuarantineAddSalesOrder
        End Get
        Set(value As GridColumn)
          _HasQuarantineAddSalesOrder = value
        End Set
      End Property

      Public Shared Property HasQuarantineRemoveSalesOrder As GridColumn
        Get
          Return _HasQuarantineRemoveSalesOrder
        End Get
        Set(value As GridColumn)
          _HasQuarantineRemoveSalesOrder = value
        End Set
      End Property

      Public Shared Property QuarantineAddSalesOrderID As GridColumn
        Get
          Return _QuarantineAddSalesOrderID
        End Get
        Set(value As GridColumn)
          _QuarantineAddSalesOrderID = value
        End Set
      End Property

      Public Shared Property QuarantineRemoveSalesOrderID As GridColumn
        Get
          Return _QuarantineRemoveSalesOrderID
        End Get
        Set(value As GridColumn)
          _QuarantineRemoveSalesOrderID = value
        End Set
      End Property

      Public Shared Property ConsignmentClientName As GridColumn
        Get
          Return _ConsignmentClientName
        End Get
        Set(value As GridColumn)
          _ConsignmentClientName = value
        End Set
      End Property

      ''' <summary>
      ''' Separator columns are stored like any other column, so they occupy members of this
      ''' structure even though they carry no data.
      ''' </summary>
      Public Shared Property PostSeparator121265 As GridColumn
        Get
          Return _PostSeparator121265
        End Get
        Set(value As GridColumn)
          _PostSeparator121265 = value
        End Set
      End Property

      Public Shared Property QuarantineAddCount As GridColumn
        Get
          Return _QuarantineAddCount
        End Get
        Set(value As GridColumn)
          _QuarantineAddCount = value
        End Set
      End Property

      Public Shared Property QuarantineAddPendingTransferCount As GridColumn
        Get
          Return _QuarantineAddPendingTransferCount
        End Get
        Set(value As GridColumn)
          _QuarantineAddPendingTransferCount = value
        End Set
      End Property

      Public Shared Property PostSeparator121272 As GridColumn
        Get
          Return _PostSeparator121272
        End Get
        Set(value As GridColumn)
          _PostSeparator121272 = value
        End Set
      End Property

      Public Shared Property QuarantineAddSalesOrderNo As GridColumn
        Get
          Return _QuarantineAddSalesOrderNo
        End Get
        Set(value As GridColumn)
          _QuarantineAddSalesOrderNo = value
        End Set
      End Property

      Public Shared Property PostSeparator121280 As GridColumn
        Get
          Return _PostSeparator121280
        End Get
        Set(value As GridColumn)
          _PostSeparator121280 = value
        End Set
      End Property

      Public Shared Property QuarantineRemoveCount As GridColumn
        Get
          Return _QuarantineRemoveCount
        End Get
        Set(value As GridColumn)
          _QuarantineRemoveCount = value
        End Set
      End Property

      Public Shared Property QuarantineRemovePendingTransferCount As GridColumn
        Get
          Return _QuarantineRemovePendingTransferCount
        End Get
        Set(value As GridColumn)
          _QuarantineRemovePendingTransferCount = value
        End Set
      End Property

      Public Shared Property PostSeparator121273 As GridColumn
        Get
          Return _PostSeparator121273
        End Get
        Set(value As GridColumn)
          _PostSeparator121273 = value
        End Set
      End Property

      Public Shared Property QuarantineRemoveSalesOrderNo As GridColumn
        Get
          Return _QuarantineRemoveSalesOrderNo
        End Get
        Set(value As GridColumn)
          _QuarantineRemoveSalesOrderNo = value
        End Set
      End Property

      Public Shared Property PostSeparator121282 As GridColumn
        Get
          Return _PostSeparator121282
        End Get
        Set(value As GridColumn)
          _PostSeparator121282 = value
        End Set
      End Property

      ''' <summary>
      ''' Assigned last among the columns because its value is built from the menu items, which in
      ''' turn depend on the four checkbox columns.
      ''' </summary>
      Public Shared Property GridDropdownButton As GridColumn
        Get
          Return _GridDropdownButton
        End Get
        Set(value As GridColumn)
          _GridDropdownButton = value
        End Set
      End Property
    End Structure

  End Class
End Namespace
