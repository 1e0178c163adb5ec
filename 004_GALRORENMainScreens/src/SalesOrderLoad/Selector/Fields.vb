' Builds the controls for a screen that lists sales order loads under the heading Select
' Consignment Load, and exposes them through IFields properties. The constructor styles the header
' labels, the Cancel and Clear buttons and the search box. It then fills the shared Grid_Columns
' properties one column at a time, and only after that creates the Grid, handing it the
' Grid_Columns type. Those column properties are Shared, so each new Fields instance overwrites
' the column objects that every reader of Grid_Columns sees. LoadNo, SalesOrderLoadID and the two
' Boolean flags are plain state that the constructor leaves at their defaults.
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLoad.Selector
''' <summary>
''' Exposes its controls through IFields. Nothing in this class reacts to events. It only creates
''' and configures objects, so any behaviour comes from whatever code uses these properties.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Header Fields"
    ' ###############################################################################################################

    'Title
    Public Property HeaderPanelTitleLabel() As Label

    'SubTitle
    Public Property HeaderPanelSubTitleLabel() As Label

    ' ###############################################################################################################
#End Region

#Region "Main Fields"
    ' ###############################################################################################################

    Public Property MainClearButton() As Button
    ''' <summary>
    ''' No click handling is attached here. Both buttons only receive a caption and DefaultTabStop
    ''' set to False in the constructor.
    ''' </summary>
    Public Property MainCancelButton() As Button

    ''' <summary>
    ''' The constructor never assigns this, so it reads False, the Boolean default, until outside
    ''' code sets it. Nothing in this class sets it back.
    ''' </summary>
    Public Property HasFiltersChanged() As Boolean

    ''' <summary>
    ''' The label and the text box are built as a pair. Both get DesignPermissionType Editing, but
    ''' only the text box is also given a security group.
    ''' </summary>
    Public Property SearchTextBox_Label() As Label
    Public Property SearchTextBox() As NonMaskedTextBox

    ''' <summary>
    ''' Nullable and initialised to Nothing, so an unset load number can be told apart from a real
    ''' value of zero.
    ''' </summary>
    Public Property LoadNo() As Integer? = Nothing
    ''' <summary>
    ''' Nullable like LoadNo, and also Nothing until assigned. It is separate from the hidden
    ''' SalesOrderLoadID grid column, which describes a field in the search data rather than holding
    ''' a value.
    ''' </summary>
    Public Property SalesOrderLoadID() As Integer? = Nothing
    ''' <summary>
    ''' Not touched by the constructor, so it stays False until assigned. It is distinct from the
    ''' hidden IsActive grid column.
    ''' </summary>
    Public Property Main_IsActiveFilter() As Boolean

    ' ###############################################################################################################
#End Region

#Region "Grid Fields"
    ' ###############################################################################################################

    Public Property Grid() As Grid
    Public Property Grid_Label() As Label

    ' ###############################################################################################################
