' Recomputes the service contract screen's current state and turns it into visibility and
' accessibility settings for the screen's tabs, fields, buttons and save buttons. RefreshState
' runs three passes in a fixed order: it resets each control's permissions, lets state rules
' assign restrictions, then applies the result to the controls. Tabs that become inaccessible
' while selected make the tab strip fall back to its default tab, which changes which save buttons
' the later passes touch. Any failure is recorded on the shared configuration object, and the
' Finally block hands it to the main form as a critical screen error.
Option Strict On
Option Explicit On
Option Infer Off

Imports GALROREN.Common

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures

Imports GALROREN.Main.DAO
Imports GALROREN.Main.DTO


Namespace ServiceContract.Details

  Partial Public Class BusinessLogic

    ''' <summary>
    ''' The reset, rule and apply passes must stay in this order. A rule written before its
    ''' control's reset could be lost, and a control applied before its rules have run would show
    ''' the previous refresh's outcome.
    ''' </summary>
    Public Sub RefreshState()

      ' The whole body sits inside one Try, so both expected screen data errors and unexpected
      ' exceptions end in the same abort path instead of escaping to the caller.
      Try

        ' Skips the refresh while a tab filter refresh is running. The Return is inside the Try,
        ' so the Finally block still runs and still checks IsAbortAndClose.
        If _Cfg.IsScreenTabFilterRefreshInProgress Then Return

        With _Cfg.Fields

          ' The state is fetched once per refresh and kept in a field. Every rule below reads this
          ' snapshot rather than querying again, so all controls are judged against the same
          ' state.
          _CurrentState = GetState()

          ' All tab permission objects are reset whether or not the tab is selected. Save buttons
          ' are only reset below when their own tab is the one selected.
          .MainTab.ControlPermissions.ResetState()

          .ServiceContract_CheckInTab.ControlPermissions.ResetState()

          .ServiceContractModelTab.ControlPermissions.ResetState()

          .ModelGroupTab.ControlPermissions.ResetState()

          .ModelGroupItemTab.ControlPermissions.ResetState()

          .ServiceItemTab.ControlPermissions.ResetState()

          .ServiceContractItemTab.ControlPermissions.ResetState()

          .ServiceContractFileTab.ControlPermissions.ResetState()

          ' Each selected-tab check reads Tabs.SelectedTab at this moment, before any rule can
          ' switch the selection to the default tab.
          If .Tabs.SelectedTab = .ServiceContract_CheckInTab.Name Then
            .ServiceContract_CheckInTab.ControlPermissions.ResetState()
          End If

          ' The save button for a tab is reset only while that tab is selected. A save button on a
          ' tab that is not showing is left untouched in this pass.
          If .Tabs.SelectedTab = .ServiceContract_CheckInTab.Name Then
            .ServiceContract_CheckInSaveButton.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ServiceContractModelTab.Name Then
            .ServiceContractModelTab.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ServiceContractModelTab.Name Then
            .ServiceContractModelSaveButton.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ModelGroupTab.Name Then
            .ModelGroupTab.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ModelGroupTab.Name Then
            .ModelGroupSaveButton.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ModelGroupItemTab.Name Then
            .ModelGroupItemTab.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ModelGroupItemTab.Name Then
            .ModelGroupItemSaveButton.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ServiceItemTab.Name Then
            .ServiceItemTab.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ServiceItemTab.Name Then
            .ServiceItemSaveButton.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ServiceContractItemTab.Name Then
            .ServiceContractItemTab.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ServiceContractFileTab.Name Then
            .ServiceContractFileTab.ControlPermissions.ResetState()
          End If

          If .Tabs.SelectedTab = .ServiceContractFileTab.Name Then
            .ServiceContractFileSaveButton.ControlPermissions.ResetState()
          End If

          ' Resets every field and button that the rules below may restrict, so each of them
          ' starts the rule pass from whatever ResetState leaves in place.
          .IsDefaultCheckBox.ControlPermissions.ResetState()

          .ServiceContractNameTextBox.ControlPermissions.ResetState()

          .StoreAfterDaysTextBox.ControlPermissions.ResetState()

          .IsAutoDestructionApprovedOnCheckInCheckBox.ControlPermissions.ResetState()

          .IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.ControlPermissions.ResetState()

          .IsBadgeClientReqCheckBox.ControlPermissions.ResetState()

          .IsCannibalisePartsCheckBox.ControlPermissions.ResetState()

          .IsCheckInPhotoReqCheckBox.ControlPermissions.ResetState()

          .IsDestructionApprovalDuringProcessingCheckBox.ControlPermissions.ResetState()

          .IsInServiceTestingCheckBox.ControlPermissions.ResetState()

          .IsLabelClientReqCheckBox.ControlPermissions.ResetState()

          .IsManufacturerReqCheckBox.ControlPermissions.ResetState()

          .IsManufacturerSerialNoReqCheckBox.ControlPermissions.ResetState()

          .IsManufactureYearReqCheckBox.ControlPermissions.ResetState()

          .IsModuleSerialNoReqCheckBox.ControlPermissions.ResetState()

          .IsSIMRecoveryAtDestructionCheckBox.ControlPermissions.ResetState()

          .IsUseCase4CheckBox.ControlPermissions.ResetState()

          .DeleteButton.ControlPermissions.ResetState()

          .ConfirmServiceContractButton.ControlPermissions.ResetState()

          .ExportServiceItemReportButton.ControlPermissions.ResetState()

          .Main_ViewServiceContractAssignmentButton.ControlPermissions.ResetState()

          .Main_ViewAssetButton.ControlPermissions.ResetState()

          .ServiceItem_EditServiceItem_CopyButton.ControlPermissions.ResetState()

          .ServiceContractItem_EditExcelImport_ServiceContractItemButton.ControlPermissions.ResetState()

          .ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton.ControlPermissions.ResetState()

          .ServiceContractItem_EditServiceContractItemImportButton.ControlPermissions.ResetState()

          .ServiceContractItem_ExportServiceContractItemButton.ControlPermissions.ResetState()

          ' The rules only ever assign NotVisible to fields and NotAccessible to tabs and buttons;
          ' none assigns a less restrictive value. When no rule matches, a control keeps its reset
          ' permission.
          If _CurrentState.IsQuarantine Then .IsDefaultCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsConfirmed Then .ServiceContractNameTextBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          ' Two rules on the same control act as an OR because both write the same value.
          ' StoreAfterDaysTextBox is hidden when the state is quarantine, storage, or both.
          If _CurrentState.IsQuarantine Then .StoreAfterDaysTextBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsStorage Then .StoreAfterDaysTextBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsNotDisposal Then .IsAutoDestructionApprovedOnCheckInCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsNotRepatriation Then .IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsDisposal Then .IsBadgeClientReqCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          ' IsCannibalisePartsCheckBox has two hiding rules. It is hidden if either
          ' IsNotDisposalAndIsNotTriageRefurbishment or IsNotTriageRefurbishment is true, and the
          ' order of the two lines does not change the outcome.
          If _CurrentState.IsNotDisposalAndIsNotTriageRefurbishment Then .IsCannibalisePartsCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsNotTriageRefurbishment Then .IsCannibalisePartsCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          ' The check-in photo box is hidden either when IsNotAssetTypeCheckInPhotoReq is set or
          ' when the state is triage refurbishment.
          If _CurrentState.IsNotAssetTypeCheckInPhotoReq Then .IsCheckInPhotoReqCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsTriageRefurbishment Then .IsCheckInPhotoReqCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsNotTriageRefurbishment Then .IsDestructionApprovalDuringProcessingCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsNotDisposalAndIsNotTriageRefurbishment Then .IsInServiceTestingCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsNotTriageRefurbishment Then .IsInServiceTestingCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsDisposal Then .IsLabelClientReqCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          ' The manufacturer-required and manufacture-year-required boxes are both hidden by the
          ' same IsGasRegulator flag, while the manufacturer serial number box depends on
          ' IsDisposal instead.
          If _CurrentState.IsGasRegulator Then .IsManufacturerReqCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsDisposal Then .IsManufacturerSerialNoReqCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsGasRegulator Then .IsManufactureYearReqCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          ' The module serial number and SIM recovery boxes depend on what the state reports as
          ' present. The SIM box can also be hidden by the disposal/triage rule two lines below.
          If _CurrentState.HasNoModuleSerialNo Then .IsModuleSerialNoReqCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.HasNoSIM Then .IsSIMRecoveryAtDestructionCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsNotDisposalAndIsNotTriageRefurbishment Then .IsSIMRecoveryAtDestructionCheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          If _CurrentState.IsNotTriageRefurbishment Then .IsUseCase4CheckBox.ControlPermissions.StatePermissionType = PermissionType.NotVisible

          ' In Add state every secondary tab becomes inaccessible, leaving MainTab as the only tab
          ' with no Add rule here. Each block below follows the same pattern: block the tab, move
          ' away if it is selected, then block its save button if it is still selected.
          If _CurrentState.Add Then

            .ServiceContract_CheckInTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            ' Selecting the default tab here changes what Tabs.SelectedTab returns for every later
            ' check in this method, including the apply pass.
            If .Tabs.SelectedTab = .ServiceContract_CheckInTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

            ' Re-checks the selection after SelectDefaultTab. If the selection moved, this
            ' condition is false and the save button keeps its reset permission. It is then also
            ' skipped in the apply pass, because that pass is gated on the selection at apply
            ' time.
            If .Tabs.SelectedTab = .ServiceContract_CheckInTab.Name Then
              .ServiceContract_CheckInSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible
            End If

          End If

          If _CurrentState.Add Then

            .ServiceContractModelTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            If .Tabs.SelectedTab = .ServiceContractModelTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

            If .Tabs.SelectedTab = .ServiceContractModelTab.Name Then
              .ServiceContractModelSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible
            End If

          End If

          If _CurrentState.Add Then

            .ModelGroupTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            If .Tabs.SelectedTab = .ModelGroupTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

            If .Tabs.SelectedTab = .ModelGroupTab.Name Then
              .ModelGroupSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible
            End If

          End If

          If _CurrentState.Add Then

            .ModelGroupItemTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            If .Tabs.SelectedTab = .ModelGroupItemTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

            If .Tabs.SelectedTab = .ModelGroupItemTab.Name Then
              .ModelGroupItemSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible
            End If

          End If

          If _CurrentState.Add Then

            .ServiceItemTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            If .Tabs.SelectedTab = .ServiceItemTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

            If .Tabs.SelectedTab = .ServiceItemTab.Name Then
              .ServiceItemSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible
            End If

          End If

          ' Only the tab and the selection are handled for ServiceContractItemTab. No save button
          ' step for this tab appears anywhere in this method.
          If _CurrentState.Add Then

            .ServiceContractItemTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            If .Tabs.SelectedTab = .ServiceContractItemTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

          End If

          If _CurrentState.Add Then

            .ServiceContractFileTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            If .Tabs.SelectedTab = .ServiceContractFileTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

            If .Tabs.SelectedTab = .ServiceContractFileTab.Name Then
              .ServiceContractFileSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible
            End If

          End If

          ' A second, independent reason to block the model tab. The outcome is the same
          ' NotAccessible value whether Add, IsAllAssetModel or both are true.
          If _CurrentState.IsAllAssetModel Then

            .ServiceContractModelTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            If .Tabs.SelectedTab = .ServiceContractModelTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

            If .Tabs.SelectedTab = .ServiceContractModelTab.Name Then
              .ServiceContractModelSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible
            End If

          End If

          ' The contract item tab is reachable only in quarantine state, in addition to being
          ' blocked in Add state above.
          If _CurrentState.IsNotQuarantine Then

            .ServiceContractItemTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            If .Tabs.SelectedTab = .ServiceContractItemTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

          End If

          ' The service item tab is blocked outside triage refurbishment and again in storage
          ' state (next block). Either condition alone is enough to make it inaccessible.
          If _CurrentState.IsNotTriageRefurbishment Then

            .ServiceItemTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            If .Tabs.SelectedTab = .ServiceItemTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

            If .Tabs.SelectedTab = .ServiceItemTab.Name Then
              .ServiceItemSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible
            End If

          End If

          If _CurrentState.IsStorage Then

            .ServiceItemTab.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

            If .Tabs.SelectedTab = .ServiceItemTab.Name Then
              .Tabs.SelectDefaultTab(False)
            End If

            If .Tabs.SelectedTab = .ServiceItemTab.Name Then
              .ServiceItemSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible
            End If

          End If

          ' Button rules set NotAccessible rather than NotVisible, and like the field rules they
          ' combine as an OR across repeated lines for the same button.
          If _CurrentState.Add Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.Add Then .ConfirmServiceContractButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          ' The confirm button is blocked in Add state or when the contract is not active.
          If _CurrentState.IsNotActive Then .ConfirmServiceContractButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.Add Then .ExportServiceItemReportButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.IsNotTriageRefurbishment Then .ExportServiceItemReportButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.Add Then .Main_ViewServiceContractAssignmentButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.HasNoSalesOrderLine Then .Main_ViewAssetButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          ' The copy button is blocked once a service item exists or once the contract is
          ' confirmed.
          If _CurrentState.HasServiceItem Then .ServiceItem_EditServiceItem_CopyButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.IsConfirmed Then .ServiceItem_EditServiceItem_CopyButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.HasServiceContractItemImport Then .ServiceContractItem_EditExcelImport_ServiceContractItemButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          ' Inactivity blocks all three import-related buttons regardless of whether an import
          ' exists.
          If _CurrentState.IsNotActive Then .ServiceContractItem_EditExcelImport_ServiceContractItemButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.HasServiceContractItemImport Then .ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.IsNotActive Then .ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.HasNoServiceContractItemImport Then .ServiceContractItem_EditServiceContractItemImportButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          If _CurrentState.IsNotActive Then .ServiceContractItem_EditServiceContractItemImportButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          ' Export of contract items is blocked only when there are none to export. No Add or
          ' activity rule applies to this button here.
          If _CurrentState.HasNoServiceContractItem Then .ServiceContractItem_ExportServiceContractItemButton.ControlPermissions.StatePermissionType = PermissionType.NotAccessible

          ' Apply pass. Each control's computed permission is pushed to the actual control only
          ' now, after every rule has had its chance to write to it.
          .IsDefaultCheckBox.ControlPermissions.ApplyPermissionType()

          .ServiceContractNameTextBox.ControlPermissions.ApplyPermissionType()

          .StoreAfterDaysTextBox.ControlPermissions.ApplyPermissionType()

          .IsAutoDestructionApprovedOnCheckInCheckBox.ControlPermissions.ApplyPermissionType()

          .IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.ControlPermissions.ApplyPermissionType()

          .IsBadgeClientReqCheckBox.ControlPermissions.ApplyPermissionType()

          .IsCannibalisePartsCheckBox.ControlPermissions.ApplyPermissionType()

          .IsCheckInPhotoReqCheckBox.ControlPermissions.ApplyPermissionType()

          .IsDestructionApprovalDuringProcessingCheckBox.ControlPermissions.ApplyPermissionType()

          .IsInServiceTestingCheckBox.ControlPermissions.ApplyPermissionType()

          .IsLabelClientReqCheckBox.ControlPermissions.ApplyPermissionType()

          .IsManufacturerReqCheckBox.ControlPermissions.ApplyPermissionType()

          .IsManufacturerSerialNoReqCheckBox.ControlPermissions.ApplyPermissionType()

          .IsManufactureYearReqCheckBox.ControlPermissions.ApplyPermissionType()

          .IsModuleSerialNoReqCheckBox.ControlPermissions.ApplyPermissionType()

          .IsSIMRecoveryAtDestructionCheckBox.ControlPermissions.ApplyPermissionType()

          .IsUseCase4CheckBox.ControlPermissions.ApplyPermissionType()

          .DeleteButton.ControlPermissions.ApplyPermissionType()

          .ConfirmServiceContractButton.ControlPermissions.ApplyPermissionType()

          .ExportServiceItemReportButton.ControlPermissions.ApplyPermissionType()

          .Main_ViewServiceContractAssignmentButton.ControlPermissions.ApplyPermissionType()

          .Main_ViewAssetButton.ControlPermissions.ApplyPermissionType()

          .ServiceItem_EditServiceItem_CopyButton.ControlPermissions.ApplyPermissionType()

          .ServiceContractItem_EditExcelImport_ServiceContractItemButton.ControlPermissions.ApplyPermissionType()

          .ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton.ControlPermissions.ApplyPermissionType()

          .ServiceContractItem_EditServiceContractItemImportButton.ControlPermissions.ApplyPermissionType()

          .ServiceContractItem_ExportServiceContractItemButton.ControlPermissions.ApplyPermissionType()

          ' Tab permissions are applied after the field and button ones. For any tab blocked
          ' above, the selection has already been moved away from it by this point.
          .MainTab.ControlPermissions.ApplyPermissionType()

          .ServiceContract_CheckInTab.ControlPermissions.ApplyPermissionType()

          .ServiceContractModelTab.ControlPermissions.ApplyPermissionType()

          .ModelGroupTab.ControlPermissions.ApplyPermissionType()

          .ModelGroupItemTab.ControlPermissions.ApplyPermissionType()

          .ServiceItemTab.ControlPermissions.ApplyPermissionType()

          .ServiceContractItemTab.ControlPermissions.ApplyPermissionType()

          .ServiceContractFileTab.ControlPermissions.ApplyPermissionType()

          ' These checks read the selection as it is after any SelectDefaultTab call above. A save
          ' button on a newly selected default tab can therefore be applied here even though it
          ' was not reset earlier in this refresh.
          If .Tabs.SelectedTab = .ServiceContract_CheckInTab.Name Then
            .ServiceContract_CheckInTab.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ServiceContract_CheckInTab.Name Then
            .ServiceContract_CheckInSaveButton.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ServiceContractModelTab.Name Then
            .ServiceContractModelTab.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ServiceContractModelTab.Name Then
            .ServiceContractModelSaveButton.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ModelGroupTab.Name Then
            .ModelGroupTab.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ModelGroupTab.Name Then
            .ModelGroupSaveButton.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ModelGroupItemTab.Name Then
            .ModelGroupItemTab.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ModelGroupItemTab.Name Then
            .ModelGroupItemSaveButton.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ServiceItemTab.Name Then
            .ServiceItemTab.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ServiceItemTab.Name Then
            .ServiceItemSaveButton.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ServiceContractItemTab.Name Then
            .ServiceContractItemTab.ControlPermissions.ApplyPermissionType()
          End If

          ' Like the other tab-gated steps, the file tab and its save button are applied only if
          ' the file tab is still the selected tab at this point.
          If .Tabs.SelectedTab = .ServiceContractFileTab.Name Then
            .ServiceContractFileTab.ControlPermissions.ApplyPermissionType()
          End If

          If .Tabs.SelectedTab = .ServiceContractFileTab.Name Then
            .ServiceContractFileSaveButton.ControlPermissions.ApplyPermissionType()
          End If

        End With

      Catch ex As ScreenDataException
        ' Screen data errors carry their own message, parameter text and user-facing message, and
        ' all of these are passed on when the screen is flagged to abort and close.
        _Cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        ' Any other exception is recorded with only the exception itself, so no user-facing text
        ' is supplied here.
        _Cfg.SetAbortAndClose(ex)

      Finally
        ' Runs on success, on failure and on the early Return alike. Any abort flag on the
        ' configuration, including one set before this call, results in a critical screen error on
        ' the main form.
        If _Cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_Cfg)

      End Try

    End Sub

  End Class

End Namespace
