' Creates the controls of the undo-dispatch-approval screen in one constructor and exposes each as
' a public property for other code to use. The constructor stores the configuration first. It then
' creates the header labels, the filter panel with its label-and-control pairs, the tab and the
' action buttons, then the grid columns, the grid and finally the tab strip. Grid columns live in
' shared properties of a nested structure that the grid receives only by type, and they are filled
' before the grid is built. Those shared columns are common to all instances, while the nullable
' properties hold screen state this class leaves unset.
Imports GALROREN.Common.DAL.Constants.Enums

Namespace SalesOrderLine_UndoDispatchApproval.Details
    ''' <summary>
    ''' Holds the screen's controls as public properties under the IFields contract; nothing in this
    ''' class positions a control or attaches an event handler. Once the constructor returns, every
    ''' control property has been assigned. The nullable state properties further down are the
    ''' exception, since the constructor never touches them.
    ''' </summary>
    Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields
        ''' <summary>
        ''' Kept from the constructor argument and read only once in this class, when the tab strip
        ''' is given its custom key handlers at the end of the constructor. Because it is ReadOnly,
        ''' it can be set only during construction, so the tab strip and this field refer to the
        ''' same configuration object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The three header labels get white or yellow text. The title carries a fixed caption, the
        ''' subtitle starts empty, and the user-info label captures the current user at the moment
        ''' the instance is built.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The expanded and collapsed filter labels share the caption "Filters", and the collapsed
        ''' one is drawn vertically. The collapse and expand buttons carry "&lt;&lt;" and
        ''' "&gt;&gt;". Nothing in this class shows or hides either label or either button.
        ''' </summary>
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Starts with a blank caption, so it displays nothing until code assigns a message. It is
        ''' the only label whose GetFont call passes True as the second argument.
        ''' </summary>
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Set by a property initialiser. In Visual Basic that runs before the statements of the
        ''' constructor body, so the value is already in place when the constructor starts. As a
        ''' public Integer?, any code holding the instance can later replace it, including with
        ''' Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5554
        ''' <summary>
        ''' Built last in the constructor, after the single tab it contains. The TabStrip
        ''' constructor takes the list of tabs, so that tab must already exist when the list is
        ''' formed.
        ''' </summary>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Public Property SalesOrderLine_UndoDispatchApprovalTab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' Save is flagged as a data action and sits in the same security group as the tab; Cancel
        ''' has neither a data-action flag nor a security group. These two are the only buttons in
        ''' this class that set DefaultTabStop, both to False.
        ''' </summary>
        Public Property SalesOrderLine_UndoDispatchApprovalSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property SalesOrderLine_UndoDispatchApprovalCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' These four action buttons each get an explicit Name. The two import buttons are data
        ''' actions and share the undo-import security group. The dispatch-order button and the
        ''' undo-all button are not data actions. Undo-all is 23 high, against 29 for the other
        ''' three.
        ''' </summary>
        Public Property EditDispatchOrderButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property EditExcelImport_UndoDispatchApprovalButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property EditUndoDispatchApprovalImportButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Each filter control is followed by its _Label property, and the constructor builds them
        ''' in that same order. In every pair, control and label receive the same design permission.
        ''' Adding a filter therefore means adding both properties and both permission lines.
        ''' </summary>
        Public Property ConsignmentClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetModelIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property AssetModelIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The only control that may receive an app-instance permission besides its design
        ''' permission; the conditional line in the constructor decides whether it does.
        ''' </summary>
        Public Property HandlingUnitStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property HandlingUnitStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property StockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property StockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The sales-order filter is a text box paired with a separate Integer? value and a
        ''' "&gt;&gt;" button, unlike the other filters, which are a single control plus a label.
        ''' The constructor sets no link between the text and SalesOrderID. They are independent
        ''' properties and can disagree unless the code that assigns one also updates the other.
        ''' </summary>
        Public Property SalesOrderIDFilterSelector As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SalesOrderID As Integer?
        ''' <summary>
        ''' Created with only a caption: no Name, Height, IsFilter flag or permission, so it keeps
        ''' whatever defaults the button type has.
        ''' </summary>
        Public Property SalesOrderIDFilterSelector_Button As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property SalesOrderIDFilterSelector_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DispatchApprovedByUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DispatchApprovedByUIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The date filter is a DatePicker, while its matching hidden grid column,
        ''' DispatchApprovedDate, is declared with ColumnType.Text.
        ''' </summary>
        Public Property DispatchApprovedDateFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property DispatchApprovedDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ManufacturerIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ManufacturerIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CriticalFailureCategoryIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property CriticalFailureCategoryIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property RepatAssetDecisionIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property RepatAssetDecisionIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property AssetSerialNoFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property AssetSerialNoFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Two independent check boxes stand for one storage attribute, so the panel can hold four
        ''' combinations: only in storage, only not in storage, both ticked, or neither. This class
        ''' gives them no meaning beyond their captions.
        ''' </summary>
        Public Property IsInStorageFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsInStorageFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsNotInStorageFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsNotInStorageFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' These hold screen state rather than controls. Every one of them starts as Nothing and
        ''' the constructor assigns none, so Nothing means "not set" until other code supplies a
        ''' value. This ConsignmentClientID is an Integer?, distinct from the ConsignmentClientID
        ''' GridColumn in the nested structure.
        ''' </summary>
        Public Property ConsignmentClientID As Integer? = Nothing
        Public Property DispatchOrderID As Integer? = Nothing
        ''' <summary>
        ''' Each Boolean? has three states: Nothing, True and False. The two import flags are
        ''' separate properties, so nothing here stops both being True at once, and code reading
        ''' them has to handle Nothing as well as each value.
        ''' </summary>
        Public Property HasNoUndoDispatchApprovalImport As Boolean? = Nothing
        Public Property HasUndoDispatchApprovalImport As Boolean? = Nothing
        Public Property IsComplete As Boolean? = Nothing
        Public Property IsMixedRepatStockCage As Boolean? = Nothing
        Public Property IsSingle As Boolean? = Nothing
        ''' <summary>
        ''' The subtitle label is created without a caption, and nothing in this class copies
        ''' SubtitleText into it.
        ''' </summary>
        Public Property SubtitleText As String = Nothing
        ''' <summary>
        ''' Assigned near the end of the constructor, after all column properties are filled. Code
        ''' placed earlier in the constructor that reads it would get Nothing.
        ''' </summary>
        Public Property SalesOrderLine_UndoDispatchApprovalGrid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Precondition: WFSV.CurrentUser must be set before an instance is built, because its
        ''' DisplayName and UserRole are read here; if it were Nothing, the member access would
        ''' throw a NullReferenceException. Each construction also reassigns every shared column
        ''' property. Building a second instance of this class therefore replaces the objects those
        ''' structure properties return.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' Stored before anything else, even though only the UseCustomKeyHandlers call at the
            ' very end reads it. Keeping it first means any step added to the constructor can rely
            ' on _cfg already being set.
            _cfg = configuration

            ' The title and the tab further down both use the caption "Undo Dispatch Approval".
            ' They are separate string literals, so changing one leaves the other as it was.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Undo Dispatch Approval"
            }

            ' Yellow, where the other header labels are white, and created with no caption. It is
            ' the only header label whose text has to be supplied after construction.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is built once by joining the current user's display name and role with "
            ' - ", so display name D and role R give "D - R". It is a string made at construction,
            ' so a later change of current user does not alter this label. AutoSize is off, so the
            ' label keeps its assigned size and the text sits top-right within it.
            HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                                         .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                                         .AutoSize = False,
                                         .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
                                         .ForeColor = Color.White,
                                         .TextAlignment = ContentAlignment.TopRight
                                        }

            ' Both filter-panel labels pass the same font size argument, 14, as the title. The
            ' collapsed label differs from the expanded one only by its vertical text orientation.
            FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                                             .Caption = "Filters",
                                             .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                             .ForeColor = Color.White
                                             }

            FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                                             .Caption = "Filters",
                                             .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                             .ForeColor = Color.White,
                                             .TextOrientation = Orientation.Vertical
                                             }

            ' The collapse and expand buttons, like Filter and Clear, are 29 high. None of these
            ' four gets a Name, a permission or a security group.
            FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                                            .Caption = "<<",
                                            .Height = 29
                                        }

            FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                                            .Caption = ">>",
                                            .Height = 29
                                        }

            ' By the WinForms convention, an ampersand in a caption marks the next letter as the
            ' access key, so "&Filter" uses F and "C&lear" uses L. The other button captions pick
            ' distinct letters too: C, S, A, N, D and V. A new caption should avoid reusing one of
            ' them.
            FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                                            .Caption = "&Filter",
                                            .Height = 29
                                        }

            FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                                            .Caption = "C&lear",
                                            .Height = 29
                                        }

            ' Color.FromArgb with three arguments takes red, green and blue and makes the colour
            ' fully opaque. So (255, 247, 91) is full red, nearly full green and low blue, a pale
            ' yellow set against the white of the other filter-panel labels.
            Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                                                 .Caption = "",
                                                 .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
                                                 .ForeColor = Color.FromArgb(255, 247, 91)
                                                 }

            ' Of the filter panel's own controls, only these two captions and the validation label
            ' receive a design permission; the four panel buttons get none.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            ' The tab's Name is the same string the TabStrip receives at the end of the
            ' constructor, so a rename has to change both literals.
            SalesOrderLine_UndoDispatchApprovalTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {
                                                .Name = "SalesOrderLine_UndoDispatchApproval",
                                                .Caption = "Undo Dispatch Approval"
                                                }
            ' "Dispatch Approval" is the security group shared by the tab, the Save and undo-all
            ' buttons, the grid and every visible data column. Renaming it here alone would leave
            ' this screen's controls in different groups.
            SalesOrderLine_UndoDispatchApprovalTab.ControlPermissions.SecurityGroup = "Dispatch Approval"

            SalesOrderLine_UndoDispatchApprovalCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            SalesOrderLine_UndoDispatchApprovalSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            SalesOrderLine_UndoDispatchApprovalSaveButton.ControlPermissions.SecurityGroup = "Dispatch Approval"

            ' The only action button whose security group is neither the approval group nor the
            ' undo-import group.
            EditDispatchOrderButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Disp&atch Order Details >>", .Name = "EditDispatchOrder", .Height = 29, .IsDataAction = False}
            EditDispatchOrderButton.ControlPermissions.SecurityGroup = "Dispatch Order Detail"

            ' Both import buttons use the "Dispatch Approval Import Undo" group and are data
            ' actions. The pending-import button's caption ends with ">>", like the dispatch-order
            ' button's.
            EditExcelImport_UndoDispatchApprovalButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Import U&ndo Dispatch Approval File", .Name = "EditExcelImport_UndoDispatchApproval", .Height = 29, .IsDataAction = True}
            EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.SecurityGroup = "Dispatch Approval Import Undo"

            EditUndoDispatchApprovalImportButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Pen&ding Undo Dispatch Approval Import >>", .Name = "EditUndoDispatchApprovalImport", .Height = 29, .IsDataAction = True}
            EditUndoDispatchApprovalImportButton.ControlPermissions.SecurityGroup = "Dispatch Approval Import Undo"

            ' Height 23 matches the filter controls; every other explicit button height in this
            ' class is 29. It shares the approval group with Save and the tab, but it is not a
            ' data action.
            SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Undo Dispatch Appro&val (All)", .Name = "UndoApproveAllForDispatch", .Height = 23, .IsDataAction = False}
            SalesOrderLine_UndoDispatchApproval_UndoApproveAllForDispatchButton.ControlPermissions.SecurityGroup = "Dispatch Approval"

            ' The same pattern repeats for each criterion. The control's Name equals its property
            ' name, IsFilter is True and Height is 23. Its label has IsFilterLabel True, white
            ' text and a caption ending in a colon, and both get the Admin design permission. The
            ' sales-order pair and its button are the exceptions further down.
            ConsignmentClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            ConsignmentClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
            ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            AssetTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            AssetTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            AssetModelIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            AssetModelIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
            AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            LocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            LocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            ' Created and given its Admin design permission before the conditional line below, so
            ' the app-instance permission, when it applies, is added to a control that is already
            ' configured.
            HandlingUnitStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "HandlingUnitStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
            HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            ' This is a single-line If, so the UserInput app-instance permission goes only on the
            ' text box, and only when the app instance is QualaNex. Its label gets no app-instance
            ' setting, and in other instances the text box keeps only its design permission.
            If GALROREN.Common.Helpers.APSV.AppInstance = DBAppInstance.QualaNex Then HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.AppInstancePermissionType = RalnoRo.WinForms.Security.PermissionType.UserInput
            HandlingUnitStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Handling Unit:"}
            HandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            ' The caption "Stock Item Ref:" uses the same wording as the visible grid header for
            ' StockLocationFullName. The grid column holding StockLocationName itself is hidden.
            StockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
            StockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            StockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Item Ref:"}
            StockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            ' The only filter pair given UserInput rather than Admin as its design permission, for
            ' both the text box and its label. The companion button gets no permission at all.
            SalesOrderIDFilterSelector = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
            SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.UserInput
            SalesOrderIDFilterSelector_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
            SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.UserInput

            SalesOrderIDFilterSelector_Button = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>"}

            ' The approved-by filter is a combo box. Its matching grid column,
            ' DispatchApprovedByUID, is numeric and hidden, while the visible column next to the
            ' status shows initials.
            DispatchApprovedByUIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "DispatchApprovedByUIDFilterComboBox", .IsFilter = True, .Height = 23}
            DispatchApprovedByUIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            DispatchApprovedByUIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Dispatch Approved By:"}
            DispatchApprovedByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            ' The format "dd/MM/yyyy" puts the day first, so the fifth day of the third month
            ' displays as 05/03 followed by the four-digit year. Both bound strings have 01 in the
            ' day and month positions, so they read the same whichever of the two comes first.
            DispatchApprovedDateFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "DispatchApprovedDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            DispatchApprovedDateFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            DispatchApprovedDateFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Dispatch Approved Date:"}
            DispatchApprovedDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            ManufacturerIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}
            ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            ManufacturerIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Manufacturer:"}
            ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            CriticalFailureCategoryIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CriticalFailureCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
            CriticalFailureCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            CriticalFailureCategoryIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Critical Failure Category:"}
            CriticalFailureCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            RepatAssetDecisionIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "RepatAssetDecisionIDFilterComboBox", .IsFilter = True, .Height = 23}
            RepatAssetDecisionIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            RepatAssetDecisionIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Repat Decision:"}
            RepatAssetDecisionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            AssetSerialNoFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
            AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            AssetSerialNoFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
            AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            ' The in-storage pair mirrors the two hidden CheckBox grid columns, IsInStorage and
            ' IsNotInStorage, defined further down.
            IsInStorageFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsInStorageFilterCheckBox", .IsFilter = True, .Height = 23}
            IsInStorageFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin
            IsInStorageFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "In Storage?:"}
            IsInStorageFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            IsNotInStorageFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsNotInStorageFilterCheckBox", .IsFilter = True, .Height = 23}
            IsNotInStorageFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            IsNotInStorageFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Not In Storage?:"}
            IsNotInStorageFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Admin

            ' Column objects are written to shared properties of the nested structure, not to
            ' instance properties, so one set exists for the whole program rather than one per
            ' screen. Every column from here down to Undo passes PermissionType.Hidden. The six
            ' COLUMN_ entries use literal names; the rest take theirs from the list's Fields
            ' constants.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error-button column is the only hidden column pinned Left and the only one with
            ' 21 in the fourth argument. Every other hidden column leaves that argument Nothing
            ' and is unpinned.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Data columns take their names from the
            ' SalesOrderLine_UndoDispatchApprovalList.Fields constants rather than literal
            ' strings, so they follow whatever names that list defines. Referring to a constant
            ' the list lacks fails at compile time rather than at run time.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.AssetID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.ASSETID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.AssetModelID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.ASSETMODELID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.AssetTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.ASSETTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.ConsignmentClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.CONSIGNMENTCLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.CriticalFailureCategoryID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.CRITICALFAILURECATEGORYID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.DispatchApprovedByUID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.DISPATCHAPPROVEDBYUID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.DispatchApprovedDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.DISPATCHAPPROVEDDATE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.DispatchOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.DISPATCHORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsInStorage, IsNotInStorage and Undo are the hidden columns typed as CheckBox. Among
            ' the other hidden data columns, all are Number except DispatchApprovedDate and
            ' StockLocationName, which are Text.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.IsInStorage = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.ISINSTORAGE, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.IsNotInStorage = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.ISNOTINSTORAGE, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.LocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.LOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.ManufacturerID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.MANUFACTURERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.RepatAssetDecisionID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.REPATASSETDECISIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.SalesOrderID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.SALESORDERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same SALESORDERLINEID constant is also the third argument of the Grid
            ' constructor. This field therefore appears both as a hidden column and as a
            ' grid-level setting, and both places use one constant.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.SalesOrderLineID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.SALESORDERLINEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.StockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.STOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.Undo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.UNDO, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the first visible column. Columns from here through the second separator are
            ' pinned Left, so in the Telerik grid they stay in place while unpinned columns scroll
            ' horizontally. vbCrLf splits the header, putting "Consignment" above "Client".
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.ConsignmentClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.CONSIGNMENTCLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Separator columns pass their own literal names, matching the structure property
            ' names, with ColumnType.Separator and 5 in the fourth argument. Their numeric
            ' suffixes are part of the name and are not referenced anywhere else in this class.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.PostSeparator134295 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator134295", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.AssetTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.ASSETTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.AssetModelName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.ASSETMODELNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.AssetSerialNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.ASSETSERIALNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.LocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.LOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits this header into "Handling" on the first line and "Unit" on the
            ' second. Headers without it, such as "Model", stay on one line.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.HandlingUnitStockLocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.HANDLINGUNITSTOCKLOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Handling" & vbCrLf & "Unit", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 75, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.StockLocationFullName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.STOCKLOCATIONFULLNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Stock Item" & vbCrLf & "Ref & Layer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 152, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.PostSeparator127490 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator127490", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here the columns are unpinned, with PinnedColumnPosition.None. They sit between
            ' the left-pinned block and the right-pinned block and scroll horizontally.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.DispatchApprovedStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.DISPATCHAPPROVEDSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Dispatch" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 25, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.DispatchApprovedUserInitials = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.DISPATCHAPPROVEDUSERINITIALS, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Dispatch" & vbCrLf & "Approved By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 4, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two identical format strings give a two-digit day, the abbreviated month name, a
            ' four-digit year and 24-hour time. A value at half past two in the afternoon on the
            ' fifth of a month renders as 05, the month abbreviation, the year, then 14:30. The
            ' column is centred and has 140 in the fourth argument.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.DispatchApprovedDateTime = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.DISPATCHAPPROVEDDATETIME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Dispatch Approved" & vbCrLf & "Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.PostSeparator124120 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator124120", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.CriticalFailureCategoryName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.CRITICALFAILURECATEGORYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Critical" & vbCrLf & "Failure Category", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.RepatAssetDecisionName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.REPATASSETDECISIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Repat" & vbCrLf & "Decision", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 35, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Numeric and right-aligned. The custom format, a run of # ending in 0, prints an
            ' integer with no group separators and at least one digit, so 0 shows as "0" and 1234
            ' as "1234". "d0" is the standard integer format with no minimum padding, which also
            ' gives "1234".
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.SalesOrderNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.SALESORDERNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Consignment" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.ManufacturerName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.MANUFACTURERNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, 50, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The last three columns are pinned Right, so they stay at the grid's right edge. This
            ' separator is the only one named with Pre rather than Post, and it leads that block.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.PreSeparator124055 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator124055", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.UserInput, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column in this class whose summary type is something other than None.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.IsSelected = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.ISSELECTED, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, "Selected?", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, "Dispatch Approval", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Count, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Two menu items for the dropdown column, each named with the grid's name in upper
            ' case plus a button suffix. Their fourth argument, "GridDropdownButton", equals the
            ' dropdown column's name two lines below, so renaming that column means changing these
            ' strings too.
            Dim editAssetMenuItem As New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("SALESORDERLINE_UNDODISPATCHAPPROVALGRID_EDITASSETBUTTON", "Asset >>", Nothing, "GridDropdownButton", "Assets", False, False, RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing)
            Dim editSalesOrderMenuItem As New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("SALESORDERLINE_UNDODISPATCHAPPROVALGRID_EDITSALESORDERBUTTON", "Consignment Order >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing)
            ' The menu list holds the asset item first and the consignment-order item second. This
            ' column is the only one in the "Universal Full Access" group; every other column is
            ' in the approval group or has no group.
            SalesOrderLine_UndoDispatchApprovalGrid_Columns.GridDropdownButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GridDropdownButton", RalnoRo.WinForms.Controls.Grids.ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem) From {editAssetMenuItem, editSalesOrderMenuItem}, Nothing, Nothing, Nothing)

            ' Created only after every column property above is assigned. The Grid receives the
            ' column structure as a Type, not as values, and at any earlier point in the
            ' constructor each shared property would still be Nothing. The grid itself uses Admin
            ' permission and the approval group.
            SalesOrderLine_UndoDispatchApprovalGrid = New RalnoRo.WinForms.Controls.Grids.Grid("SalesOrderLine_UndoDispatchApprovalGrid", GetType(SalesOrderLine_UndoDispatchApprovalGrid_Columns), GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.Fields.SALESORDERLINEID, RalnoRo.WinForms.Security.PermissionType.Admin, False, False, True, False, False, False, "Dispatch Approval", False, Nothing, Nothing, Nothing, False, False)

            ' The strip wraps a one-element list holding the single tab, and its name string
            ' repeats the tab's Name. Adding a tab means constructing it above and adding it to
            ' this list.
            Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({
                                                                        SalesOrderLine_UndoDispatchApprovalTab
                                                                        }), "SalesOrderLine_UndoDispatchApproval")

            ' Called once Tabs exists, with the configuration saved at the start of the
            ' constructor. Calling it before the TabStrip is created would be a call on Nothing.
            Tabs.UseCustomKeyHandlers(_cfg)


        End Sub

        ''' <summary>
        ''' Friend and nested, so only code in the same assembly can use it. It has only Shared
        ''' properties and is never instantiated here: the constructor assigns the properties
        ''' through the type name, and the Grid is handed the type itself via GetType. The property
        ''' order matches the order of assignment in the constructor, from the hidden columns
        ''' through the separators to the dropdown column.
        ''' </summary>
        Friend Structure SalesOrderLine_UndoDispatchApprovalGrid_Columns
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetModelID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ConsignmentClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CriticalFailureCategoryID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchApprovedByUID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchApprovedDate As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsInStorage As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsNotInStorage As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ManufacturerID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property RepatAssetDecisionID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderLineID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property Undo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PostSeparator134295 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property HandlingUnitStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockLocationFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PostSeparator127490 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchApprovedStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchApprovedUserInitials As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchApprovedDateTime As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PostSeparator124120 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CriticalFailureCategoryName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property RepatAssetDecisionName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderNo As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ManufacturerName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PreSeparator124055 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsSelected As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

    End Class
End Namespace
