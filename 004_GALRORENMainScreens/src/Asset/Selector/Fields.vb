' Builds the controls for an asset selection screen: header title and subtitle labels, Clear and
' Cancel buttons, a search box with its label, and a grid of asset rows. The constructor first
' fills the shared column definitions in Grid_Columns and only then creates the Grid from that
' structure's type. The header, buttons and search box are styled and permissioned in place, and
' the grid columns are defined in display order. The four nullable filter values start as Nothing
' and are never assigned here, so any value they hold comes from outside this class.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common
Imports DT = GALROREN.Common.DAL.Silos.Asset_Search
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports CT = GALROREN.Common.DAL.CodeTables
Imports System.Drawing

Namespace Asset.Selector
''' <summary>
''' Each instance carries its own controls, but the grid columns live in shared properties of
''' Grid_Columns and are reassigned every time an instance is constructed.
''' </summary>
Public Class Fields : Implements IFields

     ''' <summary>
     ''' Its caption is fixed to "Select Asset" in the constructor, while the subtitle label gets a
     ''' font and colour but no caption.
     ''' </summary>
     Public Property HeaderPanelTitleLabel As Label

     Public Property HeaderPanelSubTitleLabel As Label

     Public Property MainClearButton As Button

     Public Property MainCancelButton As Button

     Public Property SearchTextBox_Label As Label
     Public Property SearchTextBox As NonMaskedTextBox

     ''' <summary>
     ''' AssetFullName, AssetID, IsInStock and LocationID all default to Nothing, and the
     ''' constructor leaves them that way.
     ''' </summary>
     Public Property AssetFullName As String = nothing

     Public Property AssetID As Integer? = nothing

     Public Property IsInStock As Boolean? = nothing

     Public Property LocationID As Integer? = nothing

     Public Property Grid As Grid

     Public Property Grid_Label As Labels.Label

     Public Sub New(configuration As Configuration)

          Me.HeaderPanelTitleLabel = New Label
          ' The title uses size 14 in white and the subtitle size 12 in yellow, so the subtitle
          ' reads as secondary.
          HeaderPanelTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, false, false)
          HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
          HeaderPanelTitleLabel.Caption = "Select Asset"
          Me.HeaderPanelSubTitleLabel = New Label
          HeaderPanelSubTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, false, false)
          HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow

          Me.MainCancelButton = New Button
          ' The ampersand marks the access letter in the usual WinForms way, giving C for Cancel
          ' and l for Clear, so the two buttons do not share a key.
          MainCancelButton.Caption = "&Cancel"
          MainCancelButton.DefaultTabStop = False
          Me.MainClearButton = New Button
          MainClearButton.Caption = "C&lear"
          MainClearButton.DefaultTabStop = False

          SearchTextBox_Label = New Label With {
               .Caption = "Search:"
          }
          ' The label gets ReadWrite design permission with no security group, whereas the search
          ' box below is also tied to the "Universal Full Access" group.
          With SearchTextBox_Label.ControlPermissions
               .DesignPermissionType = PermissionType.ReadWrite
          End With
          SearchTextBox = New NonMaskedTextBox With {
               .Name = "SearchTextBox"
          }
          With SearchTextBox.ControlPermissions
               .SecurityGroup = "Universal Full Access"
               .DesignPermissionType = PermissionType.ReadWrite
          End With

          ' AssetFullName, AssetID and TrafficLightID get no caption, PermissionType.None and no
          ' security group, unlike the captioned columns from Serial No onward, which are ReadOnly
          ' and tied to "Universal Full Access".
          Grid_Columns.AssetFullName = New GridColumn(DT.Fields.ASSETFULLNAME, ColumnType.Text, nothing, nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, false, false, false,  false,  nothing,  nothing,  nothing, nothing,  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)

          Grid_Columns.AssetID = New GridColumn(DT.Fields.ASSETID, ColumnType.Number, nothing, nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, false, false, false,  false,  nothing,  nothing,  nothing, nothing,  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)

          Grid_Columns.TrafficLightID = New GridColumn(DT.Fields.TRAFFICLIGHTID, ColumnType.Number, nothing, nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, false, false, false,  false,  nothing,  nothing,  nothing, nothing,  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)

          ' Serial No and the width-5 separator after it are both pinned left, so under Telerik
          ' pinning they stay together at the left edge while the rest of the grid scrolls.
          Grid_Columns.AssetSerialNo = New GridColumn(DT.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadOnly, false, false, false,  false,  nothing,  nothing,  nothing, "Universal Full Access",  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)
          Grid_Columns.PostSeparator102987 = New GridColumn("PostSeparator102987", ColumnType.Separator, nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadOnly, false, false, false,  false,  nothing,  nothing,  nothing, nothing,  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)
          Grid_Columns.AssetTypeName = New GridColumn(DT.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, false, false, false,  false,  nothing,  nothing,  nothing, "Universal Full Access",  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)
          Grid_Columns.AssetModelName = New GridColumn(DT.Fields.ASSETMODELNAME, ColumnType.Text, "Model", nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, false, false, false,  false,  nothing,  nothing,  nothing, "Universal Full Access",  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)
          Grid_Columns.ManufacturerName = New GridColumn(DT.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, false, false, false,  false,  nothing,  nothing,  nothing, "Universal Full Access",  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)
          Grid_Columns.BadgeClientName = New GridColumn(DT.Fields.BADGECLIENTNAME, ColumnType.Text, "Badge", nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, false, false, false,  false,  nothing,  nothing,  nothing, "Universal Full Access",  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)
          Grid_Columns.OwnerClientName = New GridColumn(DT.Fields.OWNERCLIENTNAME, ColumnType.Text, "Owner", nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, false, false, false,  false,  nothing,  nothing,  nothing, "Universal Full Access",  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)
          ' This second width-5 separator is not pinned, so it scrolls with the columns and sits
          ' just before Asset Status.
          Grid_Columns.PreSeparator103406 = New GridColumn("PreSeparator103406", ColumnType.Separator, nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, false, false, false,  false,  nothing,  nothing,  nothing, nothing,  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)
          ' ControlChars.CrLf splits the header into two lines, "Asset" over "Status".
          Grid_Columns.AssetStatusName = New GridColumn(DT.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset" & ControlChars.CrLf & "Status", nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, false, false, false,  false,  nothing,  nothing,  nothing, "Universal Full Access",  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)

          ' The Select column is pinned right, 55 wide and the only ReadWrite column, so it stays
          ' visible at the right edge however far the grid scrolls.
          Grid_Columns.SelectButton = New GridColumn("GRID_SELECTBUTTON", ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadWrite, true, false, false,  false,  nothing,  nothing,  nothing, "Universal Full Access",  ColumnSummaryType.None,  nothing,  false,  nothing,  ContentAlignment.MiddleLeft,  nothing,  nothing,  nothing,  nothing,  nothing, nothing)

          ' The Grid is created last because it is handed GetType(Grid_Columns), whose shared
          ' properties were assigned just above. It also gets DT.Fields.ASSETID, ReadWrite
          ' permission and the "Universal Full Access" group.
          Me.Grid = New Grid("Grid", GetType(Grid_Columns), DT.Fields.ASSETID, PermissionType.ReadWrite, False, False, True, False, False, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)
     End Sub

     ''' <summary>
     ''' All properties here are Shared, so there is one set for the whole process. Constructing a
     ''' second Fields replaces these column objects, and the structure then holds only the latest
     ''' instance's columns.
     ''' </summary>
     Friend Structure Grid_Columns

          Public Shared Property AssetFullName As GridColumn

          Public Shared Property AssetID As GridColumn

          Public Shared Property TrafficLightID As GridColumn
          ''' <summary>
          ''' Listed in the same order as the constructor builds them: hidden data columns first,
          ''' then the pinned serial number, descriptive columns, status and the Select button.
          ''' </summary>
          Public Shared Property AssetSerialNo As GridColumn

          Public Shared Property PostSeparator102987 As GridColumn

          Public Shared Property AssetTypeName As GridColumn

          Public Shared Property AssetModelName As GridColumn

          Public Shared Property ManufacturerName As GridColumn

          Public Shared Property BadgeClientName As GridColumn

          Public Shared Property OwnerClientName As GridColumn

          Public Shared Property PreSeparator103406 As GridColumn

          Public Shared Property AssetStatusName As GridColumn

          ''' <summary>
          ''' Set last in the constructor and pinned right, matching its place at the end of the
          ''' visible grid.
          ''' </summary>
          Public Shared Property SelectButton As GridColumn
     End Structure

End Class
End Namespace
