' Builds the controls and grid-column definitions for a failure-category list screen: header
' labels, a collapsible filter panel with a step-type combo box and a search box, Add and Export
' buttons, a single-tab strip and a grid. The constructor assigns every Shared property of
' Grid_Columns before it creates the Grid, which receives the structure's type rather than an
' instance, so column setup must come before grid construction. Data columns take their keys from
' the field-name constants of the data-access FailureCategory_List Fields class, while six
' bookkeeping columns use literal keys. The stored configuration is used only at the end of the
' constructor, to wire key handling onto the tab strip, and every built control is exposed through
' a public property.
Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Silos.FailureCategory_List

Namespace FailureCategory.List

    ''' <summary>
    ''' Because the column definitions live in Shared properties, each new instance overwrites them.
    ''' Every Fields instance, and any grid built from Grid_Columns, therefore sees the columns from
    ''' the most recent construction.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once from the constructor argument. In this class it is read only by the final
        ''' constructor statement, which converts it to WinForms.Base.Configuration for the tab
        ''' strip's key handlers.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Fields "

#End Region

#Region " Grid_Columns "
        ''' <summary>
        ''' The Grid constructor is given GetType of this structure, not an instance, so the column
        ''' set is held entirely in these Shared properties. To add a column, declare a property
        ''' here and assign it in the constructor before the Grid is created; otherwise it stays
        ''' Nothing.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' Bookkeeping columns. Each is built with a literal string key, ColumnType.Text and
            ''' PermissionType.Hidden, unlike the data columns below, which take their keys from
            ''' data-layer constants.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn


            ''' <summary>
            ''' Data columns. Their keys are the FailureCategory_List field constants, so renaming a
            ''' data-layer field changes the grid key as well.
            ''' </summary>
            Public Shared Property FailureCategoryID As GridColumn
            Public Shared Property ServiceItemTypeID As GridColumn
            Public Shared Property ServiceItemTypeName As GridColumn
            Public Shared Property FailureCategoryName As GridColumn
            Public Shared Property FailureCode As GridColumn
            Public Shared Property FailureCategoryDesc As GridColumn
            Public Shared Property FailureCategoryShortDesc As GridColumn

            ''' <summary>
            ''' The four flag columns are created as CheckBox columns. The last property is a Button
            ''' column with its own literal key and no data-layer field.
            ''' </summary>
            Public Shared Property IsInvoiceAsMajorRepair As GridColumn
            Public Shared Property IsInvoiceAsPaintRepairBoss As GridColumn
            Public Shared Property IsInvoiceAsPaintRepairCannister As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property EditFailureCategoryButton As GridColumn

        End Structure
#End Region

        ''' <summary>
        ''' The constructor order is header labels, filter-panel controls, permission settings, tab
        ''' and action buttons, filter inputs, grid columns, the Grid, and finally the tab strip.
        ''' The Grid must follow the column assignments, and the TabStrip must follow GridTab.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

#Region " Controls "

            Me.HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label() With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Failure Categories"
            }

            Me.HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label() With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

            ' The caption is built once, here, from the current user's DisplayName and UserRole
            ' joined by " - " (for example "Name - Role"), so a later change of user is not
            ' reflected. AutoSize is off, so the label keeps its assigned size and TopRight places
            ' the text in that area's top-right corner.
            Me.HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label() With {
                .Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = WinForms.Helpers.StyleHelper.GetFont(8.25!),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' The expanded and collapsed filter labels share the caption "Filters" and font size
            ' 14. They differ only in that the collapsed one uses vertical text orientation.
            Me.FilterPanelExpandedFilterLabel = New WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White
            }

            Me.FilterPanelCollapsedFilterLabel = New WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' The collapse ("<<") and expand (">>") buttons are a pair, and like the Filter and
            ' Clear buttons they are built with height 29.
            Me.FilterPanelCollapseButton = New WinForms.Controls.Buttons.Button() With {
                .Caption = "<<",
                .Height = 29
            }

            Me.FilterPanelExpandButton = New WinForms.Controls.Buttons.Button() With {
                .Caption = ">>",
                .Height = 29
            }

            Me.FilterPanelFilterButton = New WinForms.Controls.Buttons.Button() With {
                .Caption = "&Filter",
                .Height = 29
            }

            Me.FilterPanelClearButton = New WinForms.Controls.Buttons.Button() With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Starts with an empty caption, so it shows no text until code elsewhere sets one.
            ' Unlike the other labels, its font is bold at size 8.
            Me.Filter_ValidationLabel = New WinForms.Controls.Labels.Label() With {
                .Caption = "",
                .Font = WinForms.Helpers.StyleHelper.GetFont(fontSize:=8, isBold:=True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' The decorative filter labels, the filter inputs and their labels get
            ' DesignPermissionType No_Check. The tab, the action buttons and the grid columns
            ' instead carry the "Failure Categories" security group.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.No_Check
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.No_Check
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.No_Check


            ' The Name "Grid" is the same string passed as the second TabStrip argument at the end
            ' of the constructor. Changing one without the other breaks that match.
            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Failure Categories"}
            ' "Failure Categories" is repeated as the security group on this tab, both action
            ' buttons, every visible grid column, the edit button column and the Grid itself. Keep
            ' these strings identical when renaming.
            Me.GridTab.ControlPermissions.SecurityGroup = "Failure Categories"
            ' IsDataAction is True here but False on the Export button below. This is the only
            ' difference in how the two action buttons are flagged.
            Me.AddFailureCategoryButton = New WinForms.Controls.Buttons.Button() With {
                .Caption = "&Add Failure Category",
                .Name = "AddFailureCategory",
                .Height = 29,
                .IsDataAction = True
            }
            Me.AddFailureCategoryButton.ControlPermissions.SecurityGroup = "Failure Categories"
            Me.ExportReportButton = New WinForms.Controls.Buttons.Button() With {
                .Caption = "E&xport to Excel",
                .Name = "ExportReport",
                .Height = 29,
                .IsDataAction = False
            }
            Me.ExportReportButton.ControlPermissions.SecurityGroup = "Failure Categories"
            ' IsFilter marks this combo box as a filter input. No items are supplied here, so its
            ' list is left empty by this constructor.
            Me.ServiceItemTypeIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {
                .Name = "ServiceItemTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            Me.ServiceItemTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.No_Check


            ' The caption "Step Type:" matches the header of the ServiceItemTypeName grid column,
            ' which shows the values this combo box filters on.
            Me.ServiceItemTypeIDFilterComboBox_Label = New WinForms.Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Step Type:"
            }
            Me.ServiceItemTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.No_Check
            ' Free-text search input, flagged as a filter like the combo box and given the same
            ' height of 23.
            Me.DBSearchTextFilterTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                .Name = "DBSearchTextFilterTextBox",
                .IsFilter = True,
                .Height = 23
            }
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.No_Check


            Me.DBSearchTextFilterTextBox_Label = New WinForms.Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Search:"
            }
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.No_Check


            ' The six bookkeeping columns share an identical argument list apart from their keys.
            ' Only COLUMN_ERRORBUTTON differs, in its fourth argument and its pinned position.
            Fields.Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing,
                                                                Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing,
                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing,
                                                                  Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                  False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                  ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                  Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing,
                                                                  Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                  False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                  ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                  Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error-button column is the only bookkeeping column with a fourth argument (21)
            ' and left pinning. It still uses PermissionType.Hidden.
            Fields.Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21,
                                                                    Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden,
                                                                    False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing,
                                                                  Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                  False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                  ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                  Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Built with ColumnType.Number and hidden. The same FAILURECATEGORYID constant is
            ' passed to the Grid as its third argument, so this field links the grid to its key
            ' column.
            Fields.Grid_Columns.FailureCategoryID = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYID, ColumnType.Number, Nothing, Nothing,
                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden numeric column carrying the step-type ID. Only its name column below is
            ' visible.
            Fields.Grid_Columns.ServiceItemTypeID = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.SERVICEITEMTYPEID, ColumnType.Number, Nothing, Nothing,
                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' First visible data column, set to View_Only. Its eleventh argument (25) differs from
            ' the 50, 50 and 103 used by the next visible text columns, while the checkbox columns
            ' leave that argument as Nothing.
            Fields.Grid_Columns.ServiceItemTypeName = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.SERVICEITEMTYPENAME, ColumnType.Text, "Step Type", Nothing,
                                                                     Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View_Only,
                                                                     False, False, False, False, 25, Nothing, Nothing, "Failure Categories",
                                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.FailureCategoryName = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYNAME, ColumnType.Text, "Failure Category Name", Nothing,
                                                                     Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View_Only,
                                                                     False, False, False, False, 50, Nothing, Nothing, "Failure Categories",
                                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.FailureCode = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.FAILURECODE, ColumnType.Text, "Failure Code", Nothing,
                                                             Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View_Only,
                                                             False, False, False, False, 50, Nothing, Nothing, "Failure Categories",
                                                             ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                             Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The full description is hidden. The header "Failure Category Desc" belongs to the
            ' short-description column below, not to this one.
            Fields.Grid_Columns.FailureCategoryDesc = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYDESC, ColumnType.Text, Nothing, Nothing,
                                                                     Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.FailureCategoryShortDesc = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYSHORTDESC, ColumnType.Text, "Failure Category Desc", Nothing,
                                                                          Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View_Only,
                                                                          False, False, False, False, 103, Nothing, Nothing, "Failure Categories",
                                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The vbCrLf splits the header into two lines, for example "Invoice As" over "Major
            ' Repair?". All four checkbox columns use the fourth argument 60 and centred
            ' alignment, while the text columns are left-aligned.
            Fields.Grid_Columns.IsInvoiceAsMajorRepair = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.ISINVOICEASMAJORREPAIR, ColumnType.CheckBox, "Invoice As" & vbCrLf & "Major Repair?", 60,
                                                                        Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View_Only,
                                                                        False, False, False, False, Nothing, Nothing, Nothing, "Failure Categories",
                                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
                                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.IsInvoiceAsPaintRepairBoss = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.ISINVOICEASPAINTREPAIRBOSS, ColumnType.CheckBox, "Invoice As" & vbCrLf & "Paint Repair (Boss)?", 60,
                                                                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View_Only,
                                                                            False, False, False, False, Nothing, Nothing, Nothing, "Failure Categories",
                                                                            ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
                                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Fields.Grid_Columns.IsInvoiceAsPaintRepairCannister = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.ISINVOICEASPAINTREPAIRCANNISTER, ColumnType.CheckBox, "Invoice As" & vbCrLf & "Paint Repair (Cannister)?", 60,
                                                                                 Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View_Only,
                                                                                 False, False, False, False, Nothing, Nothing, Nothing, "Failure Categories",
                                                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
                                                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Uses the same settings as the three invoice checkbox columns, with a single-line
            ' header.
            Fields.Grid_Columns.IsActive = New GridColumn(GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60,
                                                          Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View_Only,
                                                          False, False, False, False, Nothing, Nothing, Nothing, "Failure Categories",
                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
                                                          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The key is a literal rather than a data-layer constant. This is the only column
            ' pinned right, the only one of type Button, the only one with
            ' PermissionType.No_Check, and the only one whose seventh argument is True.
            Fields.Grid_Columns.EditFailureCategoryButton = New GridColumn("GRID_EDITFAILURECATEGORYBUTTON", ColumnType.Button, ">>", 29,
                                                                           Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.No_Check,
                                                                           True, False, False, False, Nothing, Nothing, Nothing, "Failure Categories",
                                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' Built last among the controls so that every Grid_Columns property already holds its
            ' new GridColumn. It receives the structure type, the FAILURECATEGORYID key constant,
            ' No_Check permission and the shared "Failure Categories" security group; the ninth
            ' argument is the only True among its flags.
            Me.Grid = New WinForms.Controls.Grids.Grid("Grid",
                                                       GetType(Fields.Grid_Columns),
                                                       GALROREN.Common.DAL.Silos.FailureCategory_List.Fields.FAILURECATEGORYID,
                                                       PermissionType.No_Check,
                                                       False,
                                                       False,
                                                       False,
                                                       False,
                                                       True,
                                                       False,
                                                       "Failure Categories",
                                                       False,
                                                       Nothing,
                                                       Nothing,
                                                       Nothing,
                                                       False,
                                                       False)

#End Region

            ' The strip holds a single tab, and "Grid" names the tab it refers to; this must equal
            ' GridTab.Name.
            Me.Tabs = New WinForms.Layout.Tabs.TabStrip(
                                      New List(Of Tab)({GridTab}), "Grid")
            ' CType raises InvalidCastException if _cfg cannot be converted to
            ' WinForms.Base.Configuration, so a configuration of an unconvertible type fails here,
            ' at the end of construction.
            Me.Tabs.UseCustomKeyHandlers(CType(_cfg, WinForms.Base.Configuration))
        End Sub

#Region " Props "


        ''' <summary>
        ''' Every control property is assigned in the constructor, and all have public setters.
        ''' Replacing one afterwards discards the caption, permission and security settings applied
        ''' above.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label
        Public Property FilterPanelClearButton As WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As WinForms.Controls.Buttons.Button
        Public Property Filter_ValidationLabel As WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Nullable, with its value set by the property initializer rather than in the constructor
        ''' body. Setting it to Nothing is allowed by the type.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4357
        ''' <summary>
        ''' Holds the strip built from GridTab. Its key handlers are attached once, during
        ''' construction.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property AddFailureCategoryButton As WinForms.Controls.Buttons.Button
        Public Property ExportReportButton As WinForms.Controls.Buttons.Button
        Public Property ServiceItemTypeIDFilterComboBox As WinForms.Controls.ComboBoxes.ComboBox
        Public Property ServiceItemTypeIDFilterComboBox_Label As WinForms.Controls.Labels.Label
        Public Property DBSearchTextFilterTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The Grid is built from the Shared Grid_Columns definitions. Another Fields instance
        ''' constructed later reassigns those properties while this Grid keeps the object it was
        ''' given.
        ''' </summary>
        Public Property Grid As Grid

#End Region

    End Class

End Namespace
