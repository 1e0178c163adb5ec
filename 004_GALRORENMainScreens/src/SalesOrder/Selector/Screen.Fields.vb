' Builds the controls, screen inputs, filter values and grid layout for a screen that lists
' consignment orders from the SalesOrder_Search data and lets the user pick one through a Select
' button column. The constructor creates everything in one pass: the header labels, the Clear and
' Cancel buttons, the search label and box, then each grid column, and finally the Grid itself.
' The Grid receives the Grid_Columns type and the SALESORDERID field. The columns are Shared
' properties of a structure, so they are filled before the Grid is built and are common to every
' Fields instance. The other properties hold plain state that other code sets and reads: the
' screen inputs, a filters-changed flag and the Main_ filter values.
#Region " Imports "

Imports RalnoRo
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

#End Region 'Imports

Namespace SalesOrder.Selector

  ''' <summary>
  ''' Only holds control instances and values. Every control property stays Nothing until the
  ''' constructor runs, and nothing in this class adds the controls to a window.
  ''' </summary>
  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Field Definitions "

#Region " Controls "

    Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label

    Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The Clear and Cancel buttons are built in the constructor with DefaultTabStop off, so either
    ''' can be left out of the tab order.
    ''' </summary>
    Public Property MainClearButton As WinForms.Controls.Buttons.Button

    Public Property MainCancelButton As WinForms.Controls.Buttons.Button

#End Region 'Controls

#Region " ScreenState "

    ''' <summary>
    ''' This is a plain Boolean with no logic attached. It starts as False on each new Fields
    ''' instance, and any reset has to be done by the caller.
    ''' </summary>
    Public Property HasFiltersChanged As Boolean

#End Region 'ScreenState

#Region " SearchTextBox_Label "

    Public Property SearchTextBox_Label As WinForms.Controls.Labels.Label

#End Region 'SearchTextBox_Label

#Region " SearchTextBox "

    Public Property SearchTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region 'SearchTextBox

#Region " Screen Inputs "

    ''' <summary>
    ''' The screen inputs default to Nothing, which keeps "not supplied" apart from real values such
    ''' as an empty name or an ID of 0.
    ''' </summary>
    Public Property SalesOrderFullName As String = Nothing

    Public Property SalesOrderID As Integer? = Nothing

    ''' <summary>
    ''' As a Boolean?, this has three states: Nothing (not given), True and False. Callers that read
    ''' .Value without checking HasValue will throw on Nothing.
    ''' </summary>
    Public Property IsAutoSelect As Boolean? = Nothing

#End Region 'Screen Inputs

#Region " Main Tab "

    ''' <summary>
    ''' The five Main_ filter properties share their names with the hidden columns
    ''' ConsignmentClientID, IsUnconfirmed, IsIncoming, IsSeparate and IsNotFullyInvoiced. Those
    ''' columns are created with AlwaysHide, so the values are carried in the grid without being
    ''' shown.
    ''' </summary>
    Public Property Main_ConsignmentClientIDFilter As Integer?

    Public Property Main_IsUnconfirmedFilter As Boolean

    Public Property Main_IsIncomingFilter As Boolean

    Public Property Main_IsSeparateFilter As Boolean

    Public Property Main_IsNotFullyInvoicedFilter As Boolean

#Region " Grid "

    Public Property Grid As WinForms.Controls.Grids.Grid

    Public Property Grid_Label As WinForms.Controls.Labels.Label

