' Builds and holds the controls, tabs, grid column definitions and nullable view-state values for
' a transfer list details screen, and implements IFields. The constructor works in a fixed order.
' It creates the header labels and tabs first. Next come the action buttons, then the detail text
' boxes and combo boxes, each tagged with a security group and, for data controls, a read or write
' design permission. It then fills the Shared column properties of two nested structures before
' handing each structure's type to a grid, and it builds the tab strip last. The column
' definitions are Shared, so they are state common to every instance rather than owned by one
' screen.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ToolTips
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.PickLists
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace PickList.Details


    ''' <summary>
    ''' One instance owns its labels, buttons, text boxes, combo boxes, tabs and grids, but the grid
    ''' columns live in Shared properties of the nested structures, so each new Fields overwrites
    ''' the column objects that every earlier instance's grids see through the same structure types.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Used once, at the end of the constructor, where the tab strip takes its custom key
        ''' handlers from it; the constructor stores it before anything else so it is set by then.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The order of steps matters. The tab objects must exist before the TabStrip is built from
        ''' them at the end. Every PickListItemGrid_Columns property a dropdown menu item refers to
        ''' must be assigned before the dropdown column is built, and each structure's columns must
        ''' be complete before its grid is created.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title caption is fixed, white at size 14, while the subtitle below gets a
            ' size-12 yellow font but no caption, so it stays empty unless something sets its
            ' Caption later.
            Me.HeaderPanelTitleLabel =
                New Labels.Label With {
                    .Font = StyleHelper.GetFont(14),
                    .ForeColor = Drawing.Color.White,
                    .Caption = "Transfer List Details"
                }
            ' SubtitleText is a separate property; nothing in this class copies it into this
            ' label.
            Me.HeaderPanelSubTitleLabel =
                New Labels.Label With {
                    .Font = StyleHelper.GetFont(12),
                    .ForeColor = Drawing.Color.Yellow
                }
            ' The caption is the current user's display name and role joined by " - ", read once
            ' here, so a current user must be available when the screen is built and later changes
            ' to it are not reflected. With AutoSize off the label keeps the size the layout gives
            ' it and the text sits top-right inside it.
            Me.HeaderPanelUserInfoLabel =
            New Labels.Label With {
                    .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                    .AutoSize = False,
                    .Font = StyleHelper.GetFont(8.25),
                    .ForeColor = Drawing.Color.White,
                    .TextAlignment = ContentAlignment.TopRight
                }

            '========================================
            ' Tabs
            '

            Me.MainTab = New Tabs.Tab With {
                .Name = "Main",
                .Caption = "Main Details"
            }
            ' All three tabs use the "Transfer Lists" security group, the same group most controls
            ' on the screen use.
            Me.MainTab.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Unlike the save button, this one gets no security group and no IsDataAction flag;
            ' both main buttons are 29 high with DefaultTabStop off.
            Me.MainCancelButton = New Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' The save button gets no Name, unlike every other button built here, and is the only
            ' main-panel button marked as a data action.
            Me.MainSaveButton = New Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Save shares the tabs' "Transfer Lists" group, while MainCancelButton is left with no
            ' group at all.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Transfer Lists"


            ' Tab names are plain strings; "Main" on MainTab is matched by the "Main" passed to
            ' the TabStrip at the end of the constructor, so renaming one means renaming the
            ' other.
            Me.PickListItemTab = New Tabs.Tab With {
                .Name = "PickListItem",
                .Caption = "Transfer Items"
            }
            Me.PickListItemTab.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' The third tab shows the movement grid built near the end of the constructor.
            Me.StockLocationMovementTab = New Tabs.Tab With {
                .Name = "StockLocationMovement",
                .Caption = "Item Movements"
            }
            Me.StockLocationMovementTab.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' This cancel button is separate from MainCancelButton: it has its own Name
            ' "PickList_Cancel", no ampersand in its caption, and is marked as a data action.
            Me.PickList_CancelButton = New Buttons.Button With {
                .Caption = "Cancel",
                .Name = "PickList_Cancel",
                .Height = 29,
                .IsDataAction = True
            }
            ' Cancel, Abort and Confirm all sit in "Transfer Lists", so one grant of that group
            ' enables the three of them.
            Me.PickList_CancelButton.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Abort follows the same pattern as Cancel: caption without an ampersand, height 29,
            ' data action on.
            Me.PickList_AbortButton = New Buttons.Button With {
                .Caption = "Abort",
                .Name = "PickList_Abort",
                .Height = 29,
                .IsDataAction = True
            }
            Me.PickList_AbortButton.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Confirm is also built with the same height, flag and group as Cancel and Abort.
            Me.PickList_ConfirmButton = New Buttons.Button With {
                .Caption = "Confirm",
                .Name = "PickList_Confirm",
                .Height = 29,
                .IsDataAction = True
            }
            Me.PickList_ConfirmButton.ControlPermissions.SecurityGroup = "Transfer Lists"

            'Client request RMS 779
            Me.PickList_CompleteButton = New Buttons.Button With {
                .Caption = "Complete",
                .Name = "PickList_Complete",
                .Height = 29,
                .IsDataAction = True
            }
            ' Complete is the one status button in its own security group, "Transfer List
            ' Complete", so it can be granted or withheld apart from the other transfer list
            ' actions.
            Me.PickList_CompleteButton.ControlPermissions.SecurityGroup = "Transfer List Complete"

            ' Print Label is not a data action, unlike the four status buttons above it; its
            ' ampersand puts the mnemonic on P.
            Me.PrintLabelButton = New Buttons.Button With {
                .Caption = "&Print Label",
                .Name = "PrintLabel",
                .Height = 29,
                .IsDataAction = False
            }
            ' Print Label otherwise sits in the same "Transfer Lists" group as the status buttons.
            Me.PrintLabelButton.ControlPermissions.SecurityGroup = "Transfer Lists"

            '===========================================
            ' PickListItem
            '
            Me.PickListItem_AddPickListItemButton = New Buttons.Button With {
                .Caption = "&Add Transfer Item",
                .Name = "AddPickListItem",
                .Height = 23,
                .IsDataAction = True
            }
            ' The item-tab buttons are 23 high rather than the 29 used for the main-panel buttons.
            Me.PickListItem_AddPickListItemButton.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Of the two receive buttons only the unexpected one is a data action; this one has
            ' IsDataAction False, like the export button.
            Me.PickListItem_AddPickListItem_ReceivedButton = New Buttons.Button With {
                .Caption = "Recei&ve Transfer Item",
                .Name = "AddPickListItem_Received",
                .Height = 23,
                .IsDataAction = False
                }
            ' The receive button takes the same "Transfer Lists" group as the other item-tab
            ' buttons.
            Me.PickListItem_AddPickListItem_ReceivedButton.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' The ampersands on the item-tab buttons pick distinct letters (A, v, x, l), which
            ' also differ from S, C and P used on the main-panel buttons.
            Me.PickListItem_AddPickListItem_UnexpectedButton = New Buttons.Button With {
                .Caption = "Receive Une&xpected Transfer Item",
                .Name = "AddPickListItem_Unexpected",
                .Height = 23,
                .IsDataAction = True
            }
            ' Unexpected receipt is gated by the same group as ordinary receipt.
            Me.PickListItem_AddPickListItem_UnexpectedButton.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Export is not a data action.
            Me.PickListItem_ExportPickListItemListButton = New Buttons.Button With {
                .Caption = "Export to Exce&l",
                .Name = "ExportPickListItemList",
                .Height = 23,
                .IsDataAction = False
                }
            ' Export also takes the same "Transfer Lists" group.
            Me.PickListItem_ExportPickListItemListButton.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' The status filter is marked IsFilter and gets a Write design permission but no
            ' security group, unlike the detail combo boxes.
            Me.PickListItem_PickListItemStatusIDFilterComboBox = New ComboBox With {
                .Name = "PickListItem_PickListItemStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ' This Write permission is the filter combo's only ControlPermissions setting.
            Me.PickListItem_PickListItemStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write

            ' The filter label pairs with the combo through IsFilterLabel and also carries a Write
            ' design permission, which the detail labels do not.
            Me.PickListItem_PickListItemStatusIDFilterComboBox_Label = New Labels.Label With {
                .IsFilterLabel = True,
                .Caption = "Status:"
            }
            ' Like its combo, the filter label has no security group.
            Me.PickListItem_PickListItemStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

            '===========================================
            ' Details
            '

            Me.AbortedTextTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "AbortedTextTextBox",
                .Height = 23
            }
            ' Each detail text box gets both a security group and a design permission type, while
            ' its label gets only the group. Read is used for the status-stamp fields (Aborted,
            ' Added, Cancelled, Completed, Confirmed, Last Updated), the transfer date, number and
            ' status.
            Me.AbortedTextTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' Read here matches the other status-stamp boxes; only the location, stock location,
            ' notes and vehicle fields are Write.
            Me.AbortedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

            Me.AbortedTextTextBox_Label = New Labels.Label With {
                .Caption = "Aborted:"
            }
            ' Detail labels carry the group so they follow the same permission as the control they
            ' caption.
            Me.AbortedTextTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            Me.AddedTextTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "AddedTextTextBox",
                .Height = 23
            }
            ' Added follows the same Read pattern as Aborted.
            Me.AddedTextTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' The same Read design permission applies here as on the other stamp fields.
            Me.AddedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

            Me.AddedTextTextBox_Label = New Labels.Label With {
                .Caption = "Added:"
            }
            ' As with the other detail labels, only the security group is set.
            Me.AddedTextTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            Me.CancelledTextTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "CancelledTextTextBox",
                .Height = 23
            }
            ' Cancelled follows the same pattern.
            Me.CancelledTextTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' This stamp field is Read as well.
            Me.CancelledTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

            Me.CancelledTextTextBox_Label = New Labels.Label With {
                .Caption = "Cancelled:"
            }
            ' Label, group only.
            Me.CancelledTextTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            Me.CompletedTextTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "CompletedTextTextBox",
                .Height = 23
            }
            ' Completed follows the same pattern.
            Me.CompletedTextTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' Another Read stamp field.
            Me.CompletedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

            Me.CompletedTextTextBox_Label = New Labels.Label With {
                .Caption = "Completed:"
            }
            ' Label, group only.
            Me.CompletedTextTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            Me.ConfirmedTextTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "ConfirmedTextTextBox",
                .Height = 23
            }
            ' Confirmed follows the same pattern.
            Me.ConfirmedTextTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' The last of the status-stamp boxes, also Read.
            Me.ConfirmedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

            Me.ConfirmedTextTextBox_Label = New Labels.Label With {
                .Caption = "Confirmed:"
            }
            ' Label, group only.
            Me.ConfirmedTextTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' The four location combo boxes are the only controls marked IsRequired, and each of
            ' their labels ends in " *"; when making a field required or optional, change the flag
            ' and the asterisk together.
            Me.FromLocationIDComboBox = New ComboBox With {
                .Name = "FromLocationIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            ' The required combos get the same group as the rest of the details.
            Me.FromLocationIDComboBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' Write, since the location is chosen by the user.
            Me.FromLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write

            Me.FromLocationIDComboBox_Label = New Labels.Label With {
                .Caption = "Outbound Location: *"
            }
            ' Label, group only.
            Me.FromLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Last Updated is read-only on screen, like the status stamps.
            Me.LastUpdatedTextTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "LastUpdatedTextTextBox",
                .Height = 23
            }
            ' Same group as the other detail fields.
            Me.LastUpdatedTextTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' Read, like the other stamp fields.
            Me.LastUpdatedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

            Me.LastUpdatedTextTextBox_Label = New Labels.Label With {
                .Caption = "Last Updated:"
            }
            ' Label, group only.
            Me.LastUpdatedTextTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Notes allows up to 250000 characters across several lines yet starts at the same
            ' 23-pixel height as single-line boxes, so any extra height has to come from layout.
            Me.NotesTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "NotesTextBox",
                .MaxLength = 250000,
                .IsMultiLine = True,
                .Height = 23
            }
            ' Same group as the other detail fields.
            Me.NotesTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' Write, so notes stay editable.
            Me.NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write

            Me.NotesTextBox_Label = New Labels.Label With {
                .Caption = "Notes:"
            }
            ' Label, group only.
            Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Typed as Date? so the box can hold no date; the format shows a two-digit day,
            ' abbreviated month name and four-digit year with no time part.
            Me.PickDateTextBox = New TextBoxes.MaskedDateTimeTextBox(Of Date?) With {
                .Name = "PickDateTextBox",
                .FormatString = "dd MMM yyyy",
                .Height = 23
            }
            ' Same group as the other detail fields.
            Me.PickDateTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' The transfer date is Read, so it is shown but not edited here.
            Me.PickDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

            Me.PickDateTextBox_Label = New Labels.Label With {
                .Caption = "Transfer Date:"
            }
            ' Label, group only.
            Me.PickDateTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            Me.PickListRefTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "PickListRefTextBox",
                .Height = 23
            }
            ' Same group as the other detail fields.
            Me.PickListRefTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' The transfer number is Read.
            Me.PickListRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

            Me.PickListRefTextBox_Label = New Labels.Label With {
                .Caption = "Transfer No:"
            }
            ' Label, group only.
            Me.PickListRefTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            Me.PickListStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "PickListStatusNameTextBox",
                .Height = 23
            }
            ' Same group as the other detail fields.
            Me.PickListStatusNameTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' The status name is Read.
            Me.PickListStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

            Me.PickListStatusNameTextBox_Label = New Labels.Label With {
                .Caption = "Status:"
            }
            ' This label's caption "Status:" is the same as the item-tab filter label's caption.
            Me.PickListStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            Me.ToLocationIDComboBox = New ComboBox With {
                .Name = "ToLocationIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            ' Same group as the other location combo.
            Me.ToLocationIDComboBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' Write, matching the outbound location combo.
            Me.ToLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write

            Me.ToLocationIDComboBox_Label = New Labels.Label With {
                .Caption = "Inbound Location: *"
            }
            ' Label, group only.
            Me.ToLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' Vehicle registration is capped at 15 characters and is editable.
            Me.VehicleRegTextBox = New TextBoxes.NonMaskedTextBox With {
                .Name = "VehicleRegTextBox",
                .MaxLength = 15,
                .Height = 23
            }
            ' Same group as the other detail fields.
            Me.VehicleRegTextBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' Write, so the registration stays editable.
            Me.VehicleRegTextBox.ControlPermissions.DesignPermissionType = PermissionType.Write

            Me.VehicleRegTextBox_Label = New Labels.Label With {
                .Caption = "Vehicle Reg:"
            }
            ' Label, group only.
            Me.VehicleRegTextBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            Me.FromStockLocationIDComboBox = New ComboBox With {
                .Name = "FromStockLocationIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            ' Same group as the other detail fields.
            Me.FromStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' Write, as the other location combos.
            Me.FromStockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write

            Me.FromStockLocationIDComboBox_Label = New Labels.Label With {
                .Caption = "Outbound Stock Location: *"
            }
            ' Label, group only.
            Me.FromStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            Me.ToStockLocationIDComboBox = New ComboBox With {
                .Name = "ToStockLocationIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            ' Same group as the other detail fields.
            Me.ToStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Transfer Lists"
            ' Write, as the other location combos.
            Me.ToStockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write

            Me.ToStockLocationIDComboBox_Label = New Labels.Label With {
                .Caption = "Inbound Stock Location: *"
            }
            ' Label, group only.
            Me.ToStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Transfer Lists"

            ' The six COLUMN_ entries are named by literal strings rather than list field
            ' constants, carry PermissionType.None and no caption; only COLUMN_ERRORBUTTON
            ' differs, with 21 in the fourth argument (where the dropdown column has 100 and the
            ' separator 5) and left pinning.
            PickListItemGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Autofit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_HASCHANGED is built the same way as COLUMN_ISVALID.
            PickListItemGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Autofit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ISDELETED likewise.
            PickListItemGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Autofit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORFLAG likewise.
            PickListItemGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Autofit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Error button is the one bookkeeping column pinned left.
            PickListItemGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Autofit, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORTEXT matches the plain bookkeeping pattern again.
            PickListItemGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Autofit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These seven checkbox columns are referenced by the dropdown menu items below: Abort
            ' and Missing pass IsOutbound, the two Undo items pass IsAborted and IsMissing, and
            ' the four navigation items pass IsHandlingUnit, IsStockCage, IsDispatchPallet and
            ' IsDeliveryPallet. Each Shared property is read when the menu list is built, so these
            ' assignments must stay above it or the items receive Nothing.
            PickListItemGrid_Columns.IsAborted = New GridColumn(PickListItem_List.Fields.ISABORTED, ColumnType.Checkbox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsDeliveryPallet is passed to the "Delivery Pallet >>" menu item.
            PickListItemGrid_Columns.IsDeliveryPallet = New GridColumn(PickListItem_List.Fields.ISDELIVERYPALLET, ColumnType.Checkbox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsDispatchPallet is passed to the "Dispatch Pallet >>" menu item.
            PickListItemGrid_Columns.IsDispatchPallet = New GridColumn(PickListItem_List.Fields.ISDISPATCHPALLET, ColumnType.Checkbox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsHandlingUnit is passed to the "Handling Unit >>" menu item.
            PickListItemGrid_Columns.IsHandlingUnit = New GridColumn(PickListItem_List.Fields.ISHANDLINGUNIT, ColumnType.Checkbox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsMissing is passed to "Undo Missing".
            PickListItemGrid_Columns.IsMissing = New GridColumn(PickListItem_List.Fields.ISMISSING, ColumnType.Checkbox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsOutbound is shared by two menu items, Abort and Missing.
            PickListItemGrid_Columns.IsOutbound = New GridColumn(PickListItem_List.Fields.ISOUTBOUND, ColumnType.Checkbox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsStockCage is passed to "Stock Cage >>", the one menu item with True in its sixth
            ' argument.
            PickListItemGrid_Columns.IsStockCage = New GridColumn(PickListItem_List.Fields.ISSTOCKCAGE, ColumnType.Checkbox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The six ID columns all use ColumnType.DatabaseAutoIncrementKey with no caption and
            ' PermissionType.None.
            PickListItemGrid_Columns.ItemStockLocationID = New GridColumn(PickListItem_List.Fields.ITEMSTOCKLOCATIONID, ColumnType.DatabaseAutoIncrementKey, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' PickListID is another ID column of the same kind.
            PickListItemGrid_Columns.PickListID = New GridColumn(PickListItem_List.Fields.PICKLISTID, ColumnType.DatabaseAutoIncrementKey, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' PickListItemID is also the key field handed to the item grid's constructor, so this
            ' column and that argument name the same list field.
            PickListItemGrid_Columns.PickListItemID = New GridColumn(PickListItem_List.Fields.PICKLISTITEMID, ColumnType.DatabaseAutoIncrementKey, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' PickListItemStatusID follows the same ID-column pattern.
            PickListItemGrid_Columns.PickListItemStatusID = New GridColumn(PickListItem_List.Fields.PICKLISTITEMSTATUSID, ColumnType.DatabaseAutoIncrementKey, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' SalesOrderID likewise.
            PickListItemGrid_Columns.SalesOrderID = New GridColumn(PickListItem_List.Fields.SALESORDERID, ColumnType.DatabaseAutoIncrementKey, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TrafficLightID likewise; the class also has a separate TrafficLightID view-model
            ' property, which this column does not touch.
            PickListItemGrid_Columns.TrafficLightID = New GridColumn(PickListItem_List.Fields.TRAFFICLIGHTID, ColumnType.DatabaseAutoIncrementKey, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The four captioned data columns share PermissionType.Read and the "Transfer Lists"
            ' group and differ only in field, caption and the eleventh argument, 75 for the two
            ' names and 25 for Last Updated and Status.
            PickListItemGrid_Columns.ItemStockLocationName = New GridColumn(PickListItem_List.Fields.ITEMSTOCKLOCATIONNAME, ColumnType.Autofit, "Transfer Item", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The separator column has a literal name, ColumnType.Separator, 5 in the fourth
            ' argument and Read permission but no security group.
            PickListItemGrid_Columns.PostSeparator125547 = New GridColumn("PostSeparator125547", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' FromStockLocationName uses 75, like ItemStockLocationName.
            PickListItemGrid_Columns.FromStockLocationName = New GridColumn(PickListItem_List.Fields.FROMSTOCKLOCATIONNAME, ColumnType.Autofit, "From Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' LastUpdatedText uses 25.
            PickListItemGrid_Columns.LastUpdatedText = New GridColumn(PickListItem_List.Fields.LASTUPDATEDTEXT, ColumnType.Autofit, "Last Updated", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' PickListItemStatusName is the last column assigned before the dropdown column that
            ' follows.
            PickListItemGrid_Columns.PickListItemStatusName = New GridColumn(PickListItem_List.Fields.PICKLISTITEMSTATUSNAME, ColumnType.Autofit, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Try to keep the GridDropdownButton 100.
            PickListItemGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
                New List(Of DropDownButtonMenuItem) From {
                    New DropDownButtonMenuItem("PICKLISTITEMGRID_PICKLISTITEM_ABORTBUTTON", "Abort", Nothing, "GridDropdownButton", "Transfer Lists", False, True, DropDownButtonMenuItemType.ButtonOne, Nothing, PickListItemGrid_Columns.IsOutbound),
                    New DropDownButtonMenuItem("PICKLISTITEMGRID_PICKLISTITEM_ABORT_UNDOBUTTON", "Undo Abort", Nothing, "GridDropdownButton", "Transfer Lists", False, True, DropDownButtonMenuItemType.ButtonOne, Nothing, PickListItemGrid_Columns.IsAborted),
                    New DropDownButtonMenuItem("PICKLISTITEMGRID_PICKLISTITEM_MISSINGBUTTON", "Missing", Nothing, "GridDropdownButton", "Transfer Lists", False, True, DropDownButtonMenuItemType.ButtonOne, Nothing, PickListItemGrid_Columns.IsOutbound),
                    New DropDownButtonMenuItem("PICKLISTITEMGRID_PICKLISTITEM_MISSING_UNDOBUTTON", "Undo Missing", Nothing, "GridDropdownButton", "Transfer Lists", False, True, DropDownButtonMenuItemType.ButtonOne, Nothing, PickListItemGrid_Columns.IsMissing),
                    New DropDownButtonMenuItem("PICKLISTITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON", "Handling Unit >>", Nothing, "GridDropdownButton", "Handling Units", False, False, DropDownButtonMenuItemType.ButtonOne, Nothing, PickListItemGrid_Columns.IsHandlingUnit),
                    New DropDownButtonMenuItem("PICKLISTITEMGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", "Stock Cage >>", Nothing, "GridDropdownButton", "Stock Cages", True, False, DropDownButtonMenuItemType.ButtonOne, Nothing, PickListItemGrid_Columns.IsStockCage),
                    New DropDownButtonMenuItem("PICKLISTITEMGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON", "Dispatch Pallet >>", Nothing, "GridDropdownButton", "Dispatch Pallets", False, False, DropDownButtonMenuItemType.ButtonOne, Nothing, PickListItemGrid_Columns.IsDispatchPallet),
                    New DropDownButtonMenuItem("PICKLISTITEMGRID_EDITSALESORDERBUTTON", "Delivery Pallet >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.ButtonOne, Nothing, PickListItemGrid_Columns.IsDeliveryPallet)
                },
                Nothing, Nothing, Nothing)

            ' The grid gets only the column structure's type. What it can reach through that type
            ' is whatever the Shared properties hold, so every PickListItemGrid_Columns
            ' assignment, including GridDropdownButton, sits above this line. The key field passed
            ' here is PickListItem_List.Fields.PICKLISTITEMID.
            Me.PickListItemGrid = New Grids.Grid("PickListItemGrid", GetType(PickListItemGrid_Columns), PickListItem_List.Fields.PICKLISTITEMID, PermissionType.Write, False, False, True, False, False, False, "Transfer Lists", False, Nothing, Nothing, Nothing, False, False)

            '===========================================
            ' StockLocationMovement
            '

            StockLocationMovementGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Autofit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The movement grid repeats the same six bookkeeping columns because each column
            ' structure has its own Shared properties; both sets must be filled before their grid
            ' is created.
            StockLocationMovementGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Autofit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocationMovementGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Autofit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocationMovementGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Autofit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Autofit, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Autofit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' MovementID is also the key field passed when the movement grid is created, so this
            ' column and that argument name the same list field.
            StockLocationMovementGrid_Columns.MovementID = New GridColumn(StockLocationMovement_PickListList.Fields.MOVEMENTID, ColumnType.DatabaseAutoIncrementKey, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' PickListID again as a hidden key-type column.
            StockLocationMovementGrid_Columns.PickListID = New GridColumn(StockLocationMovement_PickListList.Fields.PICKLISTID, ColumnType.DatabaseAutoIncrementKey, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Movement type is the narrowest captioned column here at 30; the wider name columns
            ' use 75 and the location columns 50.
            StockLocationMovementGrid_Columns.MovementTypeName = New GridColumn(StockLocationMovement_PickListList.Fields.MOVEMENTTYPENAME, ColumnType.Autofit, "Movement Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 30, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Same caption and 75 as the item grid's ItemStockLocationName, but read from the
            ' movement list's fields.
            StockLocationMovementGrid_Columns.ItemStockLocationName = New GridColumn(StockLocationMovement_PickListList.Fields.ITEMSTOCKLOCATIONNAME, ColumnType.Autofit, "Transfer Item", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The vbCrLf splits the header into two lines, "From" over "Location"; the other
            ' location headers below do the same.
            StockLocationMovementGrid_Columns.FromLocationName = New GridColumn(StockLocationMovement_PickListList.Fields.FROMLOCATIONNAME, ColumnType.Autofit, "From" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Two-line header with 75, like the item column.
            StockLocationMovementGrid_Columns.FromStockLocationStockLocationName = New GridColumn(StockLocationMovement_PickListList.Fields.FROMSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Autofit, "From" & vbCrLf & "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Two-line header with 50, like the From location.
            StockLocationMovementGrid_Columns.ToLocationName = New GridColumn(StockLocationMovement_PickListList.Fields.TOLOCATIONNAME, ColumnType.Autofit, "To" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Two-line header with 75.
            StockLocationMovementGrid_Columns.ToStockLocationStockLocationName = New GridColumn(StockLocationMovement_PickListList.Fields.TOSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Autofit, "To" & vbCrLf & "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The added-text field is shown under the caption "Moved", with 53 in the eleventh
            ' argument.
            StockLocationMovementGrid_Columns.AddedText = New GridColumn(StockLocationMovement_PickListList.Fields.ADDEDTEXT, ColumnType.Autofit, "Moved", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 53, Nothing, Nothing, "Transfer Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Built with the same permission and group as the item grid, but the third Boolean
            ' after the permission is False here where the item grid has True. This structure has
            ' no GridDropdownButton column, so this grid carries no per-row menu.
            Me.StockLocationMovementGrid = New Grids.Grid("StockLocationMovementGrid", GetType(StockLocationMovementGrid_Columns), StockLocationMovement_PickListList.Fields.MOVEMENTID, PermissionType.Write, False, False, False, False, False, False, "Transfer Lists", False, Nothing, Nothing, Nothing, False, False)

            '========================================
            ' Tab Collection
            '
            Me.Tabs = New TabStrip(New List(Of Tab)({Me.MainTab, Me.PickListItemTab, Me.StockLocationMovementTab}), "Main")
            ' Called only after the TabStrip exists. The tab list order Main, PickListItem,
            ' StockLocationMovement is the order the tabs are supplied in, and "Main" is the name
            ' of the first tab.
            Me.Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#Region "Screen Components"

        '=======================================================================================================================
        ' HEADER 
        '

        Public Property HeaderPanelTitleLabel As Labels.Label

        ''' <summary>
        ''' Built with a font and colour but no caption.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Labels.Label

        ''' <summary>
        ''' Its caption is fixed at construction from the current user.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Labels.Label

        ''' <summary>
        ''' Initialised to 5603 and never changed by the constructor; the type is nullable though
        ''' the default is not Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5603

        ''' <summary>
        ''' Created last in the constructor from the three tab properties below.
        ''' </summary>
        Public Property Tabs As TabStrip

        '====================================================================================================================================================

#Region "Tabs"
        ''' <summary>
        ''' All three tab properties are handed to the TabStrip, so each must be set before it is
        ''' built.
        ''' </summary>
        Public Property MainTab As Tabs.Tab
        ''' <summary>
        ''' The item tab, supplied second to the TabStrip.
        ''' </summary>
        Public Property PickListItemTab As Tabs.Tab
        ''' <summary>
        ''' The movement tab, supplied third.
        ''' </summary>
        Public Property StockLocationMovementTab As Tabs.Tab

#End Region

#Region "PickList"
        ''' <summary>
        ''' Main-panel save button; the only one here without a Name.
        ''' </summary>
        Public Property MainSaveButton As Buttons.Button
        ''' <summary>
        ''' The only main-panel button without a security group.
        ''' </summary>
        Public Property MainCancelButton As Buttons.Button
        ''' <summary>
        ''' Distinct from MainCancelButton despite the similar name and caption.
        ''' </summary>
        Public Property PickList_CancelButton As Buttons.Button
        ''' <summary>
        ''' Abort sits in "Transfer Lists".
        ''' </summary>
        Public Property PickList_AbortButton As Buttons.Button
        ''' <summary>
        ''' Confirm sits in "Transfer Lists".
        ''' </summary>
        Public Property PickList_ConfirmButton As Buttons.Button
        ''' <summary>
        ''' Gated by "Transfer List Complete" rather than "Transfer Lists".
        ''' </summary>
        Public Property PickList_CompleteButton As Buttons.Button
        ''' <summary>
        ''' Not a data action.
        ''' </summary>
        Public Property PrintLabelButton As Buttons.Button
#End Region

#Region "PickListItem"

        ''' <summary>
        ''' Add is a data action.
        ''' </summary>
        Public Property PickListItem_AddPickListItemButton As Buttons.Button
        ''' <summary>
        ''' Not a data action.
        ''' </summary>
        Public Property PickListItem_AddPickListItem_ReceivedButton As Buttons.Button
        ''' <summary>
        ''' A data action, unlike the ordinary receive button.
        ''' </summary>
        Public Property PickListItem_AddPickListItem_UnexpectedButton As Buttons.Button
        ''' <summary>
        ''' Export is not a data action.
        ''' </summary>
        Public Property PickListItem_ExportPickListItemListButton As Buttons.Button

        '====================================================================================================================================================
        ' PLACEHOLDER for the Combobox
        '
        Public Property PickListItem_PickListItemStatusIDFilterComboBox As ComboBox
        ''' <summary>
        ''' The filter label, marked IsFilterLabel.
        ''' </summary>
        Public Property PickListItem_PickListItemStatusIDFilterComboBox_Label As Labels.Label

#End Region

#End Region


#Region "Fields"

#Region "ViewModel Fields"

        ''' <summary>
        ''' All view-model values start as Nothing, so code reading them must treat Nothing as a
        ''' third state apart from True and False.
        ''' </summary>
        Public Property HasPickListItem As Boolean? = Nothing
        ''' <summary>
        ''' IsAborted and IsNotAborted are independent properties; nothing in this class keeps them
        ''' opposite, and both can be Nothing at once.
        ''' </summary>
        Public Property IsAborted As Boolean? = Nothing
        ''' <summary>
        ''' The same holds for IsCancelled and IsNotCancelled.
        ''' </summary>
        Public Property IsCancelled As Boolean? = Nothing
        ''' <summary>
        ''' And for IsComplete and IsNotComplete.
        ''' </summary>
        Public Property IsComplete As Boolean? = Nothing
        ''' <summary>
        ''' IsInbound and IsOutbound are likewise separate values with no link kept here.
        ''' </summary>
        Public Property IsInbound As Boolean? = Nothing
        ''' <summary>
        ''' Nothing until assigned.
        ''' </summary>
        Public Property IsLocked As Boolean? = Nothing
        ''' <summary>
        ''' See IsAborted.
        ''' </summary>
        Public Property IsNotAborted As Boolean? = Nothing
        ''' <summary>
        ''' See IsCancelled.
        ''' </summary>
        Public Property IsNotCancelled As Boolean? = Nothing
        ''' <summary>
        ''' See IsComplete.
        ''' </summary>
        Public Property IsNotComplete As Boolean? = Nothing
        ''' <summary>
        ''' Nothing until assigned.
        ''' </summary>
        Public Property IsOpen As Boolean? = Nothing
        ''' <summary>
        ''' Separate from the IsOutbound grid column, which is a column definition rather than a
        ''' flag.
        ''' </summary>
        Public Property IsOutbound As Boolean? = Nothing
        ''' <summary>
        ''' Nothing until assigned; separate from the PickListID grid columns.
        ''' </summary>
        Public Property PickListID As Integer? = Nothing
        ''' <summary>
        ''' Not copied to HeaderPanelSubTitleLabel anywhere in this class.
        ''' </summary>
        Public Property SubtitleText As String = Nothing
        ''' <summary>
        ''' Nothing until assigned; separate from the TrafficLightID grid column.
        ''' </summary>
        Public Property TrafficLightID As Integer? = Nothing
#End Region

#Region "Textboxes"
        ''' <summary>
        ''' Each detail field is exposed as a label and control pair; both are created in the
        ''' constructor.
        ''' </summary>
        Public Property AbortedTextTextBox_Label As Labels.Label
        ''' <summary>
        ''' Read design permission.
        ''' </summary>
        Public Property AbortedTextTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Label for the Added box.
        ''' </summary>
        Public Property AddedTextTextBox_Label As Labels.Label
        ''' <summary>
        ''' Read design permission.
        ''' </summary>
        Public Property AddedTextTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Label for the Cancelled box.
        ''' </summary>
        Public Property CancelledTextTextBox_Label As Labels.Label
        ''' <summary>
        ''' Read design permission.
        ''' </summary>
        Public Property CancelledTextTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Label for the Completed box.
        ''' </summary>
        Public Property CompletedTextTextBox_Label As Labels.Label
        ''' <summary>
        ''' Read design permission.
        ''' </summary>
        Public Property CompletedTextTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Label for the Confirmed box.
        ''' </summary>
        Public Property ConfirmedTextTextBox_Label As Labels.Label
        ''' <summary>
        ''' Read design permission.
        ''' </summary>
        Public Property ConfirmedTextTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Caption ends in " *" to match the combo's IsRequired.
        ''' </summary>
        Public Property FromLocationIDComboBox_Label As Labels.Label
        ''' <summary>
        ''' Required, Write.
        ''' </summary>
        Public Property FromLocationIDComboBox As ComboBox
        ''' <summary>
        ''' Label for the Last Updated box.
        ''' </summary>
        Public Property LastUpdatedTextTextBox_Label As Labels.Label
        ''' <summary>
        ''' Read design permission.
        ''' </summary>
        Public Property LastUpdatedTextTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Label for the Notes box.
        ''' </summary>
        Public Property NotesTextBox_Label As Labels.Label
        ''' <summary>
        ''' Multi-line, up to 250000 characters, Write.
        ''' </summary>
        Public Property NotesTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Label for the transfer date.
        ''' </summary>
        Public Property PickDateTextBox_Label As Labels.Label
        ''' <summary>
        ''' Nullable date shown as day, short month name, year; Read.
        ''' </summary>
        Public Property PickDateTextBox As TextBoxes.MaskedDateTimeTextBox(Of Date?)
        ''' <summary>
        ''' Label for the transfer number.
        ''' </summary>
        Public Property PickListRefTextBox_Label As Labels.Label
        ''' <summary>
        ''' Read design permission.
        ''' </summary>
        Public Property PickListRefTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Same caption as the item-tab filter label.
        ''' </summary>
        Public Property PickListStatusNameTextBox_Label As Labels.Label
        ''' <summary>
        ''' Read design permission.
        ''' </summary>
        Public Property PickListStatusNameTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Caption ends in " *" to match the combo's IsRequired.
        ''' </summary>
        Public Property ToLocationIDComboBox_Label As Labels.Label
        ''' <summary>
        ''' Required, Write.
        ''' </summary>
        Public Property ToLocationIDComboBox As ComboBox
        ''' <summary>
        ''' Label for the vehicle registration.
        ''' </summary>
        Public Property VehicleRegTextBox_Label As Labels.Label
        ''' <summary>
        ''' Limited to 15 characters, Write.
        ''' </summary>
        Public Property VehicleRegTextBox As TextBoxes.NonMaskedTextBox

        ''' <summary>
        ''' Caption ends in " *" to match the combo's IsRequired.
        ''' </summary>
        Public Property FromStockLocationIDComboBox_Label As Labels.Label
        ''' <summary>
        ''' Required, Write.
        ''' </summary>
        Public Property FromStockLocationIDComboBox As ComboBox
        ''' <summary>
        ''' Caption ends in " *" to match the combo's IsRequired.
        ''' </summary>
        Public Property ToStockLocationIDComboBox_Label As Labels.Label
        ''' <summary>
        ''' Required, Write.
        ''' </summary>
        Public Property ToStockLocationIDComboBox As ComboBox
#End Region

#Region "PickListItem"

        ''' <summary>
        ''' Holds only Shared properties and is never instantiated here; the item grid receives its
        ''' type, and the dropdown menu items receive individual column objects from it.
        ''' </summary>
        Friend Structure PickListItemGrid_Columns
            ' BELOW SET BY DEFAULT WHEN CREATING THE GRID.

            Public Shared Property COLUMN_ISVALID As GridColumn

            ''' <summary>
            ''' Set in the constructor, like every property in this structure.
            ''' </summary>
            Public Shared Property COLUMN_HASCHANGED As GridColumn

            ''' <summary>
            ''' Bookkeeping column with no caption.
            ''' </summary>
            Public Shared Property COLUMN_ISDELETED As GridColumn

            ''' <summary>
            ''' Bookkeeping column with no caption.
            ''' </summary>
            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            ''' <summary>
            ''' Pinned left.
            ''' </summary>
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn

            ''' <summary>
            ''' Bookkeeping column with no caption.
            ''' </summary>
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Passed to the "Undo Abort" menu item.
            ''' </summary>
            Public Shared Property IsAborted As GridColumn

            ''' <summary>
            ''' Passed to the "Delivery Pallet &gt;&gt;" menu item.
            ''' </summary>
            Public Shared Property IsDeliveryPallet As GridColumn

            ''' <summary>
            ''' Passed to the "Dispatch Pallet &gt;&gt;" menu item.
            ''' </summary>
            Public Shared Property IsDispatchPallet As GridColumn

            ''' <summary>
            ''' Passed to the "Handling Unit &gt;&gt;" menu item.
            ''' </summary>
            Public Shared Property IsHandlingUnit As GridColumn

            ''' <summary>
            ''' Passed to the "Undo Missing" menu item.
            ''' </summary>
            Public Shared Property IsMissing As GridColumn

            ''' <summary>
            ''' Passed to both the Abort and Missing menu items.
            ''' </summary>
            Public Shared Property IsOutbound As GridColumn

            ''' <summary>
            ''' Passed to the "Stock Cage &gt;&gt;" menu item.
            ''' </summary>
            Public Shared Property IsStockCage As GridColumn

            ''' <summary>
            ''' Hidden ID column.
            ''' </summary>
            Public Shared Property ItemStockLocationID As GridColumn

            ''' <summary>
            ''' Hidden ID column.
            ''' </summary>
            Public Shared Property PickListID As GridColumn

            ''' <summary>
            ''' Names the same field as the item grid's key argument.
            ''' </summary>
            Public Shared Property PickListItemID As GridColumn

            ''' <summary>
            ''' Hidden ID column.
            ''' </summary>
            Public Shared Property PickListItemStatusID As GridColumn

            ''' <summary>
            ''' Hidden ID column.
            ''' </summary>
            Public Shared Property SalesOrderID As GridColumn

            ''' <summary>
            ''' Hidden ID column.
            ''' </summary>
            Public Shared Property TrafficLightID As GridColumn

            ''' <summary>
            ''' Captioned "Transfer Item".
            ''' </summary>
            Public Shared Property ItemStockLocationName As GridColumn

            ''' <summary>
            ''' Separator column.
            ''' </summary>
            Public Shared Property PostSeparator125547 As GridColumn

            ''' <summary>
            ''' Captioned "From Stock Location".
            ''' </summary>
            Public Shared Property FromStockLocationName As GridColumn

            ''' <summary>
            ''' Captioned "Last Updated".
            ''' </summary>
            Public Shared Property LastUpdatedText As GridColumn

            ''' <summary>
            ''' Captioned "Status".
            ''' </summary>
            Public Shared Property PickListItemStatusName As GridColumn

            ''' <summary>
            ''' Pinned right with eight menu items, under "Universal Full Access" rather than
            ''' "Transfer Lists"; each menu item then names its own group.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn

        End Structure
        ''' <summary>
        ''' Keyed on PICKLISTITEMID.
        ''' </summary>
        Public Property PickListItemGrid As Grids.Grid
#End Region

#Region "StockLocationMovement"

        ''' <summary>
        ''' The same Shared-only pattern as the item columns, with no dropdown column, so the
        ''' movement grid offers no row menu.
        ''' </summary>
        Friend Structure StockLocationMovementGrid_Columns
            ''' <summary>
            ''' Bookkeeping columns first, as in the item grid.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' Names the same field as the movement grid's key argument.
            ''' </summary>
            Public Shared Property MovementID As GridColumn
            Public Shared Property PickListID As GridColumn
            ''' <summary>
            ''' Captioned "Movement Type".
            ''' </summary>
            Public Shared Property MovementTypeName As GridColumn
            Public Shared Property ItemStockLocationName As GridColumn
            Public Shared Property FromLocationName As GridColumn
            Public Shared Property FromStockLocationStockLocationName As GridColumn
            Public Shared Property ToLocationName As GridColumn
            Public Shared Property ToStockLocationStockLocationName As GridColumn
            ''' <summary>
            ''' Captioned "Moved".
            ''' </summary>
            Public Shared Property AddedText As GridColumn

        End Structure

        ''' <summary>
        ''' Keyed on MOVEMENTID.
        ''' </summary>
        Public Property StockLocationMovementGrid As Grids.Grid
#End Region

#End Region

    End Class


End Namespace