#End Region

    ''' <summary>
    ''' Builds everything in the same order as the property regions: header, main, then grid. Inside
    ''' the grid region the order matters. Every Grid_Columns property is assigned before the Grid
    ''' constructor receives the Grid_Columns type, so the shared properties already hold this
    ''' instance's columns when the Grid gets the type.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

#Region "Header Fields"
        ' ###############################################################################################################

        HeaderPanelTitleLabel = New Label
        ' The title uses size 14.0F in white and the subtitle size 12.0F in yellow. Both pass the
        ' same two False flags to StyleHelper.GetFont, so size and colour are the only styling
        ' differences between them.
        HeaderPanelTitleLabel.Font = StyleHelper.GetFont(14.0F, False, False)
        HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
        ' Fixed heading text. The subtitle below is styled but given no caption in this
        ' constructor.
        HeaderPanelTitleLabel.Caption = "Select Consignment Load"

        HeaderPanelSubTitleLabel = New Label
        HeaderPanelSubTitleLabel.Font = StyleHelper.GetFont(12.0F, False, False)
        HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow

        ' ###############################################################################################################
#End Region

#Region "Main Fields"
        ' ###############################################################################################################

        MainCancelButton = New Button
        ' The ampersand follows the WinForms mnemonic convention and marks the access letter: C
        ' for Cancel and l for Clear. This keeps the two buttons on different letters even though
        ' both captions start with C.
        MainCancelButton.Caption = "&Cancel"
        ' Set to False on both buttons alike.
        MainCancelButton.DefaultTabStop = False
        MainClearButton = New Button
        MainClearButton.Caption = "C&lear"
        MainClearButton.DefaultTabStop = False

        SearchTextBox_Label = New Label
        SearchTextBox_Label.Caption = "Search:"
        ' The label gets a design permission type but, unlike the text box, no SecurityGroup.
        SearchTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editing

        SearchTextBox = New NonMaskedTextBox
        ' Besides the Grid, which receives the name "Grid" through its constructor, this is the
        ' only control in the class given an explicit Name.
        SearchTextBox.Name = "SearchTextBox"
        ' Uses the same Universal Full Access group as every visible grid column, the Select
        ' button and the Grid, so one group string governs the whole screen.
        SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        SearchTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editing

        ' ###############################################################################################################
#End Region

#Region "Grid Fields"
        ' ###############################################################################################################

        Grid_Columns.IsActive = New GridColumn(SalesOrderLoad_Search.Fields.ISACTIVE,
                                               ColumnType.CheckBoxColumn,
                                               Nothing,
                                               Nothing,
                                               PinnedColumnPosition.None,
                                               PermissionType.Hidden,
                                               False, False, False, False,
                                               Nothing, Nothing, Nothing,
                                               Nothing,
                                               ColumnSummaryType.None,
                                               Nothing, False, Nothing,
                                               System.Drawing.ContentAlignment.MiddleLeft,
                                               Nothing, Nothing, Nothing,
                                               Nothing,
                                               Nothing, Nothing)

        ' IsActive above, this column and TrafficLightID below are all built with
        ' PermissionType.Hidden, no header text, no format and no security group. They belong to
        ' the column set but show no caption. This column's field name is also passed to the Grid
        ' constructor as its third argument.
        Grid_Columns.SalesOrderLoadID = New GridColumn(SalesOrderLoad_Search.Fields.SALESORDERLOADID,
                                                       ColumnType.IntegerColumn,
                                                       Nothing,
                                                       Nothing,
                                                       PinnedColumnPosition.None,
                                                       PermissionType.Hidden,
                                                       False, False, False, False,
                                                       Nothing, Nothing, Nothing,
                                                       Nothing,
                                                       ColumnSummaryType.None,
                                                       Nothing, False, Nothing,
                                                       System.Drawing.ContentAlignment.MiddleLeft,
                                                       Nothing, Nothing, Nothing,
                                                       Nothing,
                                                       Nothing, Nothing)

        ' Same shape as the hidden SalesOrderLoadID column: IntegerColumn, Hidden permission and
        ' every optional argument left as Nothing.
        Grid_Columns.TrafficLightID = New GridColumn(SalesOrderLoad_Search.Fields.TRAFFICLIGHTID,
                                                     ColumnType.IntegerColumn,
                                                     Nothing,
                                                     Nothing,
                                                     PinnedColumnPosition.None,
                                                     PermissionType.Hidden,
                                                     False, False, False, False,
                                                     Nothing, Nothing, Nothing,
                                                     Nothing,
                                                     ColumnSummaryType.None,
                                                     Nothing, False, Nothing,
                                                     System.Drawing.ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing,
                                                     Nothing,
                                                     Nothing, Nothing)

        ' First visible column, with Viewing permission and the numeric fourth argument 60. The
        ' custom format "################0" prints the integer with no group separators and at
        ' least one digit. For example, 12345 shows as 12345 rather than 12,345, and 0 shows as 0.
        Grid_Columns.LoadNo = New GridColumn(SalesOrderLoad_Search.Fields.LOADNO,
                                             ColumnType.IntegerColumn,
                                             "Load No",
                                             60,
                                             PinnedColumnPosition.None,
                                             PermissionType.Viewing,
                                             False, False, False, False,
                                             Nothing, Nothing, Nothing,
                                             "Universal Full Access",
                                             ColumnSummaryType.None,
                                             Nothing, False, Nothing,
                                             System.Drawing.ContentAlignment.MiddleLeft,
                                             Nothing, Nothing, Nothing,
                                             "################0",
                                             Nothing, Nothing)

        ' A ReadOnlyTextColumn with header text but no numeric fourth argument and no format,
        ' unlike Load No above.
        Grid_Columns.LoadTypeName = New GridColumn(SalesOrderLoad_Search.Fields.LOADTYPENAME,
                                                   ColumnType.ReadOnlyTextColumn,
                                                   "Load Type",
                                                   Nothing,
                                                   PinnedColumnPosition.None,
                                                   PermissionType.Viewing,
                                                   False, False, False, False,
                                                   Nothing, Nothing, Nothing,
                                                   "Universal Full Access",
                                                   ColumnSummaryType.None,
                                                   Nothing, False, Nothing,
                                                   System.Drawing.ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing,
                                                   Nothing,
                                                   Nothing, Nothing)


        ' The vbCrLf splits the header over two lines: "Scheduled", then "Collection Date". The
        ' .NET custom format "dd MMM yyyy" gives a two-digit day, the culture's abbreviated month
        ' name and a four-digit year, so day 5 of a month renders with a leading zero as 05. It is
        ' one of only two MiddleCenter columns.
        Grid_Columns.ScheduledCollectionDate = New GridColumn(SalesOrderLoad_Search.Fields.SCHEDULEDCOLLECTIONDATE,
                                                              ColumnType.ReadOnlyTextColumn,
                                                              "Scheduled" & vbCrLf & "Collection Date",
                                                              90,
                                                              PinnedColumnPosition.None,
                                                              PermissionType.Viewing,
                                                              False, False, False, False,
                                                              Nothing, Nothing, Nothing,
                                                              "Universal Full Access",
                                                              ColumnSummaryType.None,
                                                              Nothing, False, Nothing,
                                                              System.Drawing.ContentAlignment.MiddleCenter,
                                                              Nothing, Nothing, Nothing,
                                                              "dd MMM yyyy",
                                                              Nothing, Nothing)

        ' Laid out exactly like the collection-date column: two-line header, numeric argument 90,
        ' centred, and the same "dd MMM yyyy" format.
        Grid_Columns.ScheduledDeliveryDate = New GridColumn(SalesOrderLoad_Search.Fields.SCHEDULEDDELIVERYDATE,
                                                            ColumnType.ReadOnlyTextColumn,
                                                            "Scheduled" & vbCrLf & "Delivery Date",
                                                            90,
                                                            PinnedColumnPosition.None,
                                                            PermissionType.Viewing,
                                                            False, False, False, False,
                                                            Nothing, Nothing, Nothing,
                                                            "Universal Full Access",
                                                            ColumnSummaryType.None,
                                                            Nothing, False, Nothing,
                                                            System.Drawing.ContentAlignment.MiddleCenter,
                                                            Nothing, Nothing, Nothing,
                                                            "dd MMM yyyy",
                                                            Nothing, Nothing)

        ' A plain read-only text column with a single-line header and no numeric argument or
        ' format. The haulier, booking-reference and vehicle columns below share this shape.
        Grid_Columns.OriginatorClientNameText = New GridColumn(SalesOrderLoad_Search.Fields.ORIGINATORCLIENTNAMETEXT,
                                                               ColumnType.ReadOnlyTextColumn,
                                                               "Originator",
                                                               Nothing,
                                                               PinnedColumnPosition.None,
                                                               PermissionType.Viewing,
                                                               False, False, False, False,
                                                               Nothing, Nothing, Nothing,
                                                               "Universal Full Access",
                                                               ColumnSummaryType.None,
                                                               Nothing, False, Nothing,
                                                               System.Drawing.ContentAlignment.MiddleLeft,
                                                               Nothing, Nothing, Nothing,
                                                               Nothing,
                                                               Nothing, Nothing)

        ' Same shape as the Originator column, with a one-line "Haulier" header.
        Grid_Columns.HaulierName = New GridColumn(SalesOrderLoad_Search.Fields.HAULIERNAME,
                                                  ColumnType.ReadOnlyTextColumn,
                                                  "Haulier",
                                                  Nothing,
                                                  PinnedColumnPosition.None,
                                                  PermissionType.Viewing,
                                                  False, False, False, False,
                                                  Nothing, Nothing, Nothing,
                                                  "Universal Full Access",
                                                  ColumnSummaryType.None,
                                                  Nothing, False, Nothing,
                                                  System.Drawing.ContentAlignment.MiddleLeft,
                                                  Nothing, Nothing, Nothing,
                                                  Nothing,
                                                  Nothing, Nothing)

        ' Differs from the Haulier column only in its field and its two-line header, "Haulier"
        ' over "Booking Ref", split by vbCrLf.
        Grid_Columns.HaulierBookingRef = New GridColumn(SalesOrderLoad_Search.Fields.HAULIERBOOKINGREF,
                                                        ColumnType.ReadOnlyTextColumn,
                                                        "Haulier" & vbCrLf & "Booking Ref",
                                                        Nothing,
                                                        PinnedColumnPosition.None,
                                                        PermissionType.Viewing,
                                                        False, False, False, False,
                                                        Nothing, Nothing, Nothing,
                                                        "Universal Full Access",
                                                        ColumnSummaryType.None,
                                                        Nothing, False, Nothing,
                                                        System.Drawing.ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing,
                                                        Nothing,
                                                        Nothing, Nothing)

        ' Same shape as the Originator column, with the header "Vehicle Reg".
        Grid_Columns.VehicleReg = New GridColumn(SalesOrderLoad_Search.Fields.VEHICLEREG,
                                                 ColumnType.ReadOnlyTextColumn,
                                                 "Vehicle Reg",
                                                 Nothing,
                                                 PinnedColumnPosition.None,
                                                 PermissionType.Viewing,
                                                 False, False, False, False,
                                                 Nothing, Nothing, Nothing,
                                                 "Universal Full Access",
                                                 ColumnSummaryType.None,
                                                 Nothing, False, Nothing,
                                                 System.Drawing.ContentAlignment.MiddleLeft,
                                                 Nothing, Nothing, Nothing,
                                                 Nothing,
                                                 Nothing, Nothing)

        ' "n0" is the standard .NET numeric format with group separators and no decimals, so 1234
        ' shows as 1,234 under an English culture. This differs from the Load No format, which
        ' never groups. It is the only column aligned MiddleRight.
        Grid_Columns.SalesOrderCount = New GridColumn(SalesOrderLoad_Search.Fields.SALESORDERCOUNT,
                                                      ColumnType.IntegerColumn,
                                                      "No of" & vbCrLf & "Orders",
                                                      60,
                                                      PinnedColumnPosition.None,
                                                      PermissionType.Viewing,
                                                      False, False, False, False,
                                                      Nothing, Nothing, Nothing,
                                                      "Universal Full Access",
                                                      ColumnSummaryType.None,
                                                      Nothing, False, Nothing,
                                                      System.Drawing.ContentAlignment.MiddleRight,
                                                      Nothing, Nothing, Nothing,
                                                      "n0",
                                                      Nothing, Nothing)

        ' Not bound to a SalesOrderLoad_Search field: its name is a literal string and it has no
        ' caption or security group. It is a ContainerColumn with numeric argument 5, and it is
        ' one of three columns given PinnedColumnPosition.Right, with Load Status and the Select
        ' button.
        Grid_Columns.PreSeparator125816 = New GridColumn("PreSeparator125816",
                                                         ColumnType.ContainerColumn,
                                                         Nothing,
                                                         5,
                                                         PinnedColumnPosition.Right,
                                                         PermissionType.Viewing,
                                                         False, False, False, False,
                                                         Nothing, Nothing, Nothing,
                                                         Nothing,
                                                         ColumnSummaryType.None,
                                                         Nothing, False, Nothing,
                                                         System.Drawing.ContentAlignment.MiddleLeft,
                                                         Nothing, Nothing, Nothing,
                                                         Nothing,
                                                         Nothing, Nothing)

        ' Pinned right like the separator above and the Select button below. Every other column is
        ' PinnedColumnPosition.None.
        Grid_Columns.SalesOrderLoadStatusName = New GridColumn(SalesOrderLoad_Search.Fields.SALESORDERLOADSTATUSNAME,
                                                               ColumnType.ReadOnlyTextColumn,
                                                               "Load Status",
                                                               Nothing,
                                                               PinnedColumnPosition.Right,
                                                               PermissionType.Viewing,
                                                               False, False, False, False,
                                                               Nothing, Nothing, Nothing,
                                                               "Universal Full Access",
                                                               ColumnSummaryType.None,
                                                               Nothing, False, Nothing,
                                                               System.Drawing.ContentAlignment.MiddleLeft,
                                                               Nothing, Nothing, Nothing,
                                                               Nothing,
                                                               Nothing, Nothing)

        '#########

        Grid_Columns.SelectButton = New GridColumn("GRID_SELECTBUTTON",
                                                   ColumnType.ButtonColumn,
                                                   "Select",
                                                   55,
                                                   PinnedColumnPosition.Right,
                                                   PermissionType.Editing,
                                                   True, False, False, False,
                                                   Nothing, Nothing, Nothing,
                                                   "Universal Full Access",
                                                   ColumnSummaryType.None,
                                                   Nothing, False, Nothing,
                                                   System.Drawing.ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing,
                                                   Nothing,
                                                   Nothing, Nothing)

        ' The Select column just above is the only column with Editing permission and with its
        ' first Boolean argument True. Its name, GRID_SELECTBUTTON, is a literal rather than a
        ' search field. The Grid receives the Grid_Columns type, the SALESORDERLOADID field name,
        ' Editing permission and the Universal Full Access group. Keeping this call after all
        ' fifteen column assignments means the shared properties are already filled when the type
        ' is handed over.
        Grid = New Grid("Grid",
                        GetType(Selector.Fields.Grid_Columns),
                        SalesOrderLoad_Search.Fields.SALESORDERLOADID,
                        PermissionType.Editing,
                        False,
                        False,
                        True,
                        False,
                        True,
                        False,
                        "Universal Full Access",
                        False,
                        Nothing,
                        Nothing,
                        Nothing,
                        False,
                        False)

        ' ###############################################################################################################
#End Region

    End Sub

    ''' <summary>
    ''' Each column is a Shared property, so the values belong to the type, not to any Fields
    ''' instance. Constructing another Fields replaces all fifteen column objects for every holder
    ''' of this type. Friend limits access to this assembly.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' A CheckBoxColumn, the only one in the set, and hidden.
        ''' </summary>
        Public Shared Property IsActive As GridColumn
        ''' <summary>
        ''' Hidden. Its field name doubles as the Grid's third constructor argument.
        ''' </summary>
        Public Shared Property SalesOrderLoadID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        ''' <summary>
        ''' The only column with the custom ungrouped integer format.
        ''' </summary>
        Public Shared Property LoadNo As GridColumn
        Public Shared Property LoadTypeName As GridColumn
        ''' <summary>
        ''' This and ScheduledDeliveryDate are the two centred, date-formatted columns.
        ''' </summary>
        Public Shared Property ScheduledCollectionDate As GridColumn
        Public Shared Property ScheduledDeliveryDate As GridColumn
        Public Shared Property OriginatorClientNameText As GridColumn
        Public Shared Property HaulierName As GridColumn
        Public Shared Property HaulierBookingRef As GridColumn
        Public Shared Property VehicleReg As GridColumn
        ''' <summary>
        ''' The only right-aligned column, formatted with "n0".
        ''' </summary>
        Public Shared Property SalesOrderCount As GridColumn
        ''' <summary>
        ''' The only column whose name is not taken from SalesOrderLoad_Search.Fields, apart from
        ''' SelectButton.
        ''' </summary>
        Public Shared Property PreSeparator125816 As GridColumn
        Public Shared Property SalesOrderLoadStatusName As GridColumn
        ''' <summary>
        ''' A ButtonColumn, and the only column with PermissionType.Editing.
        ''' </summary>
        Public Shared Property SelectButton As GridColumn
    End Structure

End Class
End Namespace
