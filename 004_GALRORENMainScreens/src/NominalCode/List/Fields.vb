' Builds the control set for the nominal-code list screen: header labels, a collapsible filter
' panel, one grid tab with save and cancel buttons, an active-only filter checkbox, and a grid
' whose columns are declared in a nested structure. All the work happens in the constructor. It
' creates the controls, applies permission settings, fills the shared column properties, then
' builds the grid and finally the tab strip. The grid is built from the column type, and the key
' handlers are attached to the strip, so this order matters. Each control is then exposed as a
' public property.
Imports RalnoRo
Imports GALROREN.Common

Namespace NominalCode.List

  ''' <summary>
  ''' Holds the controls for one screen instance. The grid columns, however, live in Shared
  ''' properties of Grid_Columns, so each new Fields instance overwrites the columns that earlier
  ''' instances assigned.
  ''' </summary>
  Public Class Fields
    Implements WinForms.Interfaces.IFields


#Region " Constructors "

    ''' <summary>
    ''' Sets the screen ID first, then creates every control. The configuration is both stored in
    ''' _cfg and passed to the tab strip's key handlers at the end.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      ' The value is assigned here without explanation; it fills the nullable AppScreenID, so
      ' after construction it is never Nothing unless other code clears it.
      AppScreenID = 5867
      _cfg = configuration

      ''Header Panel
      HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {
        .Font = WinForms.Helpers.StyleHelper.GetFont(14),
        .ForeColor = Drawing.Color.White,
        .Caption = "Nominal Codes"
      }

      ' Unlike the title label, no caption is set here, so the subtitle starts without text until
      ' other code assigns one.
      HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {
        .Font = WinForms.Helpers.StyleHelper.GetFont(12),
        .ForeColor = Drawing.Color.Yellow
      }

      ' The user's display name and role are read once, at construction, and joined with " - ". A
      ' later change to the current user is not reflected unless the caption is set again.
      HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label With {
        .Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & WinForms.Settings.WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = WinForms.Helpers.StyleHelper.GetFont(8.25F),
        .ForeColor = Drawing.Color.White,
        .TextAlignment = Drawing.ContentAlignment.TopRight
      }


      ''Filters Panel
      FilterPanelExpandedFilterLabel = New WinForms.Controls.Labels.Label With {
      .Caption = "Filters",
      .Font = WinForms.Helpers.StyleHelper.GetFont(14),
      .ForeColor = Drawing.Color.White
      }

      ' Shares the caption, font and colour of the expanded label but is drawn vertically.
      FilterPanelCollapsedFilterLabel = New WinForms.Controls.Labels.Label With {
        .Caption = "Filters",
        .Font = WinForms.Helpers.StyleHelper.GetFont(14),
        .ForeColor = Drawing.Color.White,
        .TextOrientation = System.Windows.Forms.Orientation.Vertical
      }

      ' The collapse and expand buttons are created as a pair with opposite arrow captions;
      ' nothing in this class shows or hides either one.
      FilterPanelCollapseButton = New WinForms.Controls.Buttons.Button With {
        .Caption = "<<",
        .Height = 29
      }

      FilterPanelExpandButton = New WinForms.Controls.Buttons.Button With {
        .Caption = ">>",
        .Height = 29
      }

      ' The ampersand in "&Filter" marks F as the mnemonic key, and "C&lear" below uses L, so the
      ' two buttons do not share an access key.
      FilterPanelFilterButton = New WinForms.Controls.Buttons.Button With {
        .Caption = "&Filter",
        .Height = 29
      }

      FilterPanelClearButton = New WinForms.Controls.Buttons.Button With {
        .Caption = "C&lear",
        .Height = 29
      }

      Filter_ValidationLabel = New WinForms.Controls.Labels.Label With {
        .Caption = "",
        .Font = WinForms.Helpers.StyleHelper.GetFont(8, True),
        .ForeColor = Drawing.Color.FromArgb(255, 247, 91)
      }
      ' Only the two filter labels and the validation label get a Hidden design permission; the
      ' filter and clear buttons keep their defaults.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden

      ''Tabs
      GridTab = New WinForms.Layout.Tabs.Tab With {
        .Name = "Grid",
        .Caption = "Nominal Codes"
        }

      ' The literal "Nominal Codes" is repeated for the tab, the save button, the grid and several
      ' columns. Renaming it in one place leaves the others in the old group.
      GridTab.ControlPermissions.SecurityGroup = "Nominal Codes"

      '' Buttons
      GridCancelButton = New WinForms.Controls.Buttons.Button With {.Name = "CancelButton",
                                                                    .Caption = "&Cancel",
                                                                    .Height = 29,
                                                                    .DefaultTabStop = False
      }

      ' Only the save button is flagged as a data action, and only the cancel button is given a
      ' Name; both are kept out of the default tab order.
      GridSaveButton = New WinForms.Controls.Buttons.Button With {.IsDataAction = True,
                                                                  .Caption = "&Save",
                                                                  .Height = 29,
                                                                  .DefaultTabStop = False
      }

      ' The save button is tied to the same security group as the tab and grid, while the cancel
      ' button has none.
      GridSaveButton.ControlPermissions.SecurityGroup = "Nominal Codes"

      ''Process Checkboxes
      IsActiveFilterCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsActiveFilterCheckBox",
                                                                              .IsFilter = True,
                                                                              .Height = 23
      }
      ' The checkbox is marked as a filter, and its label below as a filter label, so they are set
      ' up as a pair and both start Hidden at design level.
      IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden

      IsActiveFilterCheckBox_Label = New WinForms.Controls.Labels.Label With {
        .IsFilterLabel = True,
        .ForeColor = Drawing.Color.White,
        .Caption = "Active Only?:"
      }
      IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden


