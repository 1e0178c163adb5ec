Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers

Namespace ServiceContract.Details

  Partial Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Constructor "

    ''' <summary>
    ''' This constructor for this part of Fields builds every header label, tab, button, filter,
    ''' contract field and grid column, then the six grids and the tab strip. The configuration
    ''' passed in is kept for the strip's key handlers.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      ' This is assigned before anything else because Tabs.UseCustomKeyHandlers(_cfg), the last
      ' line of the constructor, reads it. Moving the assignment below that call would pass the
      ' field's default value instead of the configuration handed in.
      _cfg = configuration

      ' Header fonts step down from 14 for the title to 12 for the subtitle and 8.25 for the user
      ' line. 8.25 points is the Windows Forms default font size. The subtitle gets a colour here
      ' but no caption.
      HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(14),
                                                              .ForeColor = Drawing.Color.White,
                                                              .Caption = "Service Contract Details"}
      ' The subtitle gets a 12-point font and a yellow fore colour but no Caption here, so the
      ' text it shows comes from the label's default or from code outside this constructor. Yellow
      ' is the only header colour that differs from the white used by the title and the user line.
      ' Leave this label without a caption in the constructor unless it should show a fixed
      ' string.
      HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(12),
                                                                 .ForeColor = Drawing.Color.Yellow}
      ' The caption is built once, from WFSV.CurrentUser at the moment the form is constructed.
      ' The current user must already be set, or the member access throws NullReferenceException.
      ' Nothing in this constructor refreshes the caption afterwards. AutoSize False keeps the
      ' label at its laid-out size, which leaves TopRight alignment room to act.
      HeaderPanelUserInfoLabel = New Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                                                                 .AutoSize = False,
                                                                 .Font = StyleHelper.GetFont(8.25),
                                                                 .ForeColor = Drawing.Color.White,
                                                                 .TextAlignment = Drawing.ContentAlignment.TopRight}

      ' Each Tab pairs an identifying Name with a display Caption, and on this screen the two
      ' never match. Main shows as Main Details, ServiceContract_CheckIn as Contract Settings,
      ' ServiceItem as Service Steps and ServiceContractFile as Files. Search the code by Name,
      ' since that is the string the button field prefixes and the strip's default argument
      ' follow. The Caption is only the text given for display.
      MainTab = New Tab With {.Name = "Main",
                              .Caption = "Main Details"}
      ' All eight tabs get "Service Contracts" as their security group on the line after they are
      ' built, and no tab is given a DesignPermissionType. The group name is a bare string literal
      ' repeated throughout the constructor on tabs, buttons, fields, labels, grid columns and
      ' grids. Renaming the group means changing every copy, and any copy missed leaves that
      ' control under a group name of its own.
      MainTab.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Every tab's Cancel button gets the same Name, "CancelButton", and the Save buttons get no
      ' Name at all. A lookup by name alone cannot tell the tabs apart; only the separate fields
      ' such as MainCancelButton and ServiceContract_CheckInCancelButton do. Both buttons of each
      ' pair have DefaultTabStop False.
      MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton",
                                                           .Caption = "&Cancel",
                                                           .Height = 29,
                                                           .DefaultTabStop = False}
      ' Save is an IsDataAction button under the "Service Contracts" group. The Cancel button of
      ' each pair is given no ControlPermissions settings here.
      MainSaveButton = New Controls.Buttons.Button With {.IsDataAction = True,
                                                         .Caption = "&Save",
                                                         .Height = 29,
                                                         .DefaultTabStop = False}
      ' ControlPermissions is set in a separate statement because a Visual Basic object
      ' initializer can only assign members of the new object itself, not a property reached
      ' through one of its properties. Every control here that gets a permission setting follows
      ' the same two steps: the initializer first, then the permission lines.
      MainSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' The check-in tab is second both in build order and in the TabStrip list. Its buttons take
      ' the prefix ServiceContract_CheckIn from the tab's Name rather than from its Contract
      ' Settings caption. Every tab-scoped button field in the constructor is named this way,
      ' while Delete, Confirm and the service steps export carry no prefix.
      ServiceContract_CheckInTab = New Tab With {.Name = "ServiceContract_CheckIn",
                                                 .Caption = "Contract Settings"}
      ServiceContract_CheckInTab.ControlPermissions.SecurityGroup = "Service Contracts"
      ' This Cancel button is its own instance, identical in caption, height and Name to
      ' MainCancelButton. Seven of the eight tabs own such a pair, each a distinct object held in
      ' a distinct field. Changing the caption or height of one tab's Cancel therefore leaves the
      ' other six as they are, and a change meant for all seven has to be made seven times.
      ServiceContract_CheckInCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton",
                                                                              .Caption = "&Cancel",
                                                                              .Height = 29,
                                                                              .DefaultTabStop = False}
      ' Like every Save button, this one sets IsDataAction True, while the Cancel beside it never
      ' sets IsDataAction at all. The buttons marked as data actions are the seven Saves, Delete,
      ' Confirm, Add Service Step and Copy Service Steps. Whatever the library does with data
      ' actions reaches those eleven buttons and no Cancel.
      ServiceContract_CheckInSaveButton = New Controls.Buttons.Button With {.IsDataAction = True,
                                                                            .Caption = "&Save",
                                                                            .Height = 29,
                                                                            .DefaultTabStop = False}
      ServiceContract_CheckInSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Valid Models is the third tab. The grid built later with the same ServiceContractModel
      ' stem is ServiceContractModelGrid, keyed on SERVICECONTRACTMODELID. That shared stem is the
      ' only link between tab and grid that this constructor shows; nothing here places the grid
      ' on the tab.
      ServiceContractModelTab = New Tab With {.Name = "ServiceContractModel",
                                              .Caption = "Valid Models"}
      ServiceContractModelTab.ControlPermissions.SecurityGroup = "Service Contracts"
      ServiceContractModelCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton",
                                                                           .Caption = "&Cancel",
                                                                           .Height = 29,
                                                                           .DefaultTabStop = False}
      ServiceContractModelSaveButton = New Controls.Buttons.Button With {.IsDataAction = True,
                                                                         .Caption = "&Save",
                                                                         .Height = 29,
                                                                         .DefaultTabStop = False}
      ServiceContractModelSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Model Groups is the fourth tab. By name it goes with ModelGroupGrid and with
      ' ModelGroup_IsActiveFilterCheckBox, the only filter whose field carries the ModelGroup
      ' prefix. Its Cancel and Save pair follows the same pattern as the three tabs before it.
      ModelGroupTab = New Tab With {.Name = "ModelGroup",
                                    .Caption = "Model Groups"}
      ModelGroupTab.ControlPermissions.SecurityGroup = "Service Contracts"
      ModelGroupCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton",
                                                                 .Caption = "&Cancel",
                                                                 .Height = 29,
                                                                 .DefaultTabStop = False}
      ModelGroupSaveButton = New Controls.Buttons.Button With {.IsDataAction = True,
                                                               .Caption = "&Save",
                                                               .Height = 29,
                                                               .DefaultTabStop = False}
      ModelGroupSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Model Group Items is the fifth tab. Its grid, ModelGroupItemGrid, has two combo columns,
      ' one for the model group and one for the model. Its filter is
      ' ModelGroupItem_ModelGroupIDFilterComboBox, one of only two filter combos on the screen;
      ' the other belongs to Service Steps.
      ModelGroupItemTab = New Tab With {.Name = "ModelGroupItem",
                                        .Caption = "Model Group Items"}
      ModelGroupItemTab.ControlPermissions.SecurityGroup = "Service Contracts"
      ModelGroupItemCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton",
                                                                     .Caption = "&Cancel",
                                                                     .Height = 29,
                                                                     .DefaultTabStop = False}
      ModelGroupItemSaveButton = New Controls.Buttons.Button With {.IsDataAction = True,
                                                                   .Caption = "&Save",
                                                                   .Height = 29,
                                                                   .DefaultTabStop = False}
      ModelGroupItemSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Service Steps is the sixth tab, and ServiceItemGrid is the only grid with a child level.
      ' Besides its Cancel and Save pair, the ServiceItem prefix also marks the Add Service Step
      ' and Copy Service Steps buttons and two filters, the step type combo and an Active Only
      ' checkbox.
      ServiceItemTab = New Tab With {.Name = "ServiceItem",
                                     .Caption = "Service Steps"}
      ServiceItemTab.ControlPermissions.SecurityGroup = "Service Contracts"
      ServiceItemCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton",
                                                                  .Caption = "&Cancel",
                                                                  .Height = 29,
                                                                  .DefaultTabStop = False}
      ServiceItemSaveButton = New Controls.Buttons.Button With {.IsDataAction = True,
                                                                .Caption = "&Save",
                                                                .Height = 29,
                                                                .DefaultTabStop = False}
      ServiceItemSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' The Quarantine Assets tab is the only tab built here without its own Cancel and Save pair.
      ' The Files tab below gets one.
      ServiceContractItemTab = New Tab With {.Name = "ServiceContractItem",
                                             .Caption = "Quarantine Assets"}
      ' The quarantine tab has no Cancel or Save, but four buttons carry its ServiceContractItem
      ' prefix: the two asset file imports, the Pending Asset Import view and the quarantine
      ' export. It also has the Active Only and Inactive Only filter checkboxes. Its grid has no
      ' delete column.
      ServiceContractItemTab.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Files is the eighth and last tab. By name it pairs with ServiceContractFileGrid, the only
      ' grid with an Open >> button column. FileListBox, whose label asks for files to be dragged
      ' in, is the only list box built in this constructor.
      ServiceContractFileTab = New Tab With {.Name = "ServiceContractFile",
                                             .Caption = "Files"}
      ServiceContractFileTab.ControlPermissions.SecurityGroup = "Service Contracts"

      ' The Files pair is built after both the quarantine and files tabs, not straight after its
      ' own tab as the other six pairs are. Build order alone therefore does not show which tab a
      ' button follows here; the ServiceContractFile prefix in the field name does.
      ServiceContractFileCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton",
                                                                          .Caption = "&Cancel",
                                                                          .Height = 29,
                                                                          .DefaultTabStop = False}
      ServiceContractFileSaveButton = New Controls.Buttons.Button With {.IsDataAction = True,
                                                                        .Caption = "&Save",
                                                                        .Height = 29,
                                                                        .DefaultTabStop = False}
      ServiceContractFileSaveButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Delete and Confirm are IsDataAction buttons, 29 high like the Save buttons, but they leave
      ' DefaultTabStop at its default.
      DeleteButton = New Controls.Buttons.Button With {.Caption = "Delete Service Contract",
                                                       .Name = "Delete",
                                                       .Height = 29,
                                                       .IsDataAction = True}
      ' Apart from Main_ViewAssetButton, every button given a security group in this constructor
      ' uses "Service Contracts", this one included. The Cancel buttons are the only buttons with
      ' no group. The caption "Delete Service Contract" has no ampersand, so this button takes no
      ' access key.
      DeleteButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Confirm's caption is the plain word with no ampersand, so like Delete it has no access key
      ' and does not clash with the keys listed further down. Its Name, "ConfirmServiceContract",
      ' follows the same pattern as the other buttons: the field name minus the Button suffix.
      ConfirmServiceContractButton = New Controls.Buttons.Button With {.Caption = "Confirm",
                                                                       .Name = "ConfirmServiceContract",
                                                                       .Height = 29,
                                                                       .IsDataAction = True}
      ConfirmServiceContractButton.ControlPermissions.SecurityGroup = "Service Contracts"


      ' The access keys taken in this file are C and S on every tab's pair, x for this export, n
      ' for Assignments, and A for Assets, Add Service Step and Pending Asset Import. Copy uses p,
      ' the two imports use d and F, and the quarantine export uses Q. Check this set before
      ' giving a new caption an ampersand. Export, the >> view buttons and the three quarantine
      ' import and export buttons are not data actions. Add and Copy service steps are.
      ExportServiceItemReportButton = New Controls.Buttons.Button With {.Caption = "E&xport Service Steps Report",
                                                                        .Name = "ExportServiceItemReport",
                                                                        .Height = 29,
                                                                        .IsDataAction = False}
      ' Export is the only 29-high button that sets IsDataAction to False explicitly; the Cancel
      ' buttons simply leave it unset. Its field carries no tab prefix even though its caption and
      ' Name refer to service steps, the subject of the ServiceItem tab.
      ExportServiceItemReportButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Buttons inside a tab are 23 high, matching the fields. The Save, Cancel, Delete, Confirm
      ' and export report buttons are 29.
      Main_ViewServiceContractAssignmentButton = New Controls.Buttons.Button With {.Caption = "Assig&nments >>",
                                                                                   .Name = "ViewServiceContractAssignment",
                                                                                   .Height = 23,
                                                                                   .IsDataAction = False}
      ' The >> suffix marks the three view buttons: Assignments, Assets and Pending Asset Import.
      ' All three set IsDataAction False and are 23 high. The count field that shares the
      ' assignment wording, ServiceContractAssignmentCountTextBox, carries AllowDisplayOnly.
      Main_ViewServiceContractAssignmentButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Button Names drop both the tab prefix and the Button suffix of their fields, so this field
      ' has Name "ViewAsset" and ServiceItem_AddServiceItemButton has "AddServiceItem". Any lookup
      ' of a button by Name must use these shorter strings, not the field names.
      Main_ViewAssetButton = New Controls.Buttons.Button With {.Caption = "&Assets >>",
                                                               .Name = "ViewAsset",
                                                               .Height = 23,
                                                               .IsDataAction = False}
      ' Only this button uses the "Asset Full List" security group. Its rights therefore follow
      ' that group, not "Service Contracts" as for the Assignments button above.
      Main_ViewAssetButton.ControlPermissions.SecurityGroup = "Asset Full List"

      ' Add Service Step and Copy Service Steps are the only 23-high buttons that are data
      ' actions. The view, import and export buttons built around them set IsDataAction False.
      ' Both carry the ServiceItem prefix of the Service Steps tab.
      ServiceItem_AddServiceItemButton = New Controls.Buttons.Button With {.Caption = "&Add Service Step",
                                                                           .Name = "AddServiceItem",
                                                                           .Height = 23,
                                                                           .IsDataAction = True}
      ServiceItem_AddServiceItemButton.ControlPermissions.SecurityGroup = "Service Contracts"
      ServiceItem_EditServiceItem_CopyButton = New Controls.Buttons.Button With {.Caption = "Co&py Service Steps",
                                                                                 .Name = "EditServiceItem_Copy",
                                                                                 .Height = 23,
                                                                                 .IsDataAction = True}
      ServiceItem_EditServiceItem_CopyButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' The Add and Remove imports differ only in caption, name and access key (d versus F).
      ' Neither is a data action.
      ServiceContractItem_EditExcelImport_ServiceContractItemButton = New Controls.Buttons.Button With {.Caption = "Import Assets File (A&dd)",
                                                                                                        .Name = "EditExcelImport_ServiceContractItem",
                                                                                                        .Height = 23,
                                                                                                        .IsDataAction = False}
      ServiceContractItem_EditExcelImport_ServiceContractItemButton.ControlPermissions.SecurityGroup = "Service Contracts"
      ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton = New Controls.Buttons.Button With {.Caption = "Import Assets &File (Remove)",
                                                                                                              .Name = "EditExcelImport_ServiceContractItem_Remove",
                                                                                                              .Height = 23,
                                                                                                              .IsDataAction = False}
      ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Pending Asset Import >> is a view button like Assignments >> and Assets >>: 23 high and
      ' not a data action. Its Name, "EditServiceContractItemImport", starts with Edit, like the
      ' two import buttons and the Copy button, while the Main tab's view buttons start with View.
      ServiceContractItem_EditServiceContractItemImportButton = New Controls.Buttons.Button With {.Caption = "Pending &Asset Import >>",
                                                                                                  .Name = "EditServiceContractItemImport",
                                                                                                  .Height = 23,
                                                                                                  .IsDataAction = False}
      ServiceContractItem_EditServiceContractItemImportButton.ControlPermissions.SecurityGroup = "Service Contracts"
      ' This is one of the two export buttons. It is 23 high and carries the quarantine tab's
      ' prefix, while the service steps export is 29 high and carries no prefix. Both set
      ' IsDataAction False and both are under "Service Contracts".
      ServiceContractItem_ExportServiceContractItemButton = New Controls.Buttons.Button With {.Caption = "Export &Quarantine Assets to Excel",
                                                                                              .Name = "ExportServiceContractItem",
                                                                                              .Height = 23,
                                                                                              .IsDataAction = False}
      ServiceContractItem_ExportServiceContractItemButton.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Filter controls and their labels get DesignPermissionType AllowAccess and no security
      ' group. Every contract field below carries "Service Contracts" instead.
      ModelGroup_IsActiveFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "ModelGroup_IsActiveFilterCheckBox",
                                                                                 .IsFilter = True,
                                                                                 .Height = 23}
      ModelGroup_IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' Each filter label is named after its control's field plus _Label, the same pairing the
      ' contract fields use, so rename the two together. Yes or no filters end their captions in
      ' "?:", and this one reads "Active?:" exactly like IsActiveCheckBox_Label on the main
      ' fields. The combo filter labels end in a plain colon.
      ModelGroup_IsActiveFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True,
                                                                                 .Caption = "Active?:"}
      ModelGroup_IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' This combo is given no items, data source or selected value here, so what it lists is not
      ' decided by this constructor. Its name ties it to the ModelGroupID combo column of
      ' ModelGroupItemGrid, whose choices are named by the ModelGroup silo's id and name
      ' constants.
      ModelGroupItem_ModelGroupIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ModelGroupItem_ModelGroupIDFilterComboBox",
                                                                                         .IsFilter = True,
                                                                                         .Height = 23}
      ModelGroupItem_ModelGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ModelGroupItem_ModelGroupIDFilterComboBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True,
                                                                                         .Caption = "Model Group:"}
      ModelGroupItem_ModelGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' The step type filter is the second of the two filter combos. ServiceItemGrid carries
      ' SERVICEITEMTYPEID only as a hidden Numeric column and shows SERVICEITEMTYPENAME under the
      ' header Step Type. The filter label "Step Type:" and that visible header therefore read the
      ' same.
      ServiceItem_ServiceItemTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ServiceItem_ServiceItemTypeIDFilterComboBox",
                                                                                          .IsFilter = True,
                                                                                          .Height = 23}
      ServiceItem_ServiceItemTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ServiceItem_ServiceItemTypeIDFilterComboBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True,
                                                                                          .Caption = "Step Type:"}
      ServiceItem_ServiceItemTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' The Service Steps active filter is captioned "Active Only?:", while the Model Groups one
      ' is "Active?:". ServiceItemGrid shows its ISACTIVE field as a visible, display-only Active?
      ' column, whereas ServiceContractItemGrid keeps its ISACTIVE column hidden.
      ServiceItem_IsActiveFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "ServiceItem_IsActiveFilterCheckBox",
                                                                                  .IsFilter = True,
                                                                                  .Height = 23}
      ServiceItem_IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ServiceItem_IsActiveFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True,
                                                                                  .Caption = "Active Only?:"}
      ServiceItem_IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ServiceContractItem_IsActiveFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "ServiceContractItem_IsActiveFilterCheckBox",
                                                                                          .IsFilter = True,
                                                                                          .Height = 23}
      ServiceContractItem_IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ServiceContractItem_IsActiveFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True,
                                                                                          .Caption = "Active Only?:"}
      ServiceContractItem_IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' This is a second independent checkbox, not a three-state one, so nothing here stops both
      ' "Active Only?" and "Inactive Only?" being ticked at once.
      ServiceContractItem_IsNotActiveFilterCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "ServiceContractItem_IsNotActiveFilterCheckBox",
                                                                                             .IsFilter = True,
                                                                                             .Height = 23}
      ServiceContractItem_IsNotActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ServiceContractItem_IsNotActiveFilterCheckBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True,
                                                                                            .Caption = "Inactive Only?:"}
      ServiceContractItem_IsNotActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess

      ' The fields set to AllowDisplayOnly are AssetTypeName, ClientName, ConfirmedText,
      ' SalesOrderLineCount, ServiceContractAssignmentCount, ServiceContractRef,
      ' ServiceContractStatusName and ServiceTypeName. The rest are AllowAccess. Field labels get
      ' only the security group, never a permission type.
      AssetTypeNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "AssetTypeNameTextBox",
                                                                           .Height = 23}
      AssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      AssetTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowDisplayOnly
      AssetTypeNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Asset Type:"}
      AssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Client, like Asset Type, is a NonMaskedTextBox with no MaxLength. Among the
      ' NonMaskedTextBoxes, only Notes and the account name set MaxLength. Client is also one of
      ' the eight AllowDisplayOnly fields, so it has a group and a design type like the editable
      ' fields.
      ClientNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientNameTextBox",
                                                                        .Height = 23}
      ClientNameTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowDisplayOnly
      ClientNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Client:"}
      ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Confirmation appears as text in a display-only NonMaskedTextBox, not as a checkbox. The
      ' only other control here whose name refers to confirming is ConfirmServiceContractButton, a
      ' data action under the same security group.
      ConfirmedTextTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ConfirmedTextTextBox",
                                                                           .Height = 23}
      ConfirmedTextTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      ConfirmedTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowDisplayOnly
      ConfirmedTextTextBox_Label = New Controls.Labels.Label With {.Caption = "Confirmed:"}
      ConfirmedTextTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' The contract's own Active flag is an ordinary AllowAccess checkbox under "Service
      ' Contracts". It is separate from the three IsActive filter checkboxes above, which carry
      ' IsFilter, a "Filter" suffix in their names and no security group.
      IsActiveCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsActiveCheckBox",
                                                                .Height = 23}
      IsActiveCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsActiveCheckBox_Label = New Controls.Labels.Label With {.Caption = "Active?:"}
      IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' The label asks whether all asset models are valid, and the Valid Models tab holds
      ' ServiceContractModelGrid with its Model combo column. This constructor sets up no link
      ' between the checkbox and that grid; both are simply built with AllowAccess.
      IsAllAssetModelCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsAllAssetModelCheckBox",
                                                                       .Height = 23}
      IsAllAssetModelCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsAllAssetModelCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsAllAssetModelCheckBox_Label = New Controls.Labels.Label With {.Caption = "All Asset Models are Valid?:"}
      IsAllAssetModelCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Default for this Asset Type is an AllowAccess checkbox. ModelGroupGrid also has a Default?
      ' column, but that column is AllowDisplayOnly. A change of access for one does not carry
      ' over to the other.
      IsDefaultCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsDefaultCheckBox",
                                                                 .Height = 23}
      IsDefaultCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsDefaultCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsDefaultCheckBox_Label = New Controls.Labels.Label With {.Caption = "Default for this Asset Type?:"}
      IsDefaultCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Notes allow 250000 characters against 50 for the account name. The box still starts at
      ' height 23, the same as the single-line fields.
      NotesTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox",
                                                                   .MaxLength = 250000,
                                                                   .IsMultiLine = True,
                                                                   .Height = 23}
      NotesTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      NotesTextBox_Label = New Controls.Labels.Label With {.Caption = "Notes:"}
      NotesTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' "n0" adds group separators and no decimals, so 12345 shows as 12,345 in a comma-grouping
      ' culture. The assignment count box below uses "d0" instead. Both boxes are
      ' AllowDisplayOnly.
      SalesOrderLineCountTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "SalesOrderLineCountTextBox",
                                                                                                 .FormatString = "n0",
                                                                                                 .Height = 23}
      SalesOrderLineCountTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      SalesOrderLineCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowDisplayOnly
      ' The label reads "No of Assets:" while the field is SalesOrderLineCountTextBox. Match on
      ' the field name when wiring data, since the caption and the name describe the value
      ' differently.
      SalesOrderLineCountTextBox_Label = New Controls.Labels.Label With {.Caption = "No of Assets:"}
      SalesOrderLineCountTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' "d0" prints the integer digits only, with a leading minus for negatives: 12345 shows as
      ' 12345, not 12,345 as in the asset count box above. The standard "d" specifier works
      ' because this box is typed Of Integer, and "d" is for integral types.
      ServiceContractAssignmentCountTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "ServiceContractAssignmentCountTextBox",
                                                                                                           .FormatString = "d0",
                                                                                                           .Height = 23}
      ServiceContractAssignmentCountTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      ServiceContractAssignmentCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowDisplayOnly
      ServiceContractAssignmentCountTextBox_Label = New Controls.Labels.Label With {.Caption = "No of Assignments:"}
      ServiceContractAssignmentCountTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' IsRequired and the trailing " *" on the label both mark the account name as required. This
      ' is the only field on the screen built with IsRequired, so change the flag and the label
      ' together. MaxLength caps the name at 50 characters.
      ServiceContractNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ServiceContractNameTextBox",
                                                                                 .IsRequired = True,
                                                                                 .MaxLength = 50,
                                                                                 .Height = 23}
      ServiceContractNameTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      ServiceContractNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ServiceContractNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Service Contract Account: *"}
      ServiceContractNameTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' The contract reference is display only, while the account name built just before it is
      ' editable and required. The Ref box sets neither IsRequired nor MaxLength.
      ServiceContractRefTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ServiceContractRefTextBox",
                                                                                .Height = 23}
      ServiceContractRefTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      ServiceContractRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowDisplayOnly
      ServiceContractRefTextBox_Label = New Controls.Labels.Label With {.Caption = "Service Contract Ref:"}
      ServiceContractRefTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Status is shown by name in a display-only text box. No combo or picker for the status is
      ' built in this constructor.
      ServiceContractStatusNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ServiceContractStatusNameTextBox",
                                                                                      .Height = 23}
      ServiceContractStatusNameTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      ServiceContractStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowDisplayOnly
      ServiceContractStatusNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Status:"}
      ServiceContractStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Service Type is the last of the eight AllowDisplayOnly fields. Every field built after it,
      ' from StoreAfterDaysTextBox to FileListBox, is AllowAccess.
      ServiceTypeNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ServiceTypeNameTextBox",
                                                                             .Height = 23}
      ServiceTypeNameTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      ServiceTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowDisplayOnly
      ServiceTypeNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Service Type:"}
      ServiceTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

      ' The range is 0 to 2,000,000,000, which stays under Integer.MaxValue of 2,147,483,647. Any
      ' value inside the range therefore fits the Of Integer box. With "n0", 1500 days shows as
      ' 1,500.
      StoreAfterDaysTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "StoreAfterDaysTextBox",
                                                                                            .MinValue = 0,
                                                                                            .MaxValue = 2000000000,
                                                                                            .MaxLength = 9,
                                                                                            .FormatString = "n0",
                                                                                            .Height = 23}
      StoreAfterDaysTextBox.ControlPermissions.SecurityGroup = "Service Contracts"
      StoreAfterDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' In the warehouse app instance, five settings are made read-only through
      ' AppInstancePermissionType. They are this box, the two auto destruction approval
      ' checkboxes, the destruction approval during processing checkbox and the SIM recovery
      ' checkbox. DesignPermissionType stays AllowAccess on all five, so the instance rule is a
      ' second, separate setting and does not replace the design one. APSV.AppInstance is read
      ' once, when the form is built. Every other field keeps the same permissions in every
      ' instance, so a new field that must follow this rule needs its own If line like these.
      If APSV.AppInstance = DBAppInstance.GALRORENWarehouse Then StoreAfterDaysTextBox.ControlPermissions.AppInstancePermissionType = PermissionType.AllowDisplayOnly
      StoreAfterDaysTextBox_Label = New Controls.Labels.Label With {.Caption = "Store After Days:"}
      StoreAfterDaysTextBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Fields are built in alphabetical order of field name in two runs: the first from
      ' AssetTypeName to StoreAfterDays, the second from IsAssetModelReq to IsUseCase4, with
      ' FileListBox last on its own. Eight of the sixteen checkboxes in the second run end in Req.
      ' Each follows the same four lines: checkbox, group, design type, then label with group.
      IsAssetModelReqCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsAssetModelReqCheckBox",
                                                                       .Height = 23}
      IsAssetModelReqCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsAssetModelReqCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsAssetModelReqCheckBox_Label = New Controls.Labels.Label With {.Caption = "Model Required at Check In?:"}
      IsAssetModelReqCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsAutoDestructionApprovedOnCheckInCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsAutoDestructionApprovedOnCheckInCheckBox",
                                                                                         .Height = 23}
      IsAutoDestructionApprovedOnCheckInCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsAutoDestructionApprovedOnCheckInCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' Same warehouse-instance rule as StoreAfterDaysTextBox: AppInstancePermissionType is
      ' AllowDisplayOnly there and left unset in every other instance.
      If APSV.AppInstance = DBAppInstance.GALRORENWarehouse Then IsAutoDestructionApprovedOnCheckInCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.AllowDisplayOnly
      IsAutoDestructionApprovedOnCheckInCheckBox_Label = New Controls.Labels.Label With {.Caption = "Approve Destruction on Check In?:"}
      IsAutoDestructionApprovedOnCheckInCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox",
                                                                                                      .Height = 23}
      IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' Same warehouse-instance rule as the other destruction approval checkboxes.
      If APSV.AppInstance = DBAppInstance.GALRORENWarehouse Then IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.AllowDisplayOnly
      IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox_Label = New Controls.Labels.Label With {.Caption = "Approve Destruction on Repat All Owner Expiry?:"}
      IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' Both Badge and Label required checkboxes carry Client in their field names,
      ' IsBadgeClientReq and IsLabelClientReq, while their captions leave it out. Search for them
      ' by field name rather than by caption.
      IsBadgeClientReqCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsBadgeClientReqCheckBox",
                                                                       .Height = 23}
      IsBadgeClientReqCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsBadgeClientReqCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsBadgeClientReqCheckBox_Label = New Controls.Labels.Label With {.Caption = "Badge Required at Check In?:"}
      IsBadgeClientReqCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsCannibalisePartsCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsCannibalisePartsCheckBox",
                                                                          .Height = 23}
      IsCannibalisePartsCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsCannibalisePartsCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsCannibalisePartsCheckBox_Label = New Controls.Labels.Label With {.Caption = "Cannibalise Parts?:"}
      IsCannibalisePartsCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsCheckInPhotoReqCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsCheckInPhotoReqCheckBox",
                                                                         .Height = 23}
      IsCheckInPhotoReqCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsCheckInPhotoReqCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsCheckInPhotoReqCheckBox_Label = New Controls.Labels.Label With {.Caption = "Photo Required at Check In?:"}
      IsCheckInPhotoReqCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsDestructionApprovalDuringProcessingCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsDestructionApprovalDuringProcessingCheckBox",
                                                                                            .Height = 23}
      IsDestructionApprovalDuringProcessingCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsDestructionApprovalDuringProcessingCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' Same warehouse-instance rule as the two auto destruction approval checkboxes above.
      If APSV.AppInstance = DBAppInstance.GALRORENWarehouse Then IsDestructionApprovalDuringProcessingCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.AllowDisplayOnly
      IsDestructionApprovalDuringProcessingCheckBox_Label = New Controls.Labels.Label With {.Caption = "Allow Destruction Approval During Processing?:"}
      IsDestructionApprovalDuringProcessingCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' The caption gives the short form IST in brackets, while the field name spells out
      ' IsInServiceTesting. Like its neighbours, it is AllowAccess with no instance-specific
      ' setting.
      IsInServiceTestingCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsInServiceTestingCheckBox",
                                                                          .Height = 23}
      IsInServiceTestingCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsInServiceTestingCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsInServiceTestingCheckBox_Label = New Controls.Labels.Label With {.Caption = "In Service Testing (IST)?:"}
      IsInServiceTestingCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsLabelClientReqCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsLabelClientReqCheckBox",
                                                                        .Height = 23}
      IsLabelClientReqCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsLabelClientReqCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsLabelClientReqCheckBox_Label = New Controls.Labels.Label With {.Caption = "Label Required at Check In?:"}
      IsLabelClientReqCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsManufacturerReqCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsManufacturerReqCheckBox",
                                                                         .Height = 23}
      IsManufacturerReqCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsManufacturerReqCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsManufacturerReqCheckBox_Label = New Controls.Labels.Label With {.Caption = "Manufacturer Required at Check In?:"}
      IsManufacturerReqCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsManufacturerSerialNoReqCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsManufacturerSerialNoReqCheckBox",
                                                                                 .Height = 23}
      IsManufacturerSerialNoReqCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsManufacturerSerialNoReqCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsManufacturerSerialNoReqCheckBox_Label = New Controls.Labels.Label With {.Caption = "Manufacturer Serial / GUID Required at Check In?:"}
      IsManufacturerSerialNoReqCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsManufactureYearReqCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsManufactureYearReqCheckBox",
                                                                           .Height = 23}
      IsManufactureYearReqCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsManufactureYearReqCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsManufactureYearReqCheckBox_Label = New Controls.Labels.Label With {.Caption = "Year of Manufacture Required at Check In?:"}
      IsManufactureYearReqCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsModuleSerialNoReqCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsModuleSerialNoReqCheckBox",
                                                                           .Height = 23}
      IsModuleSerialNoReqCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsModuleSerialNoReqCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsModuleSerialNoReqCheckBox_Label = New Controls.Labels.Label With {.Caption = "Module Serial No Required at Check In?:"}
      IsModuleSerialNoReqCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsRHDCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsRHDCheckBox",
                                                             .Height = 23}
      IsRHDCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsRHDCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' Unlike every other label on the screen, this caption contains an ampersand, placed before
      ' D. Count it with the button access keys listed above when giving a new caption an
      ' ampersand.
      IsRHDCheckBox_Label = New Controls.Labels.Label With {.Caption = "Apply RH&D?:"}
      IsRHDCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsSIMRecoveryAtDestructionCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsSIMRecoveryAtDestructionCheckBox",
                                                                                  .Height = 23}
      IsSIMRecoveryAtDestructionCheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsSIMRecoveryAtDestructionCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      ' Same warehouse-instance rule, the last of the five fields it applies to.
      If APSV.AppInstance = DBAppInstance.GALRORENWarehouse Then IsSIMRecoveryAtDestructionCheckBox.ControlPermissions.AppInstancePermissionType = PermissionType.AllowDisplayOnly
      IsSIMRecoveryAtDestructionCheckBox_Label = New Controls.Labels.Label With {.Caption = "SIM Recovery at Destruction?:"}
      IsSIMRecoveryAtDestructionCheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      IsUseCase4CheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsUseCase4CheckBox",
                                                                  .Height = 23}
      IsUseCase4CheckBox.ControlPermissions.SecurityGroup = "Service Contracts"
      IsUseCase4CheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      IsUseCase4CheckBox_Label = New Controls.Labels.Label With {.Caption = "Use Case 4?:"}
      IsUseCase4CheckBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"
      ' The back colour has an alpha of 255, so it is fully opaque.
      FileListBox = New Controls.ListBoxes.ListBox With {.Name = "FileListBox",
                                                         .FullAccessBackColor = Drawing.Color.FromArgb(255, 252, 245, 229),
                                                         .Height = 23}
      ' The list box gets the same design type and group as the editable fields.
      ' FullAccessBackColor is the only colour set on any field in this constructor, and it is
      ' given only for full access; no colour is set here for other permission states.
      FileListBox.ControlPermissions.SecurityGroup = "Service Contracts"
      FileListBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
      FileListBox_Label = New Controls.Labels.Label With {.Caption = "Drag-and-drop file(s) to upload:"}
      FileListBox_Label.ControlPermissions.SecurityGroup = "Service Contracts"

      ' Each of the six grids begins with the same six helper columns. They are named by string
      ' literals rather than DAL field constants, and all are Hidden: COLUMN_ISVALID,
      ' COLUMN_HASCHANGED, COLUMN_ISDELETED, COLUMN_ERRORFLAG, COLUMN_ERRORBUTTON and
      ' COLUMN_ERRORTEXT. The same literals repeat in every grid.
      ServiceContractModelGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' The helper columns are typed Text, not BooleanLabel, even though ISVALID, HASCHANGED,
      ' ISDELETED and ERRORFLAG read as flags. The data flag columns of the grids, such as
      ' ISACTIVE, use BooleanLabel_ColumnType instead.
      ServiceContractModelGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractModelGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractModelGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' Of the six helper columns, only COLUMN_ERRORBUTTON gets a width (21) and a left pin. The
      ' others leave the width as Nothing and stay unpinned.
      ServiceContractModelGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' Every helper passes Nothing in the eleventh argument. Text data columns such as
      ' ModelGroupName pass a number in that position, for example 50, so a helper converted to a
      ' data column would need that argument filled in.
      ServiceContractModelGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' Every grid on this screen carries ServiceContractID as a hidden Numeric column.
      ServiceContractModelGrid_Columns.ServiceContractID = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractModel.Fields.SERVICECONTRACTID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' This column is hidden, but SERVICECONTRACTMODELID is also the key field passed to the
      ' ServiceContractModelGrid constructor.
      ServiceContractModelGrid_Columns.ServiceContractModelID = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractModel.Fields.SERVICECONTRACTMODELID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' Model is the one editable data column of this grid. It is a combo whose last two arguments
      ' are the id and name constants of AssetModel_SimpleList. The Model column of
      ' ModelGroupItemGrid takes its id and name constants from ServiceContractModel instead.
      ServiceContractModelGrid_Columns.AssetModelID = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractModel.Fields.ASSETMODELID,
            Controls.Grids.ColumnType.ComboBox_ColumnType,
            "Model",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowAccess,
            False,
            False,
            True,
            True,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleLeft,
            DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID,
            DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
      ' All six grids build their X delete column the same way: width 22, pinned right, "Service
      ' Contracts" group, False then True in the seventh and eighth arguments. Only the name
      ' literal differs, prefixed with the grid's name.
      ServiceContractModelGrid_Columns.DeleteButton = New Controls.Grids.GridColumn("SERVICECONTRACTMODELGRID_DELETEBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            "X",
            22,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            False,
            True,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts")
      ' Every column of this grid is assigned before the grid is built, and the grid receives the
      ' column class as a type rather than the column objects. New columns go above this line. All
      ' six boolean flags after the permission type are False, and the one after "Service
      ' Contracts" is True.
      ServiceContractModelGrid = New Controls.Grids.Grid("ServiceContractModelGrid", GetType(ServiceContractModelGrid_Columns), DAL.Silos.ServiceContractModel.Fields.SERVICECONTRACTMODELID, PermissionType.AllowAccess, False, False, False, False, False, False, "Service Contracts", True, Nothing, Nothing, Nothing, False, False)
      ' ModelGroupGrid's columns start only after ServiceContractModelGrid has been constructed.
      ' Each grid's column set is complete before the next grid's first column is assigned, so a
      ' new column belongs in its grid's own block, ahead of that grid's constructor.
      ModelGroupGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' ModelGroupGrid holds four hidden Numeric id columns and three hidden BooleanLabel flags
      ' before its first visible column. AssetTypeID appears in no other grid, and ClientID recurs
      ' only in ModelGroupItemGrid.
      ModelGroupGrid_Columns.AssetTypeID = New Controls.Grids.GridColumn(DAL.Silos.ModelGroup.Fields.ASSETTYPEID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupGrid_Columns.ClientID = New Controls.Grids.GridColumn(DAL.Silos.ModelGroup.Fields.CLIENTID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' Of the three hidden Is...ModelGroup flags, only IsServiceContractModelGroup recurs, in
      ' ModelGroupItemGrid. The Foreign and Repat flags exist only in this grid.
      ModelGroupGrid_Columns.IsForeignAssetModelGroup = New Controls.Grids.GridColumn(DAL.Silos.ModelGroup.Fields.ISFOREIGNASSETMODELGROUP,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupGrid_Columns.IsRepatAssetModelGroup = New Controls.Grids.GridColumn(DAL.Silos.ModelGroup.Fields.ISREPATASSETMODELGROUP,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupGrid_Columns.IsServiceContractModelGroup = New Controls.Grids.GridColumn(DAL.Silos.ModelGroup.Fields.ISSERVICECONTRACTMODELGROUP,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' MODELGROUPID is the key passed to the ModelGroupGrid constructor, so this hidden column
      ' must stay. In every grid here, the hidden data columns are assigned in alphabetical order
      ' of field name, which is why the key sits among the others rather than first.
      ModelGroupGrid_Columns.ModelGroupID = New Controls.Grids.GridColumn(DAL.Silos.ModelGroup.Fields.MODELGROUPID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupGrid_Columns.ServiceContractID = New Controls.Grids.GridColumn(DAL.Silos.ModelGroup.Fields.SERVICECONTRACTID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' Model Group Name is the only plain Text column on the screen that is AllowAccess. It sets
      ' True in the tenth argument and passes 50 in the eleventh, while the combo columns set both
      ' the ninth and tenth arguments to True.
      ModelGroupGrid_Columns.ModelGroupName = New Controls.Grids.GridColumn(DAL.Silos.ModelGroup.Fields.MODELGROUPNAME,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Model Group Name",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowAccess,
            False,
            False,
            False,
            True,
            50,
            Nothing,
            Nothing,
            "Service Contracts")
      ' This is the only BooleanLabel column on the screen with AllowAccess. Every other visible
      ' BooleanLabel column, including all those in ServiceItemGrid, is AllowDisplayOnly, and the
      ' hidden ones are Hidden.
      ModelGroupGrid_Columns.IsActive = New Controls.Grids.GridColumn(DAL.Silos.ModelGroup.Fields.ISACTIVE,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Active?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowAccess,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            True,
            Drawing.ContentAlignment.MiddleCenter)
      ' Default is AllowDisplayOnly, while Active beside it is AllowAccess. Active also passes
      ' True in the eighteenth argument, where this column passes Nothing.
      ModelGroupGrid_Columns.IsDefault = New Controls.Grids.GridColumn(DAL.Silos.ModelGroup.Fields.ISDEFAULT,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Default?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ModelGroupGrid_Columns.DeleteButton = New Controls.Grids.GridColumn("MODELGROUPGRID_DELETEBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            "X",
            22,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            False,
            True,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts")
      ' This call differs from ServiceContractModelGrid's only by the True in the fifth boolean
      ' flag, after the permission type.
      ModelGroupGrid = New Controls.Grids.Grid("ModelGroupGrid", GetType(ModelGroupGrid_Columns), DAL.Silos.ModelGroup.Fields.MODELGROUPID, PermissionType.AllowAccess, False, False, False, False, True, False, "Service Contracts", True, Nothing, Nothing, Nothing, False, False)
      ModelGroupItemGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupItemGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupItemGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupItemGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupItemGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupItemGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' ClientID and IsServiceContractModelGroup are the two hidden columns ModelGroupItemGrid
      ' shares with ModelGroupGrid. This grid's own key, MODELGROUPITEMID, follows them in
      ' alphabetical order.
      ModelGroupItemGrid_Columns.ClientID = New Controls.Grids.GridColumn(DAL.Silos.ModelGroupItem.Fields.CLIENTID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupItemGrid_Columns.IsServiceContractModelGroup = New Controls.Grids.GridColumn(DAL.Silos.ModelGroupItem.Fields.ISSERVICECONTRACTMODELGROUP,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' MODELGROUPITEMID is the key handed to the ModelGroupItemGrid constructor. As in every
      ' grid, removing this hidden column would leave the key field named there with no column
      ' behind it.
      ModelGroupItemGrid_Columns.ModelGroupItemID = New Controls.Grids.GridColumn(DAL.Silos.ModelGroupItem.Fields.MODELGROUPITEMID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ModelGroupItemGrid_Columns.ServiceContractID = New Controls.Grids.GridColumn(DAL.Silos.ModelGroupItem.Fields.SERVICECONTRACTID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' The choices are named by MODELGROUPID and MODELGROUPNAME of ModelGroup, the key and name
      ' fields of ModelGroupGrid on the Model Groups tab.
      ModelGroupItemGrid_Columns.ModelGroupID = New Controls.Grids.GridColumn(DAL.Silos.ModelGroupItem.Fields.MODELGROUPID,
            Controls.Grids.ColumnType.ComboBox_ColumnType,
            "Model Group",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowAccess,
            False,
            False,
            True,
            True,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleLeft,
            DAL.Silos.ModelGroup.Fields.MODELGROUPID,
            DAL.Silos.ModelGroup.Fields.MODELGROUPNAME)
      ' This uses the same "Model" header as the Valid Models grid, but the id and name constants
      ' come from the ServiceContractModel silo, which also feeds ServiceContractModelGrid.
      ModelGroupItemGrid_Columns.AssetModelID = New Controls.Grids.GridColumn(DAL.Silos.ModelGroupItem.Fields.ASSETMODELID,
            Controls.Grids.ColumnType.ComboBox_ColumnType,
            "Model",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowAccess,
            False,
            False,
            True,
            True,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleLeft,
            DAL.Silos.ServiceContractModel.Fields.ASSETMODELID,
            DAL.Silos.ServiceContractModel.Fields.ASSETMODELNAME)
      ModelGroupItemGrid_Columns.DeleteButton = New Controls.Grids.GridColumn("MODELGROUPITEMGRID_DELETEBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            "X",
            22,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            False,
            True,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts")
      ' This uses the same flag values as ServiceContractModelGrid.
      ModelGroupItemGrid = New Controls.Grids.Grid("ModelGroupItemGrid", GetType(ModelGroupItemGrid_Columns), DAL.Silos.ModelGroupItem.Fields.MODELGROUPITEMID, PermissionType.AllowAccess, False, False, False, False, False, False, "Service Contracts", True, Nothing, Nothing, Nothing, False, False)
      ' ServiceItemGrid defines parent columns on ServiceItemGrid_Columns and failure category
      ' columns on ServiceItemGrid_Columns.Child. Only GetType(ServiceItemGrid_Columns) is handed
      ' to the Grid; no separate type is passed for Child.
      ServiceItemGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceItemGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceItemGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceItemGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceItemGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceItemGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' The parent level takes its constants from the ServiceItem_List silo.
      ' ServiceContractModelGrid, ModelGroupGrid and ModelGroupItemGrid use silos without the
      ' _List suffix, so check which silo a grid uses before adding a field constant to it.
      ServiceItemGrid_Columns.ServiceContractID = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.SERVICECONTRACTID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' This column is hidden, yet SERVICEITEMID is both the grid's key field and the parent-side
      ' field named in the ServiceItemGrid constructor.
      ServiceItemGrid_Columns.ServiceItemID = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.SERVICEITEMID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceItemGrid_Columns.ServiceItemTypeID = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.SERVICEITEMTYPEID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' Columns assigned on ServiceItemGrid_Columns.Child take their field constants from
      ' ServiceItemFailureCategory_List, never from ServiceItem_List. Keep new child columns on
      ' Child and on that silo.
      ServiceItemGrid_Columns.Child.ServiceContractID = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.SERVICECONTRACTID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' SERVICEITEMFAILURECATEGORYID is passed to the ServiceItemGrid constructor as the child
      ' key, so this hidden column has to stay.
      ServiceItemGrid_Columns.Child.ServiceItemFailureCategoryID = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.SERVICEITEMFAILURECATEGORYID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' This is the child-side SERVICEITEMID named last in the ServiceItemGrid constructor. It
      ' pairs failure category rows with their service step.
      ServiceItemGrid_Columns.Child.ServiceItemID = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.SERVICEITEMID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' TrafficLightID is the one hidden child column that is neither a key nor named in the Grid
      ' constructor. It exists only on the failure category level.
      ServiceItemGrid_Columns.Child.TrafficLightID = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.TRAFFICLIGHTID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' Both format slots use "n0", so 12 shows as 12 and 1200 as 1,200 in a comma-grouping
      ' culture. The column is AllowDisplayOnly, like every data column in this grid.
      ServiceItemGrid_Columns.SortOrder = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.SORTORDER,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            "Step No",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter,
            Nothing,
            Nothing,
            Nothing,
            "n0",
            "n0")
      ' Step Type is a display-only Text column showing the type's name. Its eleventh argument is
      ' 25, against 50 for Step and 100 for Invoice as.
      ServiceItemGrid_Columns.ServiceItemTypeName = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.SERVICEITEMTYPENAME,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Step Type",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            25,
            Nothing,
            Nothing,
            "Service Contracts")
      ServiceItemGrid_Columns.ServiceItemName = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.SERVICEITEMNAME,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Step",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            50,
            Nothing,
            Nothing,
            "Service Contracts")
      ' Invoice as passes 100 in the eleventh argument, the largest value in that position in this
      ' grid. Across the screen, only the File Name column passes a larger one.
      ServiceItemGrid_Columns.InvoiceLineTypeName = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.INVOICELINETYPENAME,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Invoice as",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            100,
            Nothing,
            Nothing,
            "Service Contracts")
      ' vbNewLine puts the caption on two header lines within the fixed column width of 60. Every
      ' two-line header in this grid uses the same pattern.
      ServiceItemGrid_Columns.IsAutoDestructionApprovedOnCriticalFail = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.ISAUTODESTRUCTIONAPPROVEDONCRITICALFAIL,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Approve Destruction" & vbNewLine & "on Critical Fail?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ' The header reads Report Value/Code? while the field is HASSOFTWARECODE. Trace this column
      ' by its DAL constant rather than by its header text.
      ServiceItemGrid_Columns.HasSoftwareCode = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.HASSOFTWARECODE,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Report" & vbNewLine & "Value/Code?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ' Results Comparison? is the last flag column before Min Diff and Max Diff. Those two are
      ' the only columns in this grid that are 90 wide and aligned MiddleRight.
      ServiceItemGrid_Columns.IsTestResultDiff = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.ISTESTRESULTDIFF,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Results" & vbNewLine & "Comparison?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ' Two format strings end the argument list. The custom one groups thousands and keeps up to
      ' three decimals without padding. With comma grouping and a point decimal, 1234.5 shows as
      ' 1,234.5 and 1234.56789 rounds to 1,234.568. "g3" keeps three significant digits and
      ' switches to exponent form once the integer part is longer than that: 12.345 becomes 12.3
      ' and 1234.5 becomes 1.23E+03.
      ServiceItemGrid_Columns.MinTestResultDiff = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.MINTESTRESULTDIFF,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            "Min Diff" & vbNewLine & "to Pass",
            90,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleRight,
            Nothing,
            Nothing,
            Nothing,
            "#####,###,###,###,##0.###",
            "g3")
      ' This uses the same pair of formats as MinTestResultDiff, so both ends of the pass range
      ' display alike. Change them together.
      ServiceItemGrid_Columns.MaxTestResultDiff = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.MAXTESTRESULTDIFF,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            "Max Diff" & vbNewLine & "to Pass",
            90,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleRight,
            Nothing,
            Nothing,
            Nothing,
            "#####,###,###,###,##0.###",
            "g3")
      ' The parent level's Active? column is display only. The child level defines its own Active?
      ' column further down, taken from the ServiceItemFailureCategory_List silo.
      ServiceItemGrid_Columns.IsActive = New Controls.Grids.GridColumn(DAL.Silos.ServiceItem_List.Fields.ISACTIVE,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Active?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ' Assignment order interleaves the two levels. The child hidden columns follow the parent
      ' hidden ones, these child data columns follow the parent data columns, and the child's >>
      ' button comes between the parent's X and the up and down buttons.
      ServiceItemGrid_Columns.Child.FailureCode = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.FAILURECODE,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Failure Code",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            50,
            Nothing,
            Nothing,
            "Service Contracts")
      ServiceItemGrid_Columns.Child.FailureCategoryName = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.FAILURECATEGORYNAME,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Failure Category",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            50,
            Nothing,
            Nothing,
            "Service Contracts")
      ServiceItemGrid_Columns.Child.FailureTypeName = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.FAILURETYPENAME,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Failure Type",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            25,
            Nothing,
            Nothing,
            "Service Contracts")
      ServiceItemGrid_Columns.Child.IsRepairable = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.ISREPAIRABLE,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Repairable" & vbNewLine & "Failure?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ' The header Photo Req On Failure? is shorter than its field,
      ' ISPHOTOREQONNONREPAIRABLEFAILURE, which also names non-repairable failures. The header
      ' alone does not show that.
      ServiceItemGrid_Columns.Child.IsPhotoReqOnNonRepairableFailure = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.ISPHOTOREQONNONREPAIRABLEFAILURE,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Photo Req" & vbNewLine & "On Failure?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ' Warranty Failure? is followed by Warranty Years, the only visible Numeric column on the
      ' child level.
      ServiceItemGrid_Columns.Child.IsWarranty = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.ISWARRANTY,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Warranty" & vbNewLine & "Failure?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ' "################0" prints whole numbers with no group separator, so 1234 shows as 1234
      ' and 3 as 3. "d0" gives the same digits for an integral value.
      ServiceItemGrid_Columns.Child.WarrantyYear = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.WARRANTYYEAR,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            "Warranty" & vbNewLine & "Years",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter,
            Nothing,
            Nothing,
            Nothing,
            "################0",
            "d0")
      ' Three Invoice As flags follow: Major Repair, Paint Repair (Boss) and Paint Repair
      ' (Cannister). Each is a separate BooleanLabel column, so nothing in this constructor makes
      ' them exclusive of one another.
      ServiceItemGrid_Columns.Child.IsInvoiceAsMajorRepair = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.ISINVOICEASMAJORREPAIR,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Invoice As" & vbNewLine & "Major Repair?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ServiceItemGrid_Columns.Child.IsInvoiceAsPaintRepairBoss = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.ISINVOICEASPAINTREPAIRBOSS,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Invoice As" & vbNewLine & "Paint Repair (Boss)?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ServiceItemGrid_Columns.Child.IsInvoiceAsPaintRepairCannister = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.ISINVOICEASPAINTREPAIRCANNISTER,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Invoice As" & vbNewLine & "Paint Repair (Cannister)?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ServiceItemGrid_Columns.Child.IsActive = New Controls.Grids.GridColumn(DAL.Silos.ServiceItemFailureCategory_List.Fields.ISACTIVE,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            "Active?",
            60,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts",
            Controls.Grids.ColumnSummaryType.None,
            Nothing,
            False,
            Nothing,
            Drawing.ContentAlignment.MiddleCenter)
      ' Add Failure Category is assigned on ServiceItemGrid_Columns, the parent level, even though
      ' it concerns failure categories. At width 148 it is the widest button column on the screen.
      ServiceItemGrid_Columns.AddServiceItemFailureCategoryButton = New Controls.Grids.GridColumn("SERVICEITEMGRID_ADDSERVICEITEMFAILURECATEGORYBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            "Add Failure Category",
            148,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            False,
            True,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts")
      ' The >> edit buttons, here and on the child level, pass True in the seventh argument. The
      ' Add Failure Category and X buttons pass False there.
      ServiceItemGrid_Columns.EditServiceItemButton = New Controls.Grids.GridColumn("SERVICEITEMGRID_EDITSERVICEITEMBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            ">>",
            29,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            True,
            True,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts")
      ServiceItemGrid_Columns.DeleteButton = New Controls.Grids.GridColumn("SERVICEITEMGRID_DELETEBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            "X",
            22,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            False,
            True,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts")
      ' This button has the same settings as the parent's >> edit button but is assigned on Child,
      ' so it belongs to the failure category level.
      ServiceItemGrid_Columns.Child.EditServiceItemFailureCategoryButton = New Controls.Grids.GridColumn("SERVICEITEMGRID_EDITSERVICEITEMFAILURECATEGORYBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            ">>",
            29,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            True,
            True,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts")
      ' The up and down buttons use the short GridColumn overload and pass no security group.
      ' Every other button column in this file passes "Service Contracts". The up caption is a
      ' single character built from a code point with Convert.ToChar. The down caption is the
      ' plain letter "V". Both columns are 21 wide and pinned right.
      ServiceItemGrid_Columns.COLUMN_SORTORDERUPBUTTON = New Controls.Grids.GridColumn("COLUMN_SORTORDERUPBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            CStr(Convert.ToChar(581)),
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            False,
            False,
            False,
            False,
            Nothing)
      ' Up is built before down. Both pass False in all four boolean arguments, unlike every other
      ' button column, each of which sets at least one of the seventh and eighth to True.
      ServiceItemGrid_Columns.COLUMN_SORTORDERDOWNBUTTON = New Controls.Grids.GridColumn("COLUMN_SORTORDERDOWNBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            "V",
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            False,
            False,
            False,
            False,
            Nothing)
      ' This is the only grid whose last DAL arguments are not Nothing. They name the child key
      ' SERVICEITEMFAILURECATEGORYID, then SERVICEITEMID of ServiceItem_List, then SERVICEITEMID
      ' of ServiceItemFailureCategory_List. Each of those three fields has a hidden column defined
      ' above, on ServiceItemGrid_Columns or on ServiceItemGrid_Columns.Child. Removing one of
      ' those columns leaves a field named here without a column. All six boolean flags after the
      ' permission type differ from the other grids: they are True, True, False, True, True, True.
      ServiceItemGrid = New Controls.Grids.Grid("ServiceItemGrid", GetType(ServiceItemGrid_Columns), DAL.Silos.ServiceItem_List.Fields.SERVICEITEMID, PermissionType.AllowAccess, True, True, False, True, True, True, "Service Contracts", False, DAL.Silos.ServiceItemFailureCategory_List.Fields.SERVICEITEMFAILURECATEGORYID, DAL.Silos.ServiceItem_List.Fields.SERVICEITEMID, DAL.Silos.ServiceItemFailureCategory_List.Fields.SERVICEITEMID, False, False)
      ' ServiceContractItemGrid, the fifth grid, has no button columns at all. After the six
      ' helpers come four hidden columns and four display-only Text columns.
      ServiceContractItemGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractItemGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractItemGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractItemGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractItemGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractItemGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' The quarantine grid keeps ISACTIVE and ISNOTACTIVE as two separate hidden columns,
      ' alongside the separate "Active Only?" and "Inactive Only?" filter checkboxes.
      ServiceContractItemGrid_Columns.IsActive = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractItem_List.Fields.ISACTIVE,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractItemGrid_Columns.IsNotActive = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractItem_List.Fields.ISNOTACTIVE,
            Controls.Grids.ColumnType.BooleanLabel_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractItemGrid_Columns.ServiceContractID = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractItem_List.Fields.SERVICECONTRACTID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' SERVICECONTRACTITEMID is the key handed to the ServiceContractItemGrid constructor, so
      ' this hidden column has to stay with it.
      ServiceContractItemGrid_Columns.ServiceContractItemID = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractItem_List.Fields.SERVICECONTRACTITEMID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' Every visible data column of the quarantine grid is AllowDisplayOnly.
      ServiceContractItemGrid_Columns.AssetSerialNo = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractItem_List.Fields.ASSETSERIALNO,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Serial No",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            25,
            Nothing,
            Nothing,
            "Service Contracts")
      ' This Asset Type column reads ASSETTYPENAME from ServiceContractItem_List. The contract's
      ' own Asset Type is shown separately in the display-only AssetTypeNameTextBox among the main
      ' fields.
      ServiceContractItemGrid_Columns.AssetTypeName = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractItem_List.Fields.ASSETTYPENAME,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Asset Type",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            25,
            Nothing,
            Nothing,
            "Service Contracts")
      ' Added By and Removed By are Text columns from ADDEDTEXT and REMOVEDTEXT. All four visible
      ' columns of this grid pass 25 in the eleventh argument.
      ServiceContractItemGrid_Columns.AddedText = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractItem_List.Fields.ADDEDTEXT,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Added By",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            25,
            Nothing,
            Nothing,
            "Service Contracts")
      ServiceContractItemGrid_Columns.RemovedText = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractItem_List.Fields.REMOVEDTEXT,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Removed By",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            25,
            Nothing,
            Nothing,
            "Service Contracts")
      ' This uses the same flags as ModelGroupGrid, except that the flag after "Service Contracts"
      ' is False here.
      ServiceContractItemGrid = New Controls.Grids.Grid("ServiceContractItemGrid", GetType(ServiceContractItemGrid_Columns), DAL.Silos.ServiceContractItem_List.Fields.SERVICECONTRACTITEMID, PermissionType.AllowAccess, False, False, False, False, True, False, "Service Contracts", False, Nothing, Nothing, Nothing, False, False)
      ' ServiceContractFileGrid is the sixth and last grid, keyed on SERVICECONTRACTFILEID. Its
      ' helper block is identical to the other five.
      ServiceContractFileGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractFileGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractFileGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractFileGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractFileGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractFileGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT",
            Controls.Grids.ColumnType.Text_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' FileRefID is hidden beside the file's own key. The visible File Name column reads
      ' FILEREFFULLNAME, so both the id and the shown name come from FileRef fields.
      ServiceContractFileGrid_Columns.FileRefID = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractFile.Fields.FILEREFID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractFileGrid_Columns.ServiceContractFileID = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractFile.Fields.SERVICECONTRACTFILEID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ServiceContractFileGrid_Columns.ServiceContractID = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractFile.Fields.SERVICECONTRACTID,
            Controls.Grids.ColumnType.Numeric_ColumnType,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.Hidden,
            False,
            False,
            False,
            False,
            Nothing)
      ' File Name passes 1035 in the eleventh argument, far above the 25 of Last Updated and above
      ' every other value in that position on the screen.
      ServiceContractFileGrid_Columns.FileRefFullName = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractFile.Fields.FILEREFFULLNAME,
            Controls.Grids.ColumnType.Text_ColumnType,
            "File Name",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            1035,
            Nothing,
            Nothing,
            "Service Contracts")
      ServiceContractFileGrid_Columns.LastUpdatedText = New Controls.Grids.GridColumn(DAL.Silos.ServiceContractFile.Fields.LASTUPDATEDTEXT,
            Controls.Grids.ColumnType.Text_ColumnType,
            "Last Updated",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            PermissionType.AllowDisplayOnly,
            False,
            False,
            False,
            False,
            25,
            Nothing,
            Nothing,
            "Service Contracts")
      ' Open >> passes True then False in the seventh and eighth arguments, the reverse of the X
      ' delete columns.
      ServiceContractFileGrid_Columns.ExtOpenFileButton = New Controls.Grids.GridColumn("SERVICECONTRACTFILEGRID_EXTOPENFILEBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            "Open >>",
            62,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            True,
            False,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts")
      ServiceContractFileGrid_Columns.DeleteButton = New Controls.Grids.GridColumn("SERVICECONTRACTFILEGRID_DELETEBUTTON",
            Controls.Grids.ColumnType.Button_ColumnType,
            "X",
            22,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            PermissionType.AllowAccess,
            False,
            True,
            False,
            False,
            Nothing,
            Nothing,
            Nothing,
            "Service Contracts")
      ' This uses the same flags as ServiceContractModelGrid, except that the flag after "Service
      ' Contracts" is False here.
      ServiceContractFileGrid = New Controls.Grids.Grid("ServiceContractFileGrid", GetType(ServiceContractFileGrid_Columns), DAL.Silos.ServiceContractFile.Fields.SERVICECONTRACTFILEID, PermissionType.AllowAccess, False, False, False, False, False, False, "Service Contracts", False, Nothing, Nothing, Nothing, False, False)
      ' The TabStrip receives only this list, so a Tab built above but left out of it never
      ' reaches the strip. The list follows the order in which the tabs are built above, so keep
      ' the two in step when inserting a tab. The trailing "Main" is the Name given to MainTab,
      ' not its Caption ("Main Details"). Renaming that tab means changing both strings together.
      Tabs = New TabStrip(New List(Of Tab)({MainTab, ServiceContract_CheckInTab, ServiceContractModelTab,
                                            ModelGroupTab, ModelGroupItemTab, ServiceItemTab, ServiceContractItemTab,
                                            ServiceContractFileTab}), "Main")
      ' ShowTabNav and UseCustomKeyHandlers run only once the strip holds all eight tabs. Keep
      ' both calls after the TabStrip is built.
      Tabs.ShowTabNav()
      ' This is the only read of _cfg in the constructor, which is why the field is set on the
      ' very first line.
      Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#End Region

  End Class

End Namespace
