' Recomputes which controls and tab pages on the client-invoice details screen are hidden or
' read-only, based on a freshly loaded state object. RefreshState works in three phases inside one
' With block over _cfg.Fields: it resets each control's ControlPermissions, assigns
' StatePermissionType Hidden or ReadOnly from the state's flags, then calls ApplyPermissionType.
' Every rule reads the snapshot that GetState stores in _currentState at the start of the call.
' Per-tab save buttons are reset and applied only for the tab that is currently selected. Any
' exception is routed to _cfg.SetAbortAndClose, and the Finally block raises
' MainForm.ScreenCriticalError when _cfg reports the abort flag.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Structures
Imports Telerik.WinControls
Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Services

Namespace ClientInvoice.Details
Partial Public Class BusinessLogic

#Region "Methods"
    ''' <summary>
    ''' Rebuilds the permission state of the screen's controls from scratch each time it is called.
    ''' Every rule below is a plain If on one flag of _currentState, so the result depends only on
    ''' the flags in the snapshot taken at the start of the call and on which tab is selected. A
    ''' control no rule touches keeps whatever ResetState leaves it with.
    ''' </summary>
    Public Sub RefreshState()

        ' The whole refresh is wrapped so that a failure while loading state or setting
        ' permissions leads to the abort-and-close path below instead of leaving an exception
        ' unhandled.
        Try
            ' The With block lets every control be addressed through _cfg.Fields. _currentState is
            ' reloaded from GetState before any reset, so each condition below sees this call's
            ' data and not the snapshot from an earlier refresh.
            With _cfg.Fields
                'Reload current state
                _currentState = GetState()

                ' Reset phase for all ten tab pages. It runs before any StatePermissionType
                ' assignment, so the assignments later in this call are made on freshly reset
                ' permissions, and a flag that no longer holds does not keep the value an earlier
                ' call gave it.
                .MainTab.ControlPermissions.ResetState()
                .ClientInvoiceSummaryLineTab.ControlPermissions.ResetState()
                .ClientInvoiceQueryTab.ControlPermissions.ResetState()
                .ClientInvoiceDebitLineTab.ControlPermissions.ResetState()
                .ClientInvoiceCreditLineTab.ControlPermissions.ResetState()
                .ClientInvoiceFileTab.ControlPermissions.ResetState()
                .ClientInvoiceEmailTab.ControlPermissions.ResetState()
                .ClientInvoiceNominalBreakdownTab.ControlPermissions.ResetState()
                .ClientInvoiceJournalTab.ControlPermissions.ResetState()
                .AuditTrailTab.ControlPermissions.ResetState()


                ' This checks the selected tab against each tab's Name. It is read before any
                ' SelectDefaultTab call below, so it reflects the tab the user had open when the
                ' refresh began.
                If .Tabs.SelectedTab = .MainTab.Name Then
                    .MainTab.ControlPermissions.ResetState()
                End If
                ' Save buttons are reset only together with their own tab when that tab is
                ' selected. The main, query, debit line, credit line and file tabs have a save
                ' button here; the summary line, email, nominal breakdown, journal and audit trail
                ' tabs do not.
                If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .ClientInvoiceSummaryLineTab.Name Then
                    .ClientInvoiceSummaryLineTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceQueryTab.Name Then
                    .ClientInvoiceQueryTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceQueryTab.Name Then .ClientInvoiceQuerySaveButton.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then
                    .ClientInvoiceDebitLineTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then .ClientInvoiceDebitLineSaveButton.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then
                    .ClientInvoiceCreditLineTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then .ClientInvoiceCreditLineSaveButton.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .ClientInvoiceFileTab.Name Then
                    .ClientInvoiceFileTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceFileTab.Name Then .ClientInvoiceFileSaveButton.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .ClientInvoiceEmailTab.Name Then
                    .ClientInvoiceEmailTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceNominalBreakdownTab.Name Then
                    .ClientInvoiceNominalBreakdownTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceJournalTab.Name Then
                    .ClientInvoiceJournalTab.ControlPermissions.ResetState()
                End If
                If .Tabs.SelectedTab = .AuditTrailTab.Name Then
                    .AuditTrailTab.ControlPermissions.ResetState()
                End If

                ' Reset phase for the individual fields and action buttons. Each control reset
                ' here is also given a matching ApplyPermissionType call further down, so the
                ' three lists must be kept in step when a control is added or removed.
                .ClientPORefTextBox.ControlPermissions.ResetState()
                .IsAccrueToActivityDatesCheckBox.ControlPermissions.ResetState()
                .SageInvoiceNoTextBox.ControlPermissions.ResetState()
                .FileListBox.ControlPermissions.ResetState()
                .RefreshClientInvoiceLineButton.ControlPermissions.ResetState()
                .ClientInvoice_ConfirmedButton.ControlPermissions.ResetState()
                .EditClientInvoice_StatementApprovedButton.ControlPermissions.ResetState()
                .ClientInvoice_CancelButton.ControlPermissions.ResetState()
                .Main_EditSalesOrderButton.ControlPermissions.ResetState()
                .Main_ViewSalesOrderButton.ControlPermissions.ResetState()
                .ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton.ControlPermissions.ResetState()
                .ClientInvoiceQuery_AddClientInvoiceQueryButton.ControlPermissions.ResetState()
                .ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton.ControlPermissions.ResetState()
                .ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton.ControlPermissions.ResetState()

                'Adjust state related to data
                If _currentState.IsComplete Then

                    ' ClientPORefTextBox becomes ReadOnly under either IsComplete or
                    ' IsStatementCancelled. Both blocks assign the same value, so when both flags
                    ' hold the result is unchanged.
                    .ClientPORefTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsStatementCancelled Then

                    .ClientPORefTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsStatementCancelled Then

                    ' The accrue-to-activity-dates check box is locked only for a cancelled
                    ' statement; no other flag in this method touches it.
                    .IsAccrueToActivityDatesCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsNotComplete Then

                    ' This text box is locked under IsNotComplete and again under
                    ' IsStatementCancelled, so it stays editable only when neither of those two
                    ' flags holds.
                    .SageInvoiceNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsStatementCancelled Then

                    .SageInvoiceNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsStatementCancelled Then

                    ' FileListBox is tied to IsStatementCancelled alone, like the check box above
                    ' it.
                    .FileListBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                'Adjust state related to TabPages
                If _currentState.Add Then

                    ' Tab-page rules start here. In Add mode eight of the ten tabs are marked
                    ' Hidden by the blocks that follow; MainTab is not among them. Each block that
                    ' hides a tab checks whether that tab is selected and moves the selection if
                    ' so.
                    .ClientInvoiceSummaryLineTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceSummaryLineTab.Name Then
                        ' SelectDefaultTab(False) is called only when the tab just marked Hidden
                        ' is the one currently selected, so the selection is moved off that tab
                        ' before the apply phase runs.
                        .Tabs.SelectDefaultTab(False)
                    End If

                End If
                If _currentState.Add Then

                    .ClientInvoiceQueryTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceQueryTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                    ' The save-button check is made after the SelectDefaultTab call above, so it
                    ' uses whatever tab is selected once that call has returned.
                    If .Tabs.SelectedTab = .ClientInvoiceQueryTab.Name Then

                        .ClientInvoiceQuerySaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If
                End If
                If _currentState.Add Then

                    .ClientInvoiceDebitLineTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                    If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then

                        .ClientInvoiceDebitLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If
                End If
                If _currentState.Add Then

                    .ClientInvoiceCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                    If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then

                        .ClientInvoiceCreditLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If
                End If
                If _currentState.Add Then

                    .ClientInvoiceFileTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceFileTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                    If .Tabs.SelectedTab = .ClientInvoiceFileTab.Name Then

                        .ClientInvoiceFileSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If
                End If
                If _currentState.Add Then

                    .ClientInvoiceEmailTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceEmailTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                End If
                If _currentState.Add Then

                    .ClientInvoiceNominalBreakdownTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceNominalBreakdownTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                End If
                If _currentState.Add Then

                    .ClientInvoiceJournalTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceJournalTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                End If
                If _currentState.Add Then

                    .AuditTrailTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .AuditTrailTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                End If
                If _currentState.HasNoClientInvoiceEmail Then

                    ' The email tab is hidden in Add mode and also whenever
                    ' HasNoClientInvoiceEmail holds, and it moves the selection to the default tab
                    ' in the same way as the Add-mode blocks.
                    .ClientInvoiceEmailTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceEmailTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                End If
                If _currentState.IsComplete Then

                    ' These assignments come after the Add-mode blocks, and they are plain
                    ' assignments. For example, if Add and IsComplete both held, the query tab
                    ' would be assigned Hidden at the first block and ReadOnly here, so ReadOnly
                    ' is the value set last. The order of these blocks therefore decides the
                    ' outcome when a Hidden rule and a ReadOnly rule both match one tab.
                    .ClientInvoiceQueryTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceQueryTab.Name Then

                        .ClientInvoiceQuerySaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsComplete Then

                    ' For the debit line tab, IsComplete, IsInvoiceConfirmed,
                    ' IsNotStatementOpenQuery, IsStatementCancelled and
                    ' IsStatementConfirmedPendingFile each assign ReadOnly. Any one of them is
                    ' enough to lock the tab and, when it is selected, its save button.
                    .ClientInvoiceDebitLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then

                        .ClientInvoiceDebitLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsComplete Then

                    .ClientInvoiceCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then

                        .ClientInvoiceCreditLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsInvoiceConfirmed Then

                    ' IsInvoiceConfirmed repeats the IsComplete rules for the query, debit line
                    ' and credit line tabs, so either flag on its own locks all three tabs.
                    .ClientInvoiceQueryTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceQueryTab.Name Then

                        .ClientInvoiceQuerySaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsInvoiceConfirmed Then

                    .ClientInvoiceDebitLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then

                        .ClientInvoiceDebitLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsInvoiceConfirmed Then

                    .ClientInvoiceCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then

                        .ClientInvoiceCreditLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsManual Then

                    ' A manual invoice hides the summary line tab, the same as in Add mode. No
                    ' later block assigns anything to this tab, so Hidden is its final value
                    ' whenever either flag holds.
                    .ClientInvoiceSummaryLineTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceSummaryLineTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                End If
                If _currentState.IsNotAccrueToActivityDates Then

                    ' The journal tab can be hidden by three independent flags: Add,
                    ' IsNotAccrueToActivityDates and IsNotInvoiceSent. It is shown only when none
                    ' of them holds, and every rule for it assigns Hidden, so their order does not
                    ' matter.
                    .ClientInvoiceJournalTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceJournalTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                End If
                If _currentState.IsNotInvoiceSent Then

                    ' IsNotInvoiceSent hides both the nominal breakdown tab and the journal tab,
                    ' each with its own check of the selected tab.
                    .ClientInvoiceNominalBreakdownTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceNominalBreakdownTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                End If
                If _currentState.IsNotInvoiceSent Then

                    .ClientInvoiceJournalTab.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If .Tabs.SelectedTab = .ClientInvoiceJournalTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If

                End If
                If _currentState.IsNotStatementOpenQuery Then

                    ' Unlike the query tab, the debit and credit line tabs are locked whenever
                    ' IsNotStatementOpenQuery holds. Editing them therefore needs that flag to be
                    ' false, along with every other locking flag for these tabs.
                    .ClientInvoiceDebitLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then

                        .ClientInvoiceDebitLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsNotStatementOpenQuery Then

                    .ClientInvoiceCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then

                        .ClientInvoiceCreditLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsStatementCancelled Then

                    ' MainTab is never hidden by this method. IsStatementCancelled is the only
                    ' flag that changes it, making the tab and, when it is selected,
                    ' MainSaveButton ReadOnly.
                    .MainTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .MainTab.Name Then

                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsStatementCancelled Then

                    .ClientInvoiceQueryTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceQueryTab.Name Then

                        .ClientInvoiceQuerySaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsStatementCancelled Then

                    .ClientInvoiceDebitLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then

                        .ClientInvoiceDebitLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsStatementCancelled Then

                    .ClientInvoiceCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then

                        .ClientInvoiceCreditLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsStatementCancelled Then

                    ' The file tab has only two rules: Hidden in Add mode and ReadOnly when the
                    ' statement is cancelled. If both hold, ReadOnly is assigned last.
                    .ClientInvoiceFileTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceFileTab.Name Then

                        .ClientInvoiceFileSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsStatementConfirmedPendingFile Then

                    ' IsStatementConfirmedPendingFile locks the query, debit line and credit line
                    ' tabs but leaves the file tab editable. That matches the add-button rules
                    ' further down.
                    .ClientInvoiceQueryTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceQueryTab.Name Then

                        .ClientInvoiceQuerySaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsStatementConfirmedPendingFile Then

                    .ClientInvoiceDebitLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then

                        .ClientInvoiceDebitLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If
                If _currentState.IsStatementConfirmedPendingFile Then

                    .ClientInvoiceCreditLineTab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then

                        .ClientInvoiceCreditLineSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                End If

                'Adjust state of buttons: If this is set to ReadOnly then the event disabling list will not work
                If _currentState.Add Then

                    ' Action-button rules use Hidden only. RefreshClientInvoiceLineButton is
                    ' hidden by any of nine flags: Add, IsComplete, IsInvoiceConfirmed, IsManual,
                    ' IsStatementApprovalExceeded, IsStatementApprovalWarning,
                    ' IsStatementConfirmed, IsStatementConfirmedPendingFile and
                    ' IsStatementOpenQuery. It stays visible only when none of them is true.
                    .RefreshClientInvoiceLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsComplete Then

                    .RefreshClientInvoiceLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsInvoiceConfirmed Then

                    .RefreshClientInvoiceLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsManual Then

                    .RefreshClientInvoiceLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementApprovalExceeded Then

                    .RefreshClientInvoiceLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementApprovalWarning Then

                    .RefreshClientInvoiceLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementConfirmed Then

                    .RefreshClientInvoiceLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementConfirmedPendingFile Then

                    .RefreshClientInvoiceLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementOpenQuery Then

                    .RefreshClientInvoiceLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.Add Then

                    ' ClientInvoice_ConfirmedButton is hidden by nine flags: the same set as the
                    ' refresh button, minus IsManual and plus IsStatementPendingMissingPrices. A
                    ' manual invoice can therefore still show this button while the refresh button
                    ' is hidden.
                    .ClientInvoice_ConfirmedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsComplete Then

                    .ClientInvoice_ConfirmedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsInvoiceConfirmed Then

                    .ClientInvoice_ConfirmedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementApprovalExceeded Then

                    .ClientInvoice_ConfirmedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementApprovalWarning Then

                    .ClientInvoice_ConfirmedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementConfirmed Then

                    .ClientInvoice_ConfirmedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementConfirmedPendingFile Then

                    .ClientInvoice_ConfirmedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementOpenQuery Then

                    .ClientInvoice_ConfirmedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementPendingMissingPrices Then

                    .ClientInvoice_ConfirmedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.Add Then

                    ' EditClientInvoice_StatementApprovedButton is hidden by seven flags.
                    ' IsStatementApprovalExceeded, IsStatementApprovalWarning and
                    ' IsStatementConfirmed are not among them, while IsStatementPending is, so
                    ' this button can show in states where the confirmed button is hidden.
                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsComplete Then

                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsInvoiceConfirmed Then

                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementConfirmedPendingFile Then

                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementOpenQuery Then

                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementPending Then

                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementPendingMissingPrices Then

                    .EditClientInvoice_StatementApprovedButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsComplete Then

                    ' The cancel button needs IsComplete, IsInvoiceConfirmed and IsNotManual all
                    ' to be false to stay visible. It is the only button here whose visibility
                    ' depends on the invoice being manual.
                    .ClientInvoice_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsInvoiceConfirmed Then

                    .ClientInvoice_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsNotManual Then

                    .ClientInvoice_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.Add Then

                    ' The two sales-order buttons share the Add rule but differ after that:
                    ' editing is hidden under IsNotSeparate, and viewing is hidden under
                    ' IsNotInvoiceGroup.
                    .Main_EditSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsNotSeparate Then

                    .Main_EditSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.Add Then

                    .Main_ViewSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsNotInvoiceGroup Then

                    .Main_ViewSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.HasNoClientInvoiceSummaryLineGridData Then

                    ' Export is hidden only when HasNoClientInvoiceSummaryLineGridData holds. No
                    ' other flag, Add included, affects it in this method.
                    .ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsComplete Then

                    ' The add-query button is hidden by IsComplete, IsInvoiceConfirmed,
                    ' IsStatementCancelled or IsStatementConfirmedPendingFile, the same four flags
                    ' that make the query tab ReadOnly. Unlike the debit and credit add buttons it
                    ' does not depend on IsNotStatementOpenQuery.
                    .ClientInvoiceQuery_AddClientInvoiceQueryButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsInvoiceConfirmed Then

                    .ClientInvoiceQuery_AddClientInvoiceQueryButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementCancelled Then

                    .ClientInvoiceQuery_AddClientInvoiceQueryButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementConfirmedPendingFile Then

                    .ClientInvoiceQuery_AddClientInvoiceQueryButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsComplete Then

                    ' The debit line and credit line add buttons use the same five flags:
                    ' IsComplete, IsInvoiceConfirmed, IsNotStatementOpenQuery,
                    ' IsStatementCancelled and IsStatementConfirmedPendingFile. These are the same
                    ' flags that make their tabs ReadOnly, so a locked tab never shows its add
                    ' button.
                    .ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsInvoiceConfirmed Then

                    .ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsNotStatementOpenQuery Then

                    .ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementCancelled Then

                    .ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementConfirmedPendingFile Then

                    .ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsComplete Then

                    .ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsInvoiceConfirmed Then

                    .ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsNotStatementOpenQuery Then

                    .ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementCancelled Then

                    .ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If _currentState.IsStatementConfirmedPendingFile Then

                    .ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                ' Apply phase. It runs only after every rule has assigned its value, so each
                ' control receives a single ApplyPermissionType call that reflects every matching
                ' flag, not one call per rule.
                .ClientPORefTextBox.ControlPermissions.ApplyPermissionType()
                .IsAccrueToActivityDatesCheckBox.ControlPermissions.ApplyPermissionType()
                .SageInvoiceNoTextBox.ControlPermissions.ApplyPermissionType()
                .FileListBox.ControlPermissions.ApplyPermissionType()
                .RefreshClientInvoiceLineButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoice_ConfirmedButton.ControlPermissions.ApplyPermissionType()
                .EditClientInvoice_StatementApprovedButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoice_CancelButton.ControlPermissions.ApplyPermissionType()
                .Main_EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
                .Main_ViewSalesOrderButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceQuery_AddClientInvoiceQueryButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton.ControlPermissions.ApplyPermissionType()
                ' The tab pages are applied after the field and button controls, using the
                ' StatePermissionType values set above, including Hidden values set in Add mode.
                .MainTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceSummaryLineTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceQueryTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceDebitLineTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceCreditLineTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceFileTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceEmailTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceNominalBreakdownTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceJournalTab.ControlPermissions.ApplyPermissionType()
                .AuditTrailTab.ControlPermissions.ApplyPermissionType()

                ' SelectedTab is read again here, after any SelectDefaultTab calls made above. As
                ' a result, the tab and save button applied here belong to the tab selected now,
                ' which can differ from the one that was selected during the reset phase.
                If .Tabs.SelectedTab = .MainTab.Name Then
                    .MainTab.ControlPermissions.ApplyPermissionType()
                End If
                ' Only the selected tab's save button has ApplyPermissionType called. The save
                ' buttons of other tabs are neither reset nor applied in this call.
                If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientInvoiceSummaryLineTab.Name Then
                    .ClientInvoiceSummaryLineTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceQueryTab.Name Then
                    .ClientInvoiceQueryTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceQueryTab.Name Then .ClientInvoiceQuerySaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then
                    .ClientInvoiceDebitLineTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceDebitLineTab.Name Then .ClientInvoiceDebitLineSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then
                    .ClientInvoiceCreditLineTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceCreditLineTab.Name Then .ClientInvoiceCreditLineSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientInvoiceFileTab.Name Then
                    .ClientInvoiceFileTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceFileTab.Name Then .ClientInvoiceFileSaveButton.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .ClientInvoiceEmailTab.Name Then
                    .ClientInvoiceEmailTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceNominalBreakdownTab.Name Then
                    .ClientInvoiceNominalBreakdownTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .ClientInvoiceJournalTab.Name Then
                    .ClientInvoiceJournalTab.ControlPermissions.ApplyPermissionType()
                End If
                If .Tabs.SelectedTab = .AuditTrailTab.Name Then
                    .AuditTrailTab.ControlPermissions.ApplyPermissionType()
                End If

            End With

        Catch dex As ScreenDataException
            ' ScreenDataException is caught before the general Exception handler, because VB uses
            ' the first Catch whose type matches. This handler passes the exception's message,
            ' ParameterText and UserErrorMessage on to SetAbortAndClose, whereas the general
            ' handler below passes only the exception.
            _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
        Catch ex As Exception
            ' Any other exception is passed to SetAbortAndClose as it is. The refresh then stops
            ' at the failing step, so the rules and apply calls after it do not run.
            _cfg.SetAbortAndClose(ex)
        Finally
            ' The Finally block runs whether or not an exception occurred. It checks the
            ' IsAbortAndClose flag on _cfg instead of tracking locally whether this call caught
            ' anything, so a flag that is already set also triggers ScreenCriticalError.
            If _cfg.IsAbortAndClose Then Call MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub
#End Region 'Methods

End Class
End Namespace