#Region " Grid "

      ' The six COLUMN_ entries are bookkeeping columns named by string literals, not DAL field
      ' constants. They are text columns with no caption, inherited permission and no summary.
      Grid_Columns.COLUMN_ISVALID = New WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Differs from its five neighbours only by passing 21 where they pass Nothing and by pinning
      ' to the left edge, using Telerik's PinnedColumnPosition.
      Grid_Columns.COLUMN_ERRORBUTTON = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.NominalCodeID = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.NominalCode.Fields.NOMINALCODEID, WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) ''The only Key Column must be a Number Column
      ' Code and Name are set up alike, Hidden with the same two True flags, and differ only in
      ' field, caption, and 8 here against 30 for Name.
      Grid_Columns.NominalCode = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.NominalCode.Fields.NOMINALCODE, WinForms.Controls.Grids.ColumnType.Text, "Nominal Code", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, True, True, 8, Nothing, Nothing, "Nominal Codes", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.NominalName = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.NominalCode.Fields.NOMINALNAME, WinForms.Controls.Grids.ColumnType.Text, "Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, True, True, 30, Nothing, Nothing, "Nominal Codes", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The one bit-typed column; it is centred and, unlike Code and Name, keeps the inherited
      ' permission.
      Grid_Columns.IsActive = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.NominalCode.Fields.ISACTIVE, WinForms.Controls.Grids.ColumnType.bit, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, "Nominal Codes", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Unlike Code and Name, which start Hidden, this column is ReadOnly by default. Users
      ' can see who last changed a row but cannot edit it.
      Grid_Columns.LastUpdatedText = New WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.NominalCode.Fields.LASTUPDATEDTEXT, WinForms.Controls.Grids.ColumnType.Text, "Last Updated By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Nominal Codes", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' A button column whose "GRID_DELETEBUTTON" name is a literal, not a DAL field. It is
      ' captioned "X", pinned to the right, starts Hidden, and is the only column passing True as
      ' the eighth argument.
      Grid_Columns.DeleteButton = New WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", WinForms.Controls.Grids.ColumnType.ButtonD, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, WinForms.Security.PermissionType.Hidden, False, True, False, False, Nothing, Nothing, Nothing, "Nominal Codes", WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


      ' The grid is given the Grid_Columns type, not column objects, so every shared column
      ' property must already be assigned above. NOMINALCODEID is passed as the key field,
      ' matching the Number column defined for it.
      Grid = New WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.NominalCode.Fields.NOMINALCODEID, SecurityGroup:="Nominal Codes")

