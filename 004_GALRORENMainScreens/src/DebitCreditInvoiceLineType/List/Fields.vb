' Builds, in a single constructor, every control for a list screen of debit and credit invoice
' line types: header labels, a filter panel with collapse and expand buttons and an invoice-type
' combo box, and one tab holding a grid with save, cancel and add buttons. The grid's columns are
' stored as shared properties of a nested structure, and the grid receives that structure's type
' instead of a column list. The constructor must create the columns before the grid, and GridTab
' before the tab strip that wraps it. Filter controls get a Visible design permission, while
' data-changing controls and most display columns are tied to the "Client Invoices" security
' group.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports DalFields = GALROREN.Common.DAL.Silos.DebitCreditInvoiceLineType_List.Fields
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Dialogs
Imports RalnoRo.WinForms.Interfaces
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace DebitCreditInvoiceLineType.List
    ''' <summary>
    ''' Holds the screen's controls as public properties, all created and configured when the class
    ''' is constructed, so callers only read these properties and then place or wire the controls.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only so the tab strip can be given the configuration at the end of the constructor;
        ''' no other member reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property HeaderPanelTitleLabel As Labels.Label
        Public Property HeaderPanelSubTitleLabel As Labels.Label
        Public Property HeaderPanelUserInfoLabel As Labels.Label
        Public Property FilterPanelClearButton As Buttons.Button
        Public Property FilterPanelFilterButton As Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As Labels.Label
        Public Property FilterPanelCollapseButton As Buttons.Button
        Public Property FilterPanelExpandButton As Buttons.Button
        Public Property Filter_ValidationLabel As Labels.Label
        ''' <summary>
        ''' Nullable and settable, but unlike the control properties it has a value before the
        ''' constructor runs.
        ''' </summary>
        Public Property AppScreenID As Integer? = 6053
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property GridSaveButton As Buttons.Button
        Public Property GridCancelButton As Buttons.Button
        Public Property AddDebitCreditInvoiceLineTypeButton As Buttons.Button
        Public Property InvoiceTypeIDFilterComboBox As ComboBoxes.ComboBox

        Public Property InvoiceTypeIDFilterComboBox_Label As Labels.Label

        ''' <summary>
        ''' Built last among the grid parts, from the column definitions in Grid_Columns.
        ''' </summary>
        Public Property Grid As Grids.Grid
        ''' <summary>
        ''' The column properties are Shared, so each new Fields instance overwrites them and every
        ''' instance sees the columns of the most recently constructed one. The structure holds no
        ''' instance state and is used through its type, which the Grid constructor receives.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property DebitCreditInvoiceLineTypeID As GridColumn
            Public Shared Property InvoiceTypeID As GridColumn
            Public Shared Property SortOrder As GridColumn
            Public Shared Property InvoiceTypeName As GridColumn
            Public Shared Property LineTypeName As GridColumn
            Public Shared Property IsNCRRefReq As GridColumn
            Public Shared Property NominalCode As GridColumn
            Public Shared Property LastUpdatedByUserInitals As GridColumn
            Public Shared Property LastUpdatedDateTime As GridColumn
            Public Shared Property EditDebitCreditInvoiceLineTypeButton As GridColumn
            Public Shared Property DeleteButton As GridColumn
            Public Shared Property COLUMN_SORTORDERUPBUTTON As GridColumn
            Public Shared Property COLUMN_SORTORDERDOWNBUTTON As GridColumn
        End Structure

        Public Sub New(ByVal configuration As Configuration)

            ' Assigned first so that the tab strip setup at the end of the constructor can use it.
            _cfg = configuration

            ' Header title text matches the caption of GridTab below, so changing one does not
            ' update the other.
            HeaderPanelTitleLabel = New Labels.Label With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Debit & Credit Line Types"
            }

            ' Created with no caption here, only a font and colour.
            HeaderPanelSubTitleLabel = New Labels.Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = System.Drawing.Color.Yellow
            }

            ' The caption is built once, when Fields is constructed, by joining the current user's
            ' display name and role with " - ", so a DisplayName of X and a UserRole of Y give "X
            ' - Y". A later change of the current user does not update it unless the caption is
            ' set again. AutoSize is off, so the text is aligned top-right inside a box whose size
            ' comes from elsewhere.
            HeaderPanelUserInfoLabel = New Labels.Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25),
                .ForeColor = System.Drawing.Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            FilterPanelExpandedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14),
                .ForeColor = System.Drawing.Color.White
            }

            ' Same caption as the expanded label but drawn vertically, giving one label for each
            ' panel state.
            FilterPanelCollapsedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14),
                .ForeColor = System.Drawing.Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' The collapse and expand buttons are a pair with opposite arrow captions and the same
            ' height as the other buttons on the screen.
            FilterPanelCollapseButton = New Buttons.Button With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New Buttons.Button With {
                .Caption = ">>",
                .Height = 29
            }

            ' The letters after the ampersands on this screen's buttons are all different (F, l,
            ' C, S, A), so Clear takes l instead of repeating the C used by Cancel.
            FilterPanelFilterButton = New Buttons.Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New Buttons.Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Starts with no caption and a bold font, ready to show filter validation text.
            Filter_ValidationLabel = New Labels.Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' The three filter panel labels get a Visible design permission instead of a security
            ' group, unlike the grid controls further down.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' Its Name "Grid" is the same string passed as the second argument when the tab strip
            ' is created, so renaming the tab means changing both.
            GridTab = New Tab With {
                .Name = "Grid",
                .Caption = "Debit & Credit Line Types"
            }

            ' The tab, Save, Add and the grid itself all use the "Client Invoices" security group,
            ' so these strings have to stay identical.
            GridTab.ControlPermissions.SecurityGroup = "Client Invoices"

            ' Cancel has no security group and no IsDataAction flag, unlike Save, but both have
            ' DefaultTabStop turned off.
            GridCancelButton = New Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' IsDataAction is set here and on the Add button, but not on Cancel, which marks the
            ' two controls that change data.
            GridSaveButton = New Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            GridSaveButton.ControlPermissions.SecurityGroup = "Client Invoices"

            AddDebitCreditInvoiceLineTypeButton = New Buttons.Button With {
                .Caption = "&Add Debit/Credit Line Type",
                .Name = "AddDebitCreditInvoiceLineType",
                .Height = 29,
                .IsDataAction = True
            }

            AddDebitCreditInvoiceLineTypeButton.ControlPermissions.SecurityGroup = "Client Invoices"

            ' IsRequired and IsFilter are both true, and the label's trailing asterisk shows the
            ' same required state to the user.
            InvoiceTypeIDFilterComboBox = New ComboBoxes.ComboBox With {
                .Name = "InvoiceTypeIDFilterComboBox",
                .IsRequired = True,
                .IsFilter = True,
                .Height = 23
            }

            InvoiceTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' IsFilterLabel pairs this label with the filter combo, whose Visible design
            ' permission it also shares.
            InvoiceTypeIDFilterComboBox_Label = New Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Invoice Type: *"
            }

            InvoiceTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

            ' The first six columns are keyed by literal names instead of DAL field constants.
            ' They are all Text, Editable and unpinned, and have no caption string or security
            ' group.
            Grid_Columns.COLUMN_ISVALID =
                New GridColumn("COLUMN_ISVALID",
                               ColumnType.Text, Nothing, Nothing,
                               PinnedColumnPosition.None, PermissionType.Editable,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_HASCHANGED =
                New GridColumn("COLUMN_HASCHANGED",
                               ColumnType.Text, Nothing, Nothing,
                               PinnedColumnPosition.None, PermissionType.Editable,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ISDELETED =
                New GridColumn("COLUMN_ISDELETED",
                               ColumnType.Text, Nothing, Nothing,
                               PinnedColumnPosition.None, PermissionType.Editable,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORFLAG =
                New GridColumn("COLUMN_ERRORFLAG",
                               ColumnType.Text, Nothing, Nothing,
                               PinnedColumnPosition.None, PermissionType.Editable,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Unlike the other bookkeeping columns, this one gets a numeric value in the fourth
            ' position and is pinned to the left edge.
            Grid_Columns.COLUMN_ERRORBUTTON =
                New GridColumn("COLUMN_ERRORBUTTON",
                               ColumnType.Text, Nothing, 21,
                               PinnedColumnPosition.Left, PermissionType.Editable,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORTEXT =
                New GridColumn("COLUMN_ERRORTEXT",
                               ColumnType.Text, Nothing, Nothing,
                               PinnedColumnPosition.None, PermissionType.Editable,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The key and order columns are Numeric, keyed by DAL field constants, and are also
            ' given no caption string or security group. Their constant for this column is passed
            ' again to the Grid constructor.
            Grid_Columns.DebitCreditInvoiceLineTypeID =
                New GridColumn(DalFields.DEBITCREDITINVOICELINETYPEID,
                               ColumnType.Numeric, Nothing, Nothing,
                               PinnedColumnPosition.None, PermissionType.Editable,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.InvoiceTypeID =
                New GridColumn(DalFields.INVOICETYPEID,
                               ColumnType.Numeric, Nothing, Nothing,
                               PinnedColumnPosition.None, PermissionType.Editable,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.SortOrder =
                New GridColumn(DalFields.SORTORDER,
                               ColumnType.Numeric, Nothing, Nothing,
                               PinnedColumnPosition.None, PermissionType.Editable,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Display columns switch to Readable and the "Client Invoices" group and carry a
            ' header string. They also take a number in the eleventh position: 15 here, 50 for
            ' line type, 8 for nominal code and 4 for initials.
            Grid_Columns.InvoiceTypeName =
                New GridColumn(DalFields.INVOICETYPENAME,
                               ColumnType.Text, "Invoice Type", Nothing,
                               PinnedColumnPosition.None, PermissionType.Readable,
                               False, False, False, False, 15, Nothing, Nothing, "Client Invoices",
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.LineTypeName =
                New GridColumn(DalFields.LINETYPENAME,
                               ColumnType.Text, "Line Type", Nothing,
                               PinnedColumnPosition.None, PermissionType.Readable,
                               False, False, False, False, 50, Nothing, Nothing, "Client Invoices",
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The only Checkbox column. Like the date column, it is centred instead of left
            ' aligned and given a number in the fourth position.
            Grid_Columns.IsNCRRefReq =
                New GridColumn(DalFields.ISNCRREFREQ,
                               ColumnType.Checkbox, "NCR Ref Req?", 60,
                               PinnedColumnPosition.None, PermissionType.Readable,
                               False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices",
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.NominalCode =
                New GridColumn(DalFields.NOMINALCODE,
                               ColumnType.Text, "Nominal Code", Nothing,
                               PinnedColumnPosition.None, PermissionType.Readable,
                               False, False, False, False, 8, Nothing, Nothing, "Client Invoices",
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.LastUpdatedByUserInitals =
                New GridColumn(DalFields.LASTUPDATEDBYUSERINITALS,
                               ColumnType.Text, "Last Updated By", Nothing,
                               PinnedColumnPosition.None, PermissionType.Readable,
                               False, False, False, False, 4, Nothing, Nothing, "Client Invoices",
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' vbCrLf splits the header into two lines, "Last Updated" and "Date/Time". The same
            ' .NET pattern is passed twice: dd is a two-digit day, MMM the culture's abbreviated
            ' month name, yyyy the year and HH a 24-hour hour, so day 5 at 14:07 shows as 05 and
            ' 14:07 around the month abbreviation.
            Grid_Columns.LastUpdatedDateTime =
                New GridColumn(DalFields.LASTUPDATEDDATETIME,
                               ColumnType.Text, "Last Updated" & vbCrLf & "Date/Time", 140,
                               PinnedColumnPosition.None, PermissionType.Readable,
                               False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices",
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing,
                               "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)

            ' The edit and delete buttons are pinned right with Visible permission and the shared
            ' security group. Edit passes True for the first two booleans after the permission,
            ' while Delete passes False then True.
            Grid_Columns.EditDebitCreditInvoiceLineTypeButton =
                New GridColumn("GRID_EDITDEBITCREDITINVOICELINETYPEBUTTON",
                               ColumnType.Button, ">>", 29,
                               PinnedColumnPosition.Right, PermissionType.Visible,
                               True, True, False, False, Nothing, Nothing, Nothing, "Client Invoices",
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.DeleteButton =
                New GridColumn("GRID_DELETEBUTTON",
                               ColumnType.Button, "X", 22,
                               PinnedColumnPosition.Right, PermissionType.Visible,
                               False, True, False, False, Nothing, Nothing, Nothing, "Client Invoices",
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Its caption comes from a character code through Convert.ToChar and CStr instead of a
            ' literal. The sort buttons are the only pinned-right buttons with no security group,
            ' and they leave all four booleans False.
            Grid_Columns.COLUMN_SORTORDERUPBUTTON =
                New GridColumn("COLUMN_SORTORDERUPBUTTON",
                               ColumnType.Button, CStr(Convert.ToChar(&H245)), 21,
                               PinnedColumnPosition.Right, PermissionType.Visible,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_SORTORDERDOWNBUTTON =
                New GridColumn("COLUMN_SORTORDERDOWNBUTTON",
                               ColumnType.Button, "V", 21,
                               PinnedColumnPosition.Right, PermissionType.Visible,
                               False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                               ColumnSummaryType.None, Nothing, False, Nothing,
                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' All Grid_Columns properties are assigned above this line. If the Grid reads them
            ' through the structure type while it is being constructed, moving this line earlier
            ' would leave them Nothing. The third argument reuses the DAL constant of the
            ' DebitCreditInvoiceLineTypeID column, and the security group matches the other grid
            ' controls.
            Grid = New Grids.Grid("Grid",
                   GetType(Grid_Columns),
                   DalFields.DEBITCREDITINVOICELINETYPEID,
                   PermissionType.Visible, True, False, False, False, False, False,
                   "Client Invoices", False, Nothing, Nothing, Nothing, False, False)

            ' The strip holds only GridTab, and its second argument matches that tab's Name.
            Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), "Grid")
            ' The only use of the stored configuration, so it must be assigned before this point,
            ' as it is at the start of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

    End Class

End Namespace