#Region " Grid Columns "

    ''' <summary>
    ''' Structure contained of grid columns for the grid
    ''' </summary>
    Friend Structure Grid_Columns
      ''' <summary>
      ''' Because these properties are Shared, each new Fields instance overwrites them in its
      ''' constructor. Two screens built from this class therefore end up pointing at the same, most
      ''' recent column objects.
      ''' </summary>
      Public Shared Property ConsignmentClientID As WinForms.Controls.Grids.GridColumn
      Public Shared Property IsIncoming As WinForms.Controls.Grids.GridColumn
      Public Shared Property IsNotFullyInvoiced As WinForms.Controls.Grids.GridColumn
      Public Shared Property IsSeparate As WinForms.Controls.Grids.GridColumn
      Public Shared Property IsUnconfirmed As WinForms.Controls.Grids.GridColumn
      Public Shared Property SalesOrderFullName As WinForms.Controls.Grids.GridColumn
      Public Shared Property SalesOrderID As WinForms.Controls.Grids.GridColumn
      Public Shared Property TrafficLightID As WinForms.Controls.Grids.GridColumn
      Public Shared Property SalesOrderNo As WinForms.Controls.Grids.GridColumn
      ''' <summary>
      ''' The numeric suffixes in the separator names are part of the literal column keys passed in
      ''' the constructor. Renaming a property does not change the key the grid sees.
      ''' </summary>
      Public Shared Property PostSeparator103458 As WinForms.Controls.Grids.GridColumn
      Public Shared Property ConsignmentClientName As WinForms.Controls.Grids.GridColumn
      Public Shared Property OriginatorClientName As WinForms.Controls.Grids.GridColumn
      Public Shared Property LocationName As WinForms.Controls.Grids.GridColumn
      Public Shared Property CompositeDeliveryDate As WinForms.Controls.Grids.GridColumn
      Public Shared Property WeighbridgeTicketName As WinForms.Controls.Grids.GridColumn
      Public Shared Property PreSeparator103459 As WinForms.Controls.Grids.GridColumn
      Public Shared Property SalesOrderStatusName As WinForms.Controls.Grids.GridColumn
      ''' <summary>
      ''' This column is the only one whose name does not come from the SalesOrder_Search fields.
      ''' Its key "GRID_SELECTBUTTON" is a literal string.
      ''' </summary>
      Public Shared Property SelectButton As WinForms.Controls.Grids.GridColumn
    End Structure

#End Region 'Grid Columns

#End Region 'Grid

#End Region 'Main Tab

#End Region 'Fields Definitions