#End Region

      ''Tab(s) Setup
      ''Tabs (Sub Screens) are usually the form itself but can be seperately added screens
      ''These 'tabs' should have a reference screen and process to run when the tab change is requested
      Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab)(
        {
          GridTab
        }), "Grid")

      ' Must follow the TabStrip construction, because it is called on Tabs and would fail on
      ' Nothing. It is the only use of the configuration besides storing it.
      Tabs.UseCustomKeyHandlers(configuration)

    End Sub

#End Region


#Region " Public Controls "

    ''Layout Containers
    ''Properties
    Public Property Tabs As WinForms.Layout.Tabs.TabStrip
    ''' <summary>
    ''' The only tab in the strip; the strip's second argument "Grid" repeats this tab's Name.
    ''' </summary>
    Public Property GridTab As WinForms.Layout.Tabs.Tab


    ''' <summary>
    ''' Both grid buttons are created in the constructor with a fixed height of 29, the same as the
    ''' filter panel buttons.
    ''' </summary>
    Public Property GridSaveButton As WinForms.Controls.Buttons.Button
    Public Property GridCancelButton As WinForms.Controls.Buttons.Button

    ''Public Controls
    Public Property IsActiveFilterCheckBox As WinForms.Controls.CheckBoxes.CheckBox
    ''' <summary>
    ''' Paired with IsActiveFilterCheckBox above; the caption "Active Only?:" is set on this label,
    ''' not on the checkbox.
    ''' </summary>
    Public Property IsActiveFilterCheckBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Built only after all Grid_Columns properties exist; reading it before the constructor
    ''' finishes gives Nothing.
    ''' </summary>
    Public Property Grid As WinForms.Controls.Grids.Grid

#End Region


#Region " Private Shared Property "

    ''' <summary>
    ''' Nullable, yet the constructor always assigns it, so it is Nothing only if other code resets
    ''' it.
    ''' </summary>
    Public Property AppScreenID As Integer?
    ''' <summary>
    ''' ReadOnly, so it can be set only in the constructor; it keeps the configuration passed in
    ''' there.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' The three header labels differ in font size, 14, 12 and 8.25, and only the user-info label
    ''' has AutoSize turned off and top-right alignment.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' All six filter panel controls are public and created unconditionally, whether the panel
    ''' starts collapsed or expanded.
    ''' </summary>
    Public Property FilterPanelClearButton As WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As WinForms.Controls.Buttons.Button

#End Region


#Region " Validation Labels "

    ''' <summary>
    ''' Uses a bold 8-point font and a custom ARGB colour, unlike the plain white labels elsewhere.
    ''' </summary>
    Public Property Filter_ValidationLabel As WinForms.Controls.Labels.Label

#End Region


#Region " Grid Columns "

    ''' <remarks>this is the public column so that you can assign each column a value to use in code elsewhere.. calculated, etc to work with Sorting or Filtering</remarks>
    Friend Structure Grid_Columns
      ''' <summary>
      ''' Every member is Shared, so there is one set of columns per process, not per Fields
      ''' instance, and the last constructor run determines what these properties hold.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_HASCHANGED As WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ISDELETED As WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORFLAG As WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORTEXT As WinForms.Controls.Grids.GridColumn
      Public Shared Property NominalCodeID As WinForms.Controls.Grids.GridColumn
      Public Shared Property NominalCode As WinForms.Controls.Grids.GridColumn
      Public Shared Property NominalName As WinForms.Controls.Grids.GridColumn
      Public Shared Property IsActive As WinForms.Controls.Grids.GridColumn
      Public Shared Property LastUpdatedText As WinForms.Controls.Grids.GridColumn
      Public Shared Property DeleteButton As WinForms.Controls.Grids.GridColumn
    End Structure

#End Region


  End Class

End Namespace
