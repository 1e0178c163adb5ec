' Works out the current state of the client details screen and turns it into permissions for each
' field, button, tab and tab save button. RefreshState makes three passes over the controls in
' _cfg.Fields. First it resets each control's state permission. Then it assigns a restriction
' wherever a flag on the state object from GetState is set. Finally it applies the result to the
' controls. The state is kept in the class field _currentState, which the rest of this partial
' class shares. Save buttons are handled only for the tab selected at the time, and a restricted
' tab that is on screen is switched away from through SelectDefaultTab. Any exception aborts the
' screen through _cfg and MainForm.
Option Explicit On
Option Strict On
Option Infer Off

Imports RalnoRo.DB.Sql
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Enums

Namespace Client.Details

Partial Public Class BusinessLogic

    ''' <summary>
    ''' Recomputes and applies state permissions for the whole screen, and each call starts by
    ''' resetting them. No control gets two different restrictions: where several flags target the
    ''' same control, they all assign the same value, so the order of the flag checks does not
    ''' change the outcome. For example, with Add and HasNoServiceContract both true,
    ''' ClientAssetModelTab is set to readonly by its Add block and again by its no-contract block,
    ''' and ends up readonly either way.
    ''' </summary>
    Public Sub RefreshState()
        'PURPOSE: Set the state of each field based on some criteria
        Try
            ' While a tab filter refresh is running, the method returns before GetState is called,
            ' so _currentState and every control's permissions stay as they were. The Finally
            ' block still runs on this exit.
            If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
            With _cfg.Fields
                ' GetState is called once per refresh, and every flag check below reads this one
                ' stored state object rather than calling it again.
                _currentState = GetState()

                'reset states, otherwise we get odd results due to slightly different code paths
                .MainTab.ControlPermissions.ResetState()
                ' Every tab is reset, selected or not. The blocks below only ever assign
                ' restrictions and never lift them, so without this reset a tab made readonly
                ' while Add was set would stay readonly after the flag turned false.
                .ContactTab.ControlPermissions.ResetState()
                .InvoiceSettingsTab.ControlPermissions.ResetState()
                .ClientInvoiceLineTypeTab.ControlPermissions.ResetState
                .ClientInvoiceGroupTab.ControlPermissions.ResetState
                .ClientAssetModelTab.ControlPermissions.ResetState
                .ClientBadgeLabelTab.ControlPermissions.ResetState
                .ClientAssetTypeTab.ControlPermissions.ResetState
                .ModelGroup_ForeignAssetTab.ControlPermissions.ResetState
                .ModelGroupItem_ForeignAssetTab.ControlPermissions.ResetState
                .ModelGroup_RepatAssetTab.ControlPermissions.ResetState
                .ModelGroupItem_RepatAssetTab.ControlPermissions.ResetState
                ' Save buttons are reset only for the tab selected at this moment, and that tab
                ' also gets a second reset here. This method leaves the save buttons of other tabs
                ' untouched. SelectedTab is compared with each tab's Name.
                If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .ContactTab.Name Then .ContactTab.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsTab.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsSaveButton.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .ClientInvoiceLineTypeTab.Name Then .ClientInvoiceLineTypeTab.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ClientInvoiceLineTypeTab.Name Then .ClientInvoiceLineTypeSaveButton.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ClientInvoiceGroupTab.Name Then .ClientInvoiceGroupTab.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ClientInvoiceGroupTab.Name Then .ClientInvoiceGroupSaveButton.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ClientAssetModelTab.Name Then .ClientAssetModelTab.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ClientAssetModelTab.Name Then .ClientAssetModelSaveButton.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ClientBadgeLabelTab.Name Then .ClientBadgeLabelTab.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ClientBadgeLabelTab.Name Then .ClientBadgeLabelSaveButton.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .ClientAssetTypeTab.Name Then .ClientAssetTypeTab.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ClientAssetTypeTab.Name Then .ClientAssetTypeSaveButton.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ModelGroup_ForeignAssetTab.Name Then .ModelGroup_ForeignAssetTab.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ModelGroup_ForeignAssetTab.Name Then .ModelGroup_ForeignAssetSaveButton.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ModelGroupItem_ForeignAssetTab.Name Then .ModelGroupItem_ForeignAssetTab.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ModelGroupItem_ForeignAssetTab.Name Then .ModelGroupItem_ForeignAssetSaveButton.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ModelGroup_RepatAssetTab.Name Then .ModelGroup_RepatAssetTab.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ModelGroup_RepatAssetTab.Name Then .ModelGroup_RepatAssetSaveButton.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ModelGroupItem_RepatAssetTab.Name Then .ModelGroupItem_RepatAssetTab.ControlPermissions.ResetState
                If .Tabs.SelectedTab = .ModelGroupItem_RepatAssetTab.Name Then .ModelGroupItem_RepatAssetSaveButton.ControlPermissions.ResetState
                ' The individual fields and the delete, edit-address and view-service-contract
                ' buttons are reset no matter which tab is shown.
                .ClientNameTextBox.ControlPermissions.ResetState()
                .ClientRefTextBox.ControlPermissions.ResetState()
                .ClientTextTextBox.ControlPermissions.ResetState()
                .IsActiveCheckBox.ControlPermissions.ResetState()
                .IsForeignAssetCheckInPhotoReqCheckBox.ControlPermissions.ResetState()
                .IsMixedRepatStockCageCheckBox.ControlPermissions.ResetState()
                .TrackingCodePrefixTextBox.ControlPermissions.ResetState()
                .DeleteButton.ControlPermissions.ResetState()
                .Main_EditAddressButton.ControlPermissions.ResetState()
                .Main_ViewServiceContractButton.ControlPermissions.ResetState()

                'Set state permissions
                If _currentState.IsUnknown Then .ClientNameTextBox.ControlPermissions.StatePermissionType = PermissionType.noPermission
                If _currentState.IsUnknown Then .ClientRefTextBox.ControlPermissions.StatePermissionType = PermissionType.noPermission
                ' ClientTextTextBox is the most restricted field, since Add, IsNotOwner and
                ' IsUnknown each set it to noPermission. Name, reference and the three check boxes
                ' respond only to IsUnknown, so they stay editable when adding or when the user is
                ' not the owner.
                If _currentState.Add Then .ClientTextTextBox.ControlPermissions.StatePermissionType = PermissionType.noPermission
                If _currentState.IsNotOwner Then .ClientTextTextBox.ControlPermissions.StatePermissionType = PermissionType.noPermission
                If _currentState.IsUnknown Then .ClientTextTextBox.ControlPermissions.StatePermissionType = PermissionType.noPermission
                If _currentState.IsUnknown Then .IsActiveCheckBox.ControlPermissions.StatePermissionType = PermissionType.noPermission
                If _currentState.IsUnknown Then .IsForeignAssetCheckInPhotoReqCheckBox.ControlPermissions.StatePermissionType = PermissionType.noPermission
                If _currentState.IsUnknown Then .IsMixedRepatStockCageCheckBox.ControlPermissions.StatePermissionType = PermissionType.noPermission
                ' The tracking code prefix is blocked when there is no service contract or the
                ' client is unknown. Both lines assign noPermission, so either flag alone is
                ' enough.
                If _currentState.HasNoServiceContract Then .TrackingCodePrefixTextBox.ControlPermissions.StatePermissionType = PermissionType.noPermission
                If _currentState.IsUnknown Then .TrackingCodePrefixTextBox.ControlPermissions.StatePermissionType = PermissionType.noPermission
                ' Each tab block follows the same three steps. It marks the tab readonly, moves
                ' off the tab with SelectDefaultTab(False) if it is on screen, and restricts the
                ' tab's save button only if that tab is still selected after the call. For
                ' example, with Add set and ContactTab selected, if SelectDefaultTab moves the
                ' selection elsewhere, the next check is false and ContactSaveButton keeps the
                ' state it got from its reset above.
                If _currentState.Add Then
                    .ContactTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ContactTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                ' In the Add state, all eleven tabs other than the main tab become readonly
                ' through these blocks, so while adding, only the main tab has no state
                ' restriction.
                If _currentState.Add Then
                    .InvoiceSettingsTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.Add Then
                    .ClientInvoiceLineTypeTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientInvoiceLineTypeTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientInvoiceLineTypeTab.Name Then .ClientInvoiceLineTypeSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.Add Then
                    .ClientInvoiceGroupTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientInvoiceGroupTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientInvoiceGroupTab.Name Then .ClientInvoiceGroupSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If

                If _currentState.Add Then
                    .ClientAssetModelTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientAssetModelTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientAssetModelTab.Name Then .ClientAssetModelSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.Add Then
                    .ClientBadgeLabelTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientBadgeLabelTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientBadgeLabelTab.Name Then .ClientBadgeLabelSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.Add Then
                    .ClientAssetTypeTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientAssetTypeTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientAssetTypeTab.Name Then .ClientAssetTypeSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If

                If _currentState.Add Then
                    .ModelGroup_ForeignAssetTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ModelGroup_ForeignAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ModelGroup_ForeignAssetTab.Name Then .ModelGroup_ForeignAssetSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.Add Then
                    .ModelGroupItem_ForeignAssetTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ModelGroupItem_ForeignAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ModelGroupItem_ForeignAssetTab.Name Then .ModelGroupItem_ForeignAssetSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.Add Then
                    .ModelGroup_RepatAssetTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ModelGroup_RepatAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ModelGroup_RepatAssetTab.Name Then .ModelGroup_RepatAssetSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.Add Then
                    .ModelGroupItem_RepatAssetTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ModelGroupItem_RepatAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ModelGroupItem_RepatAssetTab.Name Then .ModelGroupItem_RepatAssetSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If

                'readonly only with no service contract
                If _currentState.HasNoServiceContract Then
                    ' With no service contract, the asset model tab, the asset type tab and the
                    ' two foreign-asset model group tabs become readonly. The repat model group
                    ' tabs are not in this set; they are restricted only by Add or IsNotOwner.
                    .ClientAssetModelTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientAssetModelTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientAssetModelTab.Name Then .ClientAssetModelSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.HasNoServiceContract Then
                    .ClientAssetTypeTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientAssetTypeTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientAssetTypeTab.Name Then .ClientAssetTypeSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.HasNoServiceContract Then
                    .ModelGroup_ForeignAssetTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ModelGroup_ForeignAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ModelGroup_ForeignAssetTab.Name Then .ModelGroup_ForeignAssetSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.HasNoServiceContract Then
                    .ModelGroupItem_ForeignAssetTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ModelGroupItem_ForeignAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ModelGroupItem_ForeignAssetTab.Name Then .ModelGroupItem_ForeignAssetSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                ' The invoice tabs use the combined flag, so when there is no service contract but
                ' the not-manufacturer part of the flag is false, the invoice settings, invoice
                ' line type and invoice group tabs keep no state restriction.
                If _currentState.HasNoServiceContractAndIsNotManufacturer Then
                    .InvoiceSettingsTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.HasNoServiceContractAndIsNotManufacturer Then
                    .ClientInvoiceLineTypeTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientInvoiceLineTypeTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientInvoiceLineTypeTab.Name Then .ClientInvoiceLineTypeSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.HasNoServiceContractAndIsNotManufacturer Then
                    .ClientInvoiceGroupTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientInvoiceGroupTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientInvoiceGroupTab.Name Then .ClientInvoiceGroupSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If

                'Readonly if not the owner
                If _currentState.IsNotOwner Then
                    ' IsNotOwner restricts the asset type tab and both repat model group tabs. The
                    ' foreign-asset model group tabs and the invoice tabs are not affected by this
                    ' flag.
                    .ClientAssetTypeTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientAssetTypeTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientAssetTypeTab.Name Then .ClientAssetTypeSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.IsNotOwner Then
                    .ModelGroup_RepatAssetTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ModelGroup_RepatAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ModelGroup_RepatAssetTab.Name Then .ModelGroup_RepatAssetSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.IsNotOwner Then
                    .ModelGroupItem_RepatAssetTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ModelGroupItem_RepatAssetTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ModelGroupItem_RepatAssetTab.Name Then .ModelGroupItem_RepatAssetSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If

                'Only show enabled contact or badge tab for unknown client ie client not selected
                If _currentState.IsUnknown Then
                    ' The unknown state makes the contact and badge label tabs readonly and moves
                    ' off either one if it is on screen, in the same way as the other tab blocks.
                    .ContactTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ContactTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.IsUnknown Then
                    .ClientBadgeLabelTab.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                    If .Tabs.SelectedTab = .ClientBadgeLabelTab.Name Then .Tabs.SelectDefaultTab(False)
                    If .Tabs.SelectedTab = .ClientBadgeLabelTab.Name Then .ClientBadgeLabelSaveButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                End If
                If _currentState.IsUnknown Then
                    ' Unlike the other tabs, the main tab gets noPermission rather than readonly,
                    ' and SelectDefaultTab is not called for it, so the main tab can stay
                    ' selected. Its save button is restricted only when the main tab is the one
                    ' selected.
                    .MainTab.ControlPermissions.StatePermissionType = PermissionType.noPermission
                    If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.noPermission
                End If

                'disable delete for adds
                If _currentState.Add Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission

                ' The edit-address button is restricted only for an unknown client. The
                ' view-service-contract button becomes readonly under Add, IsNotOwnerOrInstaller
                ' or IsUnknown, and all three lines assign the same value.
                If _currentState.IsUnknown Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                If _currentState.Add Then .Main_ViewServiceContractButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                If _currentState.IsNotOwnerOrInstaller Then .Main_ViewServiceContractButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission
                If _currentState.IsUnknown Then .Main_ViewServiceContractButton.ControlPermissions.StatePermissionType = PermissionType.readonlyPermission

                'Apply state permissions
                .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
                ' Applying starts only after every flag check has run, so each control is applied
                ' once with its final StatePermissionType rather than once for each matching flag.
                .ClientRefTextBox.ControlPermissions.ApplyPermissionType()
                .ClientTextTextBox.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                .IsForeignAssetCheckInPhotoReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsMixedRepatStockCageCheckBox.ControlPermissions.ApplyPermissionType()
                .TrackingCodePrefixTextBox.ControlPermissions.ApplyPermissionType()
                .DeleteButton.ControlPermissions.ApplyPermissionType()
                .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
                .Main_ViewServiceContractButton.ControlPermissions.ApplyPermissionType()
                ' All twelve tabs are applied whether or not they are shown, so a restriction set
                ' above takes effect on a tab even while another tab is selected.
                .MainTab.ControlPermissions.ApplyPermissionType()
                .ContactTab.ControlPermissions.ApplyPermissionType()
                .InvoiceSettingsTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceLineTypeTab.ControlPermissions.ApplyPermissionType
                .ClientInvoiceGroupTab.ControlPermissions.ApplyPermissionType
                .ClientAssetModelTab.ControlPermissions.ApplyPermissionType()
                .ClientBadgeLabelTab.ControlPermissions.ApplyPermissionType()
                .ClientAssetTypeTab.ControlPermissions.ApplyPermissionType()
                .ModelGroup_ForeignAssetTab.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_ForeignAssetTab.ControlPermissions.ApplyPermissionType()
                .ModelGroup_RepatAssetTab.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_RepatAssetTab.ControlPermissions.ApplyPermissionType()

                ' SelectedTab is read again here, after any switch made by SelectDefaultTab above,
                ' so this pass applies the tab now on screen and its save button. That tab gets a
                ' second apply after the one in the list above. For example, with Add set and
                ' InvoiceSettingsTab selected at the start, a switch means
                ' InvoiceSettingsSaveButton is not applied here, and the pair for the newly
                ' selected tab is applied instead.
                If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ContactTab.Name Then .ContactTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ContactTab.Name Then .ContactSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .InvoiceSettingsTab.Name Then .InvoiceSettingsSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientInvoiceLineTypeTab.Name Then .ClientInvoiceLineTypeTab.ControlPermissions.ApplyPermissionType
                If .Tabs.SelectedTab = .ClientInvoiceLineTypeTab.Name Then .ClientInvoiceLineTypeSaveButton.ControlPermissions.ApplyPermissionType
                If .Tabs.SelectedTab = .ClientInvoiceGroupTab.Name Then .ClientInvoiceGroupTab.ControlPermissions.ApplyPermissionType
                If .Tabs.SelectedTab = .ClientInvoiceGroupTab.Name Then .ClientInvoiceGroupSaveButton.ControlPermissions.ApplyPermissionType
                If .Tabs.SelectedTab = .ClientAssetModelTab.Name Then .ClientAssetModelTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientAssetModelTab.Name Then .ClientAssetModelSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientBadgeLabelTab.Name Then .ClientBadgeLabelTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientBadgeLabelTab.Name Then .ClientBadgeLabelSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientAssetTypeTab.Name Then .ClientAssetTypeTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientAssetTypeTab.Name Then .ClientAssetTypeSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ModelGroup_ForeignAssetTab.Name Then .ModelGroup_ForeignAssetTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ModelGroup_ForeignAssetTab.Name Then .ModelGroup_ForeignAssetSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ModelGroupItem_ForeignAssetTab.Name Then .ModelGroupItem_ForeignAssetTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ModelGroupItem_ForeignAssetTab.Name Then .ModelGroupItem_ForeignAssetSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ModelGroup_RepatAssetTab.Name Then .ModelGroup_RepatAssetTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ModelGroup_RepatAssetTab.Name Then .ModelGroup_RepatAssetSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ModelGroupItem_RepatAssetTab.Name Then .ModelGroupItem_RepatAssetTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ModelGroupItem_RepatAssetTab.Name Then .ModelGroupItem_RepatAssetSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch eScreen As GALROREN.Common.Structures.ScreenDataException
            ' A ScreenDataException carries its own parameter text and user-facing message, and
            ' these are passed to SetAbortAndClose together with the method name.
            _cfg.SetAbortAndClose(eScreen, eScreen.Message, eScreen.ParameterText, eScreen.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "RefreshState")
        Catch ex As Exception
            ' Any other exception goes to SetAbortAndClose with only the exception and the method
            ' name, so the message, parameter text and user message arguments keep their defaults.
            _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "RefreshState")
        Finally
            ' Finally runs on every exit, including the early Exit Sub and a normal finish.
            ' ScreenCriticalError is therefore called whenever IsAbortAndClose is true at this
            ' point, whether the catch blocks here led to it or it was already true before this
            ' call.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
End Class

End Namespace