#Region " Field Functions "

    ''' <summary>
    ''' The order of steps matters: all the shared Grid_Columns properties are assigned before the
    ''' Grid is constructed with GetType(Grid_Columns). Anything the Grid reads from that type while
    ''' it is being built therefore finds populated columns rather than Nothing.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

      HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label
      With HeaderPanelTitleLabel
        ' The title uses size 14 and the subtitle size 12 from the same StyleHelper, on white and
        ' yellow text respectively.
        .Font = WinForms.Helpers.StyleHelper.GetFont(14)
        .ForeColor = Color.White
        .Caption = "Select Consignment Order"
      End With

      ' No caption is set for the subtitle here, unlike the title.
      HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label
      With HeaderPanelSubTitleLabel
        .Font = WinForms.Helpers.StyleHelper.GetFont(12)
        .ForeColor = Color.Yellow
      End With


      MainCancelButton = New WinForms.Controls.Buttons.Button
      With Me.MainCancelButton
        ' The ampersands mark different letters, C and L, so under the usual WinForms ampersand
        ' convention the Cancel and Clear captions do not claim the same access key.
        .Caption = "&Cancel"
        .DefaultTabStop = False
      End With

      MainClearButton = New WinForms.Controls.Buttons.Button
      With Me.MainClearButton
        .Caption = "C&lear"
        .DefaultTabStop = False
      End With

      SearchTextBox_Label = New WinForms.Controls.Labels.Label
      With SearchTextBox_Label

        .Caption = "Search:"
        ' Both the search label and the box use DesignPermissionType Hide. Only the box has a
        ' SecurityGroup assigned, and it sets Name explicitly as "SearchTextBox".
        .ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hide

      End With

      SearchTextBox = New NonMaskedTextBox
      With SearchTextBox

        .Name = "SearchTextBox"

        .ControlPermissions.SecurityGroup = "Universal Full Access"

        .ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hide

      End With


      ' The first eight columns (IDs, flags, full name and traffic light) have no caption or width
      ' and use PermissionType.AlwaysHide. They bind data fields that the screen carries without
      ' displaying them.
      Grid_Columns.ConsignmentClientID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.CONSIGNMENTCLIENTID, ColumnType.Number, Nothing, Nothing,
                                                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False,
                                                        Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.IsIncoming = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.ISINCOMING, ColumnType.CheckBox, Nothing, Nothing,
                                               Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False,
                                               Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.IsNotFullyInvoiced = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.ISNOTFULLYINVOICED, ColumnType.CheckBox, Nothing, Nothing,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False,
                                                       Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.IsSeparate = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.ISSEPARATE, ColumnType.CheckBox, Nothing, Nothing,
                                               Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False,
                                               Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.IsUnconfirmed = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.ISUNCONFIRMED, ColumnType.CheckBox, Nothing, Nothing,
                                                  Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False,
                                                  Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.SalesOrderFullName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.SALESORDERFULLNAME, ColumnType.TextBox, Nothing, Nothing,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False,
                                                       Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' SALESORDERID is also the field handed to the Grid constructor at the end, so this hidden
      ' column carries the key each row is identified by.
      Grid_Columns.SalesOrderID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.SALESORDERID, ColumnType.Number, Nothing, Nothing,
                                                 Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False,
                                                 Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing,
                                                   Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AlwaysHide, False, False, False, False,
                                                   Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' This is the first visible column, pinned left at width 60, with its caption split over two
      ' lines by vbCrLf. In the format "################0", the # places drop leading zeros and
      ' the final 0 forces at least one digit. A value of 0 shows as "0", and 1234 shows as "1234"
      ' with no group separator.
      Grid_Columns.SalesOrderNo = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.SALESORDERNO, ColumnType.Number, "Consignment" & vbCrLf & "Order No", 60,
                                                 Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Show, False, False, False, False,
                                                 Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", Nothing, Nothing)

      ' A 5-wide separator pinned left sits between the pinned order number and the scrolling
      ' middle columns. PreSeparator103459 does the same job on the right-hand pinned side.
      Grid_Columns.PostSeparator103458 = New GridColumn("PostSeparator103458", ColumnType.Separator, Nothing, 5,
                                                        Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Show, False, False, False, False,
                                                        Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The four middle columns (consignment client, originator, location and arrival date) are
      ' left unpinned. Except for the arrival date, they pass Nothing for width, leaving the width
      ' to the GridColumn defaults.
      Grid_Columns.ConsignmentClientName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.CONSIGNMENTCLIENTNAME, ColumnType.TextBox, "Consignment Client", Nothing,
                                                          Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Show, False, False, False, False,
                                                          Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                                                          ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.OriginatorClientName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.ORIGINATORCLIENTNAME, ColumnType.TextBox, "Originator", Nothing,
                                                         Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Show, False, False, False, False,
                                                         Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.LocationName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.LOCATIONNAME, ColumnType.TextBox, "Delivery Location", Nothing,
                                                 Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Show, False, False, False, False,
                                                 Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' This date column is declared as ColumnType.TextBox but still passes the format string "dd
      ' MMM yyyy" (two-digit day, abbreviated month name, four-digit year). It is centred at a
      ' fixed width of 90, unlike the left-aligned text columns.
      Grid_Columns.CompositeDeliveryDate = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.COMPOSITEDELIVERYDATE, ColumnType.TextBox, "Arrival Date", 90,
                                                          Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Show, False, False, False, False,
                                                          Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                                                          ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", Nothing, Nothing)

      ' The vbCrLf splits the header into "Receipt" and "Ref No" on two lines, the same way the
      ' order number caption is split.
      Grid_Columns.WeighbridgeTicketName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.WEIGHBRIDGETICKETNAME, ColumnType.TextBox, "Receipt" & vbCrLf & "Ref No", Nothing,
                                                          Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Show, False, False, False, False,
                                                          Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                                                          ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The right-pinned group reads separator, status, Select button. All three pass
      ' PinnedColumnPosition.Right, so their left-to-right order follows the order they appear in
      ' Grid_Columns.
      Grid_Columns.PreSeparator103459 = New GridColumn("PreSeparator103459", ColumnType.Separator, Nothing, 5,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Show, False, False, False, False,
                                                       Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The order status name stays pinned to the right next to the Select button, so it remains
      ' visible while the middle columns scroll.
      Grid_Columns.SalesOrderStatusName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.SALESORDERSTATUSNAME, ColumnType.TextBox, "Order Status", Nothing,
                                                         Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Show, False, False, False, False,
                                                         Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' This is the only column that passes True for the first of the four Boolean arguments. It
      ' also uses PermissionType.Hide rather than Show or AlwaysHide, which makes its visibility
      ' subject to the permission settings rather than fixed.
      Grid_Columns.SelectButton = New GridColumn("GRID_SELECTBUTTON", ColumnType.Button, "Select", 55,
                                                 Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Hide, True, False, False, False,
                                                 Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The Grid gets the structure's type rather than a column list, along with the SALESORDERID
      ' field name as its key. It uses the same "Universal Full Access" group as the visible
      ' columns and the search box.
      Grid = New WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.SALESORDERID,
                                              PermissionType.Hide, False, False, True, False, False, False, "Universal Full Access",
                                              False, Nothing, Nothing, Nothing, False, False)


    End Sub

#End Region 'Field Functions

  End Class

End Namespace
