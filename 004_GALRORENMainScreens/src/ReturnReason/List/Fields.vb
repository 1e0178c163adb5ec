' Builds the controls for a return-reason list screen: header labels, a collapsible filter panel
' with an active-only checkbox, and a single-tab strip holding an editable grid with save and
' cancel buttons. Everything is created once in the constructor and exposed through properties for
' the IFields contract. Column definitions are written into shared properties of the nested
' Grid_Columns structure before the Grid is built from that structure's type. Two columns are
' linked to the IsNotUnknown column through RuleColumn. Because those column properties are
' Shared, each new instance replaces the column objects seen by every other instance.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Proxies
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.UserSpecific
Imports GALROREN.Common.Utils
Imports System.Drawing

Namespace ReturnReason.List
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Configuration passed to the constructor; its only use here is handing it to the tab strip's
    ''' custom key handlers at the end of construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label

    Public Property HeaderPanelSubTitleLabel As Label

    Public Property HeaderPanelUserInfoLabel As Label

    Public Property FilterPanelClearButton As Button

    Public Property FilterPanelFilterButton As Button

    Public Property FilterPanelExpandedFilterLabel As Label

    Public Property FilterPanelCollapsedFilterLabel As Label

    Public Property FilterPanelCollapseButton As Button

    Public Property FilterPanelExpandButton As Button

    Public Property Filter_ValidationLabel As Label

    ''' <summary>
    ''' Nullable, so it can be cleared to Nothing; every instance starts with the same fixed value.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5984

    Public Property Tabs As TabStrip
    Public Property GridTab As Tab

    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button
    Public Property IsActiveFilterCheckBox As CheckBox
    Public Property IsActiveFilterCheckBox_Label As Label
    Public Property Grid As Grid

    ''' <summary>
    ''' Creates every control in sequence, and the sequence matters in two places. IsNotUnknown must
    ''' be assigned before it is used as a RuleColumn. Every Grid_Columns property, including
    ''' ReturnReasonID, whose field name is also the Grid's third argument, is filled before the
    ''' Grid is built, and the Grid receives only the Grid_Columns type.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Header
        HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(fontSize:=14),
                .ForeColor = Color.White,
                .Caption = "Return Reasons"
            }

        ' Gets no caption here, so it starts blank until something else sets it.
        HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(fontSize:=12),
                .ForeColor = Color.Yellow
            }

        ' Caption is read from the current user once, at construction, in the form "DisplayName -
        ' UserRole", so a later change of user is not shown. AutoSize is off, with the text
        ' aligned to the top right.
        HeaderPanelUserInfoLabel = New Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(fontSize:=8.25F),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

        ' Filters
        FilterPanelExpandedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(fontSize:=14),
                .ForeColor = Color.White
            }

        ' Paired with the expanded label; the two differ only in TextOrientation, which is
        ' vertical here.
        FilterPanelCollapsedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(fontSize:=14),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

        ' The collapse and expand buttons use the same height of 29 as every other button on this
        ' screen.
        FilterPanelCollapseButton = New Button() With {
                .Caption = "<<",
                .Height = 29
            }

        FilterPanelExpandButton = New Button() With {
                .Caption = ">>",
                .Height = 29
            }

        ' The concatenation yields "&Filter", and the clear caption below yields "C&lear". Both
        ' use the same ampersand form as "&Cancel" and "&Save".
        FilterPanelFilterButton = New Button() With {
                .Caption = "&" & "Filter",
                .Height = 29
            }

        FilterPanelClearButton = New Button() With {
                .Caption = "C" & "&" & "lear",
                .Height = 29
            }

        ' Starts with no text and is styled bold at size 8.
        Filter_ValidationLabel = New Label() With {
                .Caption = "",
                .Font = StyleHelper.GetFont(fontSize:=8, bold:=True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

        ' These labels get AllowAll as their design permission, as do the active filter checkbox
        ' and its label further down. The filter-panel buttons are left at their defaults.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AllowAll
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AllowAll
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.AllowAll

        GridTab = New Tab() With {
                .Name = "Grid",
                .Caption = "Return Reasons"
            }
        ' The tab's Name "Grid" matches the string passed to the TabStrip constructor at the end.
        GridTab.ControlPermissions.SecurityGroup = "Return Reasons"

        ' Tabs
        GridCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

        ' Save is marked IsDataAction and is given the "Return Reasons" security group, while
        ' Cancel gets neither; DefaultTabStop is off on both.
        GridSaveButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
        GridSaveButton.ControlPermissions.SecurityGroup = "Return Reasons"

        ' The name comes from NameOf, so renaming the property renames the control too. IsFilter
        ' marks this as a filter input, and its label below sets IsFilterLabel.
        IsActiveFilterCheckBox = New CheckBox With {
                .Name = NameOf(IsActiveFilterCheckBox),
                .IsFilter = True,
                .Height = 23
            }
        IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAll

        IsActiveFilterCheckBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Active Only?:"
            }
        IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAll

        ' Bookkeeping columns are named by string literals with only a Text type. Of these, only
        ' the error button gets a width (21) and a left pin.
        Grid_Columns.COLUMN_ISVALID = New GridColumn(name:="COLUMN_ISVALID",
                                                     type:=ColumnType.Text)

        Grid_Columns.COLUMN_HASCHANGED = New GridColumn(name:="COLUMN_HASCHANGED",
                                                        type:=ColumnType.Text)

        Grid_Columns.COLUMN_ISDELETED = New GridColumn(name:="COLUMN_ISDELETED",
                                                       type:=ColumnType.Text)

        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn(name:="COLUMN_ERRORFLAG",
                                                       type:=ColumnType.Text)

        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn(name:="COLUMN_ERRORBUTTON",
                                                         type:=ColumnType.Text,
                                                         width:=21,
                                                         pinPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Left)

        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn(name:="COLUMN_ERRORTEXT",
                                                       type:=ColumnType.Text)

        '-------------------------------
        Grid_Columns.IsNotUnknown = New GridColumn(name:=Silos.ReturnReason.Fields.ISNOTUNKNOWN,
                                                   type:=ColumnType.Checkbox)

        '-------------------------------
        Grid_Columns.ReturnReasonID = New GridColumn(name:=Silos.ReturnReason.Fields.RETURNREASONID,
                                                     type:=ColumnType.HiddenColumn)

        ' Built with positional arguments, unlike IsActive below. Compared with LastUpdatedText,
        ' it differs in name and heading, in using AllowAll instead of AllowViewDenyEdit, and in
        ' the fourth Boolean, which is True here and False there.
        Grid_Columns.ReturnReasonName = New GridColumn(Silos.ReturnReason.Fields.RETURNREASONNAME,
                                                       ColumnType.Text,
                                                       "Return Reason",
                                                       Nothing,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                       PermissionType.AllowAll,
                                                       False,
                                                       False,
                                                       False,
                                                       True,
                                                       25,
                                                       Nothing,
                                                       Nothing,
                                                       "Return Reasons")

        ' Named arguments give this column a 60 width, centered alignment and visible:=True,
        ' together with the same security group as the other data columns.
        Grid_Columns.IsActive = New GridColumn(name:=Silos.ReturnReason.Fields.ISACTIVE,
                                               type:=ColumnType.Checkbox,
                                               heading:="Active?",
                                               width:=60,
                                               security:=PermissionType.AllowAll,
                                               securityGroup:="Return Reasons",
                                               visible:=True,
                                               alignment:=ContentAlignment.MiddleCenter)

        ' AllowViewDenyEdit sets this column apart from the other data columns, which use
        ' AllowAll.
        Grid_Columns.LastUpdatedText = New GridColumn(Silos.ReturnReason.Fields.LASTUPDATEDTEXT,
                                                      ColumnType.Text,
                                                      "Last Updated By",
                                                      Nothing,
                                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                      PermissionType.AllowViewDenyEdit,
                                                      False,
                                                      False,
                                                      False,
                                                      False,
                                                      25,
                                                      Nothing,
                                                      Nothing,
                                                      "Return Reasons")

        ' Named by a literal rather than a Silos field. It is pinned right, opposite the
        ' left-pinned error button, and set to lock when its parent is locked.
        Grid_Columns.DeleteButton = New GridColumn(name:="GRID_DELETEBUTTON",
                                                   pinPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                   type:=ColumnType.Button,
                                                   heading:="X",
                                                   width:=22,
                                                   security:=PermissionType.AllowAll,
                                                   lockedWhenParentLocked:=True,
                                                   securityGroup:="Return Reasons")

        ' Both editable data columns point their RuleColumn at the same IsNotUnknown object, which
        ' must already exist when these lines run. Reassigning IsNotUnknown afterwards would not
        ' update these two links.
        Grid_Columns.ReturnReasonName.RuleColumn = Grid_Columns.IsNotUnknown
        Grid_Columns.IsActive.RuleColumn = Grid_Columns.IsNotUnknown

        ' ...and for the grid.
        Grid = New Grid("Grid",
                        GetType(Grid_Columns),
                        Silos.ReturnReason.Fields.RETURNREASONID,
                        PermissionType.AllowAll,
                        False,
                        False,
                        False,
                        False,
                        True,
                        False,
                        "Return Reasons",
                        True,
                        Nothing,
                        Nothing,
                        Nothing,
                        False,
                        False)

        ' A one-tab strip whose "Grid" argument matches GridTab.Name.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' Key handlers are attached only after the strip exists, using the configuration stored by
        ' the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub


#Region "Grid Columns"
    ''' <summary>
    ''' Never instantiated in this code; it only holds Shared column properties, and its type is
    ''' what the Grid receives. Because the values belong to the type and not to any instance, the
    ''' most recently constructed Fields determines them for all instances.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn

        Public Shared Property COLUMN_HASCHANGED As GridColumn

        Public Shared Property COLUMN_ISDELETED As GridColumn

        Public Shared Property COLUMN_ERRORFLAG As GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As GridColumn

        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        '-------------------------------
        Public Shared Property IsNotUnknown As GridColumn

        '-------------------------------
        Public Shared Property ReturnReasonID As GridColumn

        Public Shared Property ReturnReasonName As GridColumn

        Public Shared Property IsActive As GridColumn

        Public Shared Property LastUpdatedText As GridColumn

        Public Shared Property DeleteButton As GridColumn

    End Structure
#End Region

End Class

End Namespace
