' Code behind a client invoice details screen that responds to toolbar buttons, keyboard
' shortcuts, tab changes and grid tab activation. Every handler works through the shared
' configuration held in _cfg, which gives access to the fields, the data binder, the screen and
' the business methods. Button handlers open child editors or other screens for the current
' invoice's identifiers and call _cfg.Refresh afterwards only when the data binder holds no
' unsaved edits. Grid tab handlers create their grid on first use, recompute permission state for
' some grids, and rebind data only when the screen is not yet initialised, the grid is dirty or
' its data holder reports invalid. Keyboard and state handlers catch exceptions, mark the screen
' for abort, and report a critical error in a Finally block.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers

Namespace ClientInvoice.Details
    Partial Public Class BusinessLogic

#Region " Constructor "

        ''' <summary>
        ''' Single shared context for the screen. Fields, DataBinder, Screen and the other
        ''' BusinessLogic methods are all reached through it, so it is set once in the constructor
        ''' and cannot be replaced afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The configuration must be supplied before any handler runs, because every handler
        ''' dereferences _cfg without a null check.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Private "

        ''' <summary>
        ''' Backing field for CurrentState, which lets code in the same assembly read the screen
        ''' state but not replace it.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " TAB Events "

        ''' <summary>
        ''' Any tab switch reloads the whole screen through _cfg.Refresh. This happens whichever tab
        ''' was chosen, even when edits are pending, and sender and e are not used.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As System.EventArgs)
            Me._cfg.Refresh()
        End Sub

#End Region

#Region " Toolbar Click Events "

        ''' <summary>
        ''' Opens the statement-approved editor as a dialog for the current ClientInvoiceID. The
        ''' dialog result is discarded, so the screen reloads after any close, including Cancel, as
        ''' long as nothing here is dirty.
        ''' </summary>
        Public Sub EDITCLIENTINVOICE_STATEMENTAPPROVEDBUTTON_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ClientInvoice_StatementApproved.Editor.Configuration),
                New GALROREN.Main.Screens.ClientInvoice_StatementApproved.Editor.SpawnParameters With {.ClientInvoiceID = _cfg.Fields.ClientInvoiceID})

                ' Skipping the reload while the binder is dirty keeps reloaded data from
                ' overwriting the user's unsaved edits on this screen.
                If Not _cfg.DataBinder.IsDirty Then
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Opens the sales order details screen for this invoice's SalesOrderID. False is passed
        ''' through to OpenScreen, and nothing here reloads this screen afterwards.
        ''' </summary>
        Public Sub MAIN_EDITSALESORDERBUTTON_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrder.Details.Configuration),
                New GALROREN.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = _cfg.Fields.SalesOrderID}, False)
            End With
        End Sub

        ''' <summary>
        ''' Opens the sales order list filtered by this invoice's ClientInvoiceGroupID, with the
        ''' invoice's ClientID supplied as ConsignmentClientID.
        ''' </summary>
        Public Sub MAIN_VIEWSALESORDERBUTTON_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrder.List.Configuration),
                New GALROREN.Main.Screens.SalesOrder.List.SpawnParameters With {.ClientInvoiceGroupID = _cfg.Fields.ClientInvoiceGroupID, .ConsignmentClientID = _cfg.Fields.ClientID}, False)
            End With
        End Sub

        ''' <summary>
        ''' Opens the query editor as a dialog and keeps its ScreenResult so the reload decision can
        ''' depend on how the dialog closed. The other add-line buttons below follow the same flow
        ''' with their own editors.
        ''' </summary>
        Public Sub CLIENTINVOICEQUERY_ADDCLIENTINVOICEQUERYBUTTON_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ClientInvoiceQuery.Editor.Configuration),
                New GALROREN.Main.Screens.ClientInvoiceQuery.Editor.SpawnParameters With {.ClientInvoiceID = _cfg.Fields.ClientInvoiceID})

                ' Unsaved edits here always block the reload, whatever the dialog returned.
                If Not _cfg.DataBinder.IsDirty Then
                    ' A reload happens when the dialog was not cancelled, or when it reports a row
                    ' version validation even though it was cancelled. For example, OK reloads,
                    ' Cancel with HasRowVersionValidation False leaves the screen as it is, and
                    ' Cancel with HasRowVersionValidation True still reloads.
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Debit-line counterpart of the query button. It opens the editor for this ClientInvoiceID
        ''' and uses the same dirty check and result check before refreshing.
        ''' </summary>
        Public Sub CLIENTINVOICEDEBITLINE_ADDCLIENTINVOICEDEBITLINEBUTTON_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ClientInvoiceDebitLine.Editor.Configuration),
                New GALROREN.Main.Screens.ClientInvoiceDebitLine.Editor.SpawnParameters With {.ClientInvoiceID = _cfg.Fields.ClientInvoiceID})

                If Not _cfg.DataBinder.IsDirty Then
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Credit-line counterpart of the query button, with the same conditional refresh after the
        ''' dialog closes.
        ''' </summary>
        Public Sub CLIENTINVOICECREDITLINE_ADDCLIENTINVOICECREDITLINEBUTTON_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ClientInvoiceCreditLine.Editor.Configuration),
                New GALROREN.Main.Screens.ClientInvoiceCreditLine.Editor.SpawnParameters With {.ClientInvoiceID = _cfg.Fields.ClientInvoiceID})

                If Not _cfg.DataBinder.IsDirty Then
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Delegates to ClientInvoice_PriceRefresh through _cfg.BusinessLogic. Any reload or error
        ''' handling happens inside that method, not here.
        ''' </summary>
        Public Sub RefreshClientInvoiceLineButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                _cfg.BusinessLogic.ClientInvoice_PriceRefresh()
            End With
        End Sub

        ''' <summary>
        ''' Delegates confirmation to ClientInvoice_Confirmed. No dirty check or refresh is done in
        ''' this handler.
        ''' </summary>
        Public Sub ClientInvoice_ConfirmedButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                _cfg.BusinessLogic.ClientInvoice_Confirmed()
            End With
        End Sub

        ''' <summary>
        ''' Delegates cancellation to ClientInvoice_Cancel, with no dirty check or refresh in this
        ''' handler.
        ''' </summary>
        Public Sub ClientInvoice_CancelButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                _cfg.BusinessLogic.ClientInvoice_Cancel()
            End With
        End Sub

        ''' <summary>
        ''' Builds an Excel summary-line report for the current ClientInvoiceID and opens it.
        ''' Failures reach the user in two ways: a False return from OpenAsExcel, or an exception,
        ''' which is logged under this method's name before a message is shown.
        ''' </summary>
        Public Sub ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Try
                    Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.ClientInvoiceSummaryLine.Excel.Report(.ClientInvoiceID))
                    ' Nothing is passed for both OpenAsExcel arguments. A False result is reported
                    ' through the helper's ErrorMessage instead of an exception.
                    If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                    End If
                Catch ex As GALROREN.Common.Structures.CacheItemException
                    ' A cache item exception carries its own user-facing text, so that text is
                    ' shown instead of the raw message. This catch has to stay above the general
                    ' Exception catch, or it would never be reached.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoice\ClientInvoice.Details\BusinessLogic.vb", "ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton_Click")
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                    Return
                Catch ex As Exception
                    ' Any other failure is logged and its raw exception message is shown, with
                    ' ShowOK called without the False argument used elsewhere.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoice\ClientInvoice.Details\BusinessLogic.vb", "ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton_Click")
                    MessageBoxHelper.ShowOK(ex.Message)
                    Return
                End Try
            End With
        End Sub

#End Region

#Region " Keydown "

        ''' <summary>
        ''' Maps shortcut keys to the selected tab's save and cancel buttons. F7 and F8 call
        ''' SelectNextControl from the active control with False and True. F12 and F11 only move
        ''' focus to the tab's save or cancel button. Alt+S and Alt+C also run the handler, but only
        ''' when that button's current permission is Editable. Tabs without an entry here, such as
        ''' the summary line or email tabs, get no save or cancel shortcut.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg

                    ' Because this is an ElseIf chain, only the first matching branch runs, and
                    ' the plain F12 and F11 checks come before the Alt combinations.
                    If e.KeyCode = Keys.F7 Then
                        Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        ' Tabs are matched by literal name strings. Renaming a tab without
                        ' updating these strings silently turns off its shortcuts.
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            Me._cfg.Fields.MainSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceQuery" Then
                            Me._cfg.Fields.ClientInvoiceQuerySaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceDebitLine" Then
                            Me._cfg.Fields.ClientInvoiceDebitLineSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceCreditLine" Then
                            Me._cfg.Fields.ClientInvoiceCreditLineSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceFile" Then
                            Me._cfg.Fields.ClientInvoiceFileSaveButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' The save runs only when the button is Editable and its tab is selected.
                        ' The button is selected first, so focus moves onto it before the handler
                        ' is called, as it would with a mouse click.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            Me._cfg.Fields.MainSaveButton.Select()
                            ' The save handler receives Nothing for both sender and e, so it must
                            ' not depend on either.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.ClientInvoiceQuerySaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "ClientInvoiceQuery" Then
                            Me._cfg.Fields.ClientInvoiceQuerySaveButton.Select()
                            .BusinessLogic.ClientInvoiceQuerySaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.ClientInvoiceDebitLineSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "ClientInvoiceDebitLine" Then
                            Me._cfg.Fields.ClientInvoiceDebitLineSaveButton.Select()
                            .BusinessLogic.ClientInvoiceDebitLineSaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.ClientInvoiceCreditLineSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "ClientInvoiceCreditLine" Then
                            Me._cfg.Fields.ClientInvoiceCreditLineSaveButton.Select()
                            .BusinessLogic.ClientInvoiceCreditLineSaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.ClientInvoiceFileSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "ClientInvoiceFile" Then
                            Me._cfg.Fields.ClientInvoiceFileSaveButton.Select()
                            .BusinessLogic.ClientInvoiceFileSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            Me._cfg.Fields.MainCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceQuery" Then
                            Me._cfg.Fields.ClientInvoiceQueryCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceDebitLine" Then
                            Me._cfg.Fields.ClientInvoiceDebitLineCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceCreditLine" Then
                            Me._cfg.Fields.ClientInvoiceCreditLineCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceFile" Then
                            Me._cfg.Fields.ClientInvoiceFileCancelButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Every tab's cancel shortcut calls the same CancelButton_Click, while
                        ' save has a separate handler for each tab. Only the button that receives
                        ' focus differs between tabs.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            Me._cfg.Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.ClientInvoiceQueryCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "ClientInvoiceQuery" Then
                            Me._cfg.Fields.ClientInvoiceQueryCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.ClientInvoiceDebitLineCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "ClientInvoiceDebitLine" Then
                            Me._cfg.Fields.ClientInvoiceDebitLineCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.ClientInvoiceCreditLineCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "ClientInvoiceCreditLine" Then
                            Me._cfg.Fields.ClientInvoiceCreditLineCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.ClientInvoiceFileCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable AndAlso .Fields.Tabs.SelectedTab = "ClientInvoiceFile" Then
                            Me._cfg.Fields.ClientInvoiceFileCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' ScreenDataException supplies a message, parameter text and user message, and all
                ' three are passed on. The general catch below passes Nothing for these values.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoice\ClientInvoice.Details\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoice\ClientInvoice.Details\BusinessLogic.vb", "KeyDown")
            Finally
                ' The Finally block runs after either catch. Whenever the configuration is flagged
                ' to abort, the screen reports a critical error, whether the flag was set by this
                ' call or earlier.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " GRID Events (non generic complex refresh logic only) "

        ''' <summary>
        ''' Creates the summary grid on first activation and recomputes its column permissions on
        ''' every activation. Data is rebound only when needed.
        ''' </summary>
        Public Sub RefreshGrids_ClientInvoiceSummaryLineTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.ClientInvoiceSummaryLineGrid.IsInitialised Then
                _cfg.Fields.ClientInvoiceSummaryLineGrid.Initialise()
            End If

            ' State is recomputed before the rebind check, so column visibility follows the
            ' current state even when the data is not reloaded.
            _cfg.BusinessLogic.RefreshState_ClientInvoiceSummaryLineGrid()

            ' A rebind happens if the screen is not yet initialised, the grid has unsaved changes,
            ' or its data holder reports invalid. For example, an initialised screen with a clean
            ' grid and valid data skips the reload and keeps the rows already shown.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceSummaryLineGrid.IsDirty OrElse Not ClientInvoiceSummaryLineGrid_DATA.IsValid Then
                ' Refresh only if something has changed.
                _cfg.DataBinder.Refresh_ClientInvoiceSummaryLineGrid()
                ' The Editable dependency permission is set only on the rebind path. A skipped
                ' rebind leaves the previous value in place.
                _cfg.Fields.ClientInvoiceSummaryLineGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            End If
        End Sub

        ''' <summary>
        ''' Same pattern for the query grid: create on first use, refresh its state, then rebind
        ''' only under the three conditions.
        ''' </summary>
        Public Sub RefreshGrids_ClientInvoiceQueryTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.ClientInvoiceQueryGrid.IsInitialised Then
                _cfg.Fields.ClientInvoiceQueryGrid.Initialise()
            End If

            ' State refresh runs on every activation, before the decision whether to reload data.
            _cfg.BusinessLogic.RefreshState_ClientInvoiceQueryGrid()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceQueryGrid.IsDirty OrElse Not ClientInvoiceQueryGrid_DATA.IsValid Then
                ' Refresh only if something has changed.
                _cfg.DataBinder.Refresh_ClientInvoiceQueryGrid()
                _cfg.Fields.ClientInvoiceQueryGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            End If
        End Sub

        ''' <summary>
        ''' Debit-line grid version of the same create, refresh state and conditional rebind
        ''' sequence.
        ''' </summary>
        Public Sub RefreshGrids_ClientInvoiceDebitLineTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.ClientInvoiceDebitLineGrid.IsInitialised Then
                _cfg.Fields.ClientInvoiceDebitLineGrid.Initialise()
            End If

            _cfg.BusinessLogic.RefreshState_ClientInvoiceDebitLineGrid()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceDebitLineGrid.IsDirty OrElse Not ClientInvoiceDebitLineGrid_DATA.IsValid Then
                ' Refresh only if something has changed.
                _cfg.DataBinder.Refresh_ClientInvoiceDebitLineGrid()
                _cfg.Fields.ClientInvoiceDebitLineGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            End If
        End Sub

        ''' <summary>
        ''' Credit-line grid version of the same sequence.
        ''' </summary>
        Public Sub RefreshGrids_ClientInvoiceCreditLineTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.ClientInvoiceCreditLineGrid.IsInitialised Then
                _cfg.Fields.ClientInvoiceCreditLineGrid.Initialise()
            End If

            _cfg.BusinessLogic.RefreshState_ClientInvoiceCreditLineGrid()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceCreditLineGrid.IsDirty OrElse Not ClientInvoiceCreditLineGrid_DATA.IsValid Then
                ' Refresh only if something has changed.
                _cfg.DataBinder.Refresh_ClientInvoiceCreditLineGrid()
                _cfg.Fields.ClientInvoiceCreditLineGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            End If
        End Sub

        ''' <summary>
        ''' File grid version of the same sequence, including the state refresh step.
        ''' </summary>
        Public Sub RefreshGrids_ClientInvoiceFileTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.ClientInvoiceFileGrid.IsInitialised Then
                _cfg.Fields.ClientInvoiceFileGrid.Initialise()
            End If

            _cfg.BusinessLogic.RefreshState_ClientInvoiceFileGrid()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceFileGrid.IsDirty OrElse Not ClientInvoiceFileGrid_DATA.IsValid Then
                ' Refresh only if something has changed.
                _cfg.DataBinder.Refresh_ClientInvoiceFileGrid()
                _cfg.Fields.ClientInvoiceFileGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            End If
        End Sub

        ''' <summary>
        ''' Email grid handler. Unlike the grids above, it has no RefreshState step, so only lazy
        ''' creation and the conditional rebind apply.
        ''' </summary>
        Public Sub RefreshGrids_ClientInvoiceEmailTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.ClientInvoiceEmailGrid.IsInitialised Then
                _cfg.Fields.ClientInvoiceEmailGrid.Initialise()
            End If

            ' Avoid status refreshing if there are no changes to the grid.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceEmailGrid.IsDirty OrElse Not ClientInvoiceEmailGrid_DATA.IsValid Then
                ' Refresh only if something has changed.
                _cfg.DataBinder.Refresh_ClientInvoiceEmailGrid()
                ' The Editable dependency permission is set only when data was reloaded.
                _cfg.Fields.ClientInvoiceEmailGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            End If
        End Sub

        ''' <summary>
        ''' Nominal breakdown grid handler, with the same conditional rebind and no state refresh.
        ''' </summary>
        Public Sub RefreshGrids_ClientInvoiceNominalBreakdownTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.ClientInvoiceNominalBreakdownGrid.IsInitialised Then
                _cfg.Fields.ClientInvoiceNominalBreakdownGrid.Initialise()
            End If

            ' Avoid status refreshing if there are no changes to the grid.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceNominalBreakdownGrid.IsDirty OrElse Not ClientInvoiceNominalBreakdownGrid_DATA.IsValid Then
                ' Refresh only if something has changed.
                _cfg.DataBinder.Refresh_ClientInvoiceNominalBreakdownGrid()
                _cfg.Fields.ClientInvoiceNominalBreakdownGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            End If
        End Sub

        ''' <summary>
        ''' Journal grid handler, with the same conditional rebind and no state refresh.
        ''' </summary>
        Public Sub RefreshGrids_ClientInvoiceJournalTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.ClientInvoiceJournalGrid.IsInitialised Then
                _cfg.Fields.ClientInvoiceJournalGrid.Initialise()
            End If

            ' Avoid status refreshing if there are no changes to the grid.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceJournalGrid.IsDirty OrElse Not ClientInvoiceJournalGrid_DATA.IsValid Then
                ' Refresh only if something has changed.
                _cfg.DataBinder.Refresh_ClientInvoiceJournalGrid()
                _cfg.Fields.ClientInvoiceJournalGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
            End If
        End Sub

#End Region

#Region " Control State Refreshing - override in partial for special logic "

        ''' <summary>
        ''' Recomputes summary grid permissions from GetState(). First the grid and the
        ''' HazardousBatteryConsignmentClientName column are reset to their original permissions.
        ''' The column is then hidden when state.IsNotManufacturerClient is true, and finally the
        ''' result is applied.
        ''' </summary>
        Public Sub RefreshState_ClientInvoiceSummaryLineGrid()
            Try
                With _cfg.Fields
                    Dim state As State = GetState()

                    'Default reset state back to original permission values (supplied form levels are in effect at this level)
                    .ClientInvoiceSummaryLineGrid.ControlPermissions.ResetState()

                    'Column Security - applied to the actual column as the base
                    Fields.ClientInvoiceSummaryLineGrid_Columns.HazardousBatteryConsignmentClientName.ControlPermissions.ResetState()

                    ' Resetting before this check makes hiding reversible. If the state later
                    ' reports a manufacturer client, the next refresh restores the column's
                    ' original permission.
                    If state.IsNotManufacturerClient Then
                        Fields.ClientInvoiceSummaryLineGrid_Columns.HazardousBatteryConsignmentClientName.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    End If

                    ' Apply runs whether or not the column was hidden, so a reset-only result is
                    ' also pushed to the column.
                    Fields.ClientInvoiceSummaryLineGrid_Columns.HazardousBatteryConsignmentClientName.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' A state failure here aborts and closes the screen, passing along the exception's
                ' own message, parameter text and user message.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoice\ClientInvoice.Details\BusinessLogic.vb", "RefreshState_ClientInvoiceSummaryLineGrid")
            Catch ex As Exception
                ' Any other exception aborts with Nothing for the message values.
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoice\ClientInvoice.Details\BusinessLogic.vb", "RefreshState_ClientInvoiceSummaryLineGrid")
            Finally
                ' Triggered by the abort flag set in either catch, or by an abort flagged earlier
                ' on the same configuration.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

    End Class

End Namespace
