Imports GALROREN.Main.BusinessObjects.ModelClasses
Imports GALROREN.Main.BusinessObjects.ModelServices
Imports GALROREN.Main.Common.Imports2
Imports GALROREN.Main.Common.MarkerClasses
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Namespace Client.Details
    Partial Public Class BusinessLogic

#Region "Ctrl Key Handling"
        ''' <summary>
        ''' Tab checks compare SelectedTab to fixed names, so each literal must match the tab's name
        ''' exactly; a tab with no matching name ignores every shortcut here. The ElseIf order
        ''' matters: F7, F8, F12 and F11 are tested before the Alt combinations, so Alt+F12 or
        ''' Alt+F7 take the plain function-key branch.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            ' Any exception from the branches below is caught here, including one thrown inside a
            ' save or cancel handler called through Alt+S or Alt+C. It is passed to
            ' SetAbortAndClose and does not leave this method through the key event.
            Try
                ' Inside this With block, a leading dot and an explicit _cfg prefix reach the same
                ' object, so .Fields and _cfg.Fields below name the same thing and the two styles
                ' can be mixed.
                With _cfg
                    ' At most one branch of this ElseIf chain runs per key press. A key that
                    ' matches none of the tests, such as Alt+X or a plain letter, falls through
                    ' with no effect and no exception.
                    If e.KeyCode = Keys.F7 Then
                        ' F7 moves focus to the previous control and F8 to the next, starting from
                        ' the screen's active control.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        ' Only the direction flag differs from the F7 branch. Both start from
                        ' whatever control is active when the key arrives, so the result depends
                        ' on where focus is at that moment.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        ' F12 only moves focus to the save button of the tab in view and does not
                        ' run the save. The tab has a single name, so at most one of these
                        ' separate If blocks matches; the later tests still run but fail. A new
                        ' tab needs a matching block here and in the Alt+S, F11 and Alt+C
                        ' branches.
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            _cfg.Fields.MainSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "Contact" Then
                            _cfg.Fields.ContactSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "InvoiceSettings" Then
                            _cfg.Fields.InvoiceSettingsSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceLineType" Then
                            _cfg.Fields.ClientInvoiceLineTypeSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceGroup" Then
                            _cfg.Fields.ClientInvoiceGroupSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientAssetModel" Then
                            _cfg.Fields.ClientAssetModelSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientBadgeLabel" Then
                            _cfg.Fields.ClientBadgeLabelSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientAssetType" Then
                            _cfg.Fields.ClientAssetTypeSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ModelGroup_ForeignAsset" Then
                            _cfg.Fields.ModelGroup_ForeignAssetSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ModelGroupItem_ForeignAsset" Then
                            _cfg.Fields.ModelGroupItem_ForeignAssetSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ModelGroup_RepatAsset" Then
                            _cfg.Fields.ModelGroup_RepatAssetSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ModelGroupItem_RepatAsset" Then
                            _cfg.Fields.ModelGroupItem_RepatAssetSaveButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' For Alt+S, a tab's save runs only if its button's permission type is
                        ' Enabled and its tab is selected. With "Contact" selected and
                        ' ContactSaveButton Enabled, only the Contact block passes both tests. If
                        ' that button had any other permission type, Alt+S would do nothing on
                        ' that tab. Only e.Alt is tested as a modifier, so Ctrl or Shift held as
                        ' well still matches.
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Main" Then
                                _cfg.Fields.MainSaveButton.Select()
                                ' The button is selected first, which moves focus onto it the way
                                ' a click would. The handler is then called directly with Nothing
                                ' for both sender and event arguments, so a save handler reached
                                ' this way gets no data from either.
                                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        ' Each later block uses the same pattern: the permission of that tab's own
                        ' save button, then the tab name, then select and call that tab's own save
                        ' handler.
                        If _cfg.Fields.ContactSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Contact" Then
                                _cfg.Fields.ContactSaveButton.Select()
                                .BusinessLogic.ContactSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.InvoiceSettingsSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "InvoiceSettings" Then
                                _cfg.Fields.InvoiceSettingsSaveButton.Select()
                                .BusinessLogic.InvoiceSettingsSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ClientInvoiceLineTypeSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ClientInvoiceLineType" Then
                                _cfg.Fields.ClientInvoiceLineTypeSaveButton.Select()
                                .BusinessLogic.ClientInvoiceLineTypeSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ClientInvoiceGroupSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ClientInvoiceGroup" Then
                                _cfg.Fields.ClientInvoiceGroupSaveButton.Select()
                                .BusinessLogic.ClientInvoiceGroupSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ClientAssetModelSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ClientAssetModel" Then
                                _cfg.Fields.ClientAssetModelSaveButton.Select()
                                .BusinessLogic.ClientAssetModelSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ClientBadgeLabelSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ClientBadgeLabel" Then
                                _cfg.Fields.ClientBadgeLabelSaveButton.Select()
                                .BusinessLogic.ClientBadgeLabelSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ClientAssetTypeSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ClientAssetType" Then
                                _cfg.Fields.ClientAssetTypeSaveButton.Select()
                                .BusinessLogic.ClientAssetTypeSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ModelGroup_ForeignAssetSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ModelGroup_ForeignAsset" Then
                                _cfg.Fields.ModelGroup_ForeignAssetSaveButton.Select()
                                .BusinessLogic.ModelGroup_ForeignAssetSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ModelGroupItem_ForeignAssetSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ModelGroupItem_ForeignAsset" Then
                                _cfg.Fields.ModelGroupItem_ForeignAssetSaveButton.Select()
                                .BusinessLogic.ModelGroupItem_ForeignAssetSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ModelGroup_RepatAssetSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ModelGroup_RepatAsset" Then
                                _cfg.Fields.ModelGroup_RepatAssetSaveButton.Select()
                                .BusinessLogic.ModelGroup_RepatAssetSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                        ' The blocks are independent and each tests a different tab name, so their
                        ' order does not change which handler runs.
                        If _cfg.Fields.ModelGroupItem_RepatAssetSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ModelGroupItem_RepatAsset" Then
                                _cfg.Fields.ModelGroupItem_RepatAssetSaveButton.Select()
                                .BusinessLogic.ModelGroupItem_RepatAssetSaveButton_Click(Nothing, Nothing)
                            End If
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        ' F11 mirrors F12 for cancel buttons: focus moves to the visible tab's
                        ' cancel button and no cancel handler is called.
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            _cfg.Fields.MainCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "Contact" Then
                            _cfg.Fields.ContactCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "InvoiceSettings" Then
                            _cfg.Fields.InvoiceSettingsCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceLineType" Then
                            _cfg.Fields.ClientInvoiceLineTypeCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientInvoiceGroup" Then
                            _cfg.Fields.ClientInvoiceGroupCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientAssetModel" Then
                            _cfg.Fields.ClientAssetModelCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientBadgeLabel" Then
                            _cfg.Fields.ClientBadgeLabelCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ClientAssetType" Then
                            _cfg.Fields.ClientAssetTypeCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ModelGroup_ForeignAsset" Then
                            _cfg.Fields.ModelGroup_ForeignAssetCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ModelGroupItem_ForeignAsset" Then
                            _cfg.Fields.ModelGroupItem_ForeignAssetCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ModelGroup_RepatAsset" Then
                            _cfg.Fields.ModelGroup_RepatAssetCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "ModelGroupItem_RepatAsset" Then
                            _cfg.Fields.ModelGroupItem_RepatAssetCancelButton.Select()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Alt+C uses the same order as Alt+S: permission, then tab, then select
                        ' and call. Here every tab calls the same CancelButton_Click handler, so
                        ' the only per-tab difference on this path is which cancel button gets
                        ' focus.
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Main" Then
                                _cfg.Fields.MainCancelButton.Select()
                                ' As with save, the cancel handler receives Nothing for both
                                ' arguments.
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ContactCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Contact" Then
                                _cfg.Fields.ContactCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.InvoiceSettingsCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "InvoiceSettings" Then
                                _cfg.Fields.InvoiceSettingsCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ClientInvoiceLineTypeCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ClientInvoiceLineType" Then
                                _cfg.Fields.ClientInvoiceLineTypeCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ClientInvoiceGroupCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ClientInvoiceGroup" Then
                                _cfg.Fields.ClientInvoiceGroupCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ClientAssetModelCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ClientAssetModel" Then
                                _cfg.Fields.ClientAssetModelCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ClientBadgeLabelCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ClientBadgeLabel" Then
                                _cfg.Fields.ClientBadgeLabelCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ClientAssetTypeCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ClientAssetType" Then
                                _cfg.Fields.ClientAssetTypeCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ModelGroup_ForeignAssetCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ModelGroup_ForeignAsset" Then
                                _cfg.Fields.ModelGroup_ForeignAssetCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ModelGroupItem_ForeignAssetCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ModelGroupItem_ForeignAsset" Then
                                _cfg.Fields.ModelGroupItem_ForeignAssetCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ModelGroup_RepatAssetCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ModelGroup_RepatAsset" Then
                                _cfg.Fields.ModelGroup_RepatAssetCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        If _cfg.Fields.ModelGroupItem_RepatAssetCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "ModelGroupItem_RepatAsset" Then
                                _cfg.Fields.ModelGroupItem_RepatAssetCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                    End If
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' ScreenDataException carries its own parameter text and user message, which are
                ' passed on; any other exception is reported with those left as Nothing. The file
                ' path and method name go with the report.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                ' ScreenDataException is caught first because VB uses the first Catch clause that
                ' fits. A Catch for Exception placed above it would take that exception too, and
                ' its parameter text and user message would not be passed on.
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "KeyDown")
            Finally
                ' Runs after either catch and also when no exception was raised here, because it
                ' tests the abort flag rather than whether this call failed.
                If _cfg.IsAbortAndClose Then
                    ' ScreenCriticalError receives _cfg, the same object that SetAbortAndClose was
                    ' called on in either catch above.
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub
#End Region

#Region "Grid Activated functions"
        ''' <summary>
        ''' Activation handler for the main tab's grid. Unlike the filtered tabs, it has no filter
        ''' guard.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            ' Grids are initialised lazily the first time their tab is activated. Later
            ' activations skip this step.
            If Not _cfg.Fields.ClientTypeItemGrid.IsInitialised Then
                ' Initialisation happens before RefreshState and before any reload, so both of
                ' those always act on a grid that has been initialised.
                _cfg.Fields.ClientTypeItemGrid.Initialise()
            End If

            ' Runs on every activation of the main tab, before the reload test and even when no
            ' reload follows.
            _cfg.BusinessLogic.RefreshState_ClientTypeItemGrid()
            ' Reloads only on the screen's first pass, when the grid has unsaved changes, or when
            ' its data is marked invalid. Otherwise switching back to the tab keeps the rows
            ' already loaded. The grid is enabled only after a reload, so a grid left disabled
            ' stays so until its data is reloaded.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientTypeItemGrid.IsDirty OrElse Not ClientTypeItemGrid_DATA.IsValid Then
                ' Reached when any term of the condition is true. OrElse checks left to right and
                ' stops at the first true term, so on the screen's first pass IsDirty and the
                ' _DATA validity are not read. Trace: screen initialised, grid not dirty, data
                ' valid gives False, False, False, and this block is skipped.
                _cfg.DataBinder.Refresh_ClientTypeItemGrid()
                ' The permission is set only after the refresh call returns. If
                ' Refresh_ClientTypeItemGrid throws, the permission is left as it was, and the
                ' exception leaves this handler because it has no Try block.
                _cfg.Fields.ClientTypeItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub
        ''' <summary>
        ''' Contact grid follows the same lazy-initialise and conditional-reload rule, with no
        ''' filter check.
        ''' </summary>
        Public Sub RefreshGrids_ContactTab(sender As Object, e As EventArgs)
            ' Unlike the main tab, no RefreshState call sits between initialisation and the reload
            ' test here.
            If Not _cfg.Fields.ContactGrid.IsInitialised Then
                _cfg.Fields.ContactGrid.Initialise()
            End If


            ' Trace: once the screen is initialised, a user edit that marks ContactGrid dirty
            ' makes the second term true, so the next activation reloads the grid even when
            ' ContactGrid_DATA is still valid.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ContactGrid.IsDirty OrElse Not ContactGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_ContactGrid()
                ' Enabled is set only after a completed reload. A skipped reload leaves the grid's
                ' current permission unchanged.
                _cfg.Fields.ContactGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub
        ''' <summary>
        ''' Invoice line types are filtered per tab. Invalid filters clear and disable the grid
        ''' instead of loading it.
        ''' </summary>
        Public Sub RefreshGrids_ClientInvoiceLineTypeTab(sender As Object, e As EventArgs)
            ' Leaves the grid untouched while tab filters are being refreshed or filter events are
            ' still queued. This avoids a reload against half-updated filter values. The same
            ' guard is used on every filtered tab.
            If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then
                ' Exit Sub returns before any grid work, so a grid already showing rows keeps them
                ' and keeps its permission. Either condition alone blocks: a finished filter
                ' refresh with events still counted in TabFilterEventTally also stops this
                ' activation.
                Exit Sub
            End If

            ' With invalid filters the grid is cleared and disabled instead, so it never shows
            ' rows left from an earlier filter. It is initialised only once the filters are valid.
            If _cfg.DataBinder.ClientInvoiceLineTypeTabFilters_IsValid Then
                ' Initialisation happens only when the filters are valid. A tab whose filters are
                ' never valid on activation never has its grid initialised by this method.
                If Not _cfg.Fields.ClientInvoiceLineTypeGrid.IsInitialised Then
                    _cfg.Fields.ClientInvoiceLineTypeGrid.Initialise()
                End If


                ' Trace: filters valid, screen initialised, grid not dirty, data valid. All three
                ' terms are False, so there is no reload, and the grid keeps its rows and its
                ' current permission.
                If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceLineTypeGrid.IsDirty OrElse Not ClientInvoiceLineTypeGrid_DATA.IsValid Then
                    _cfg.DataBinder.Refresh_ClientInvoiceLineTypeGrid()
                    _cfg.Fields.ClientInvoiceLineTypeGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                End If
            Else
                ' Clear runs on every activation with invalid filters, even when the grid is
                ' already empty, so rows from an earlier valid filter never survive into this
                ' state.
                _cfg.Fields.ClientInvoiceLineTypeGrid.Clear()
                ' In this method, only the reload branch sets the permission back to Enabled.
                ' Disabling comes after Clear, so the grid is emptied before its permission
                ' changes.
                _cfg.Fields.ClientInvoiceLineTypeGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
            End If

        End Sub
        ''' <summary>
        ''' Same filter guard and clear-on-invalid rule as the invoice line type tab.
        ''' </summary>
        Public Sub RefreshGrids_ClientInvoiceGroupTab(sender As Object, e As EventArgs)
            ' Same guard as the invoice line type tab. While a filter refresh is busy or filter
            ' events are queued, this activation does nothing.
            If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then
                Exit Sub
            End If

            ' Validity comes from this tab's own filter property on the data binder, so each
            ' filtered tab judges its filters separately from the others.
            If _cfg.DataBinder.ClientInvoiceGroupTabFilters_IsValid Then
                If Not _cfg.Fields.ClientInvoiceGroupGrid.IsInitialised Then
                    _cfg.Fields.ClientInvoiceGroupGrid.Initialise()
                End If


                ' The reload rule and order match the other grids: refresh first, then set the
                ' permission to Enabled.
                If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientInvoiceGroupGrid.IsDirty OrElse Not ClientInvoiceGroupGrid_DATA.IsValid Then
                    _cfg.DataBinder.Refresh_ClientInvoiceGroupGrid()
                    _cfg.Fields.ClientInvoiceGroupGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                End If
            Else
                ' With invalid filters, the grid is emptied and disabled instead of loaded.
                _cfg.Fields.ClientInvoiceGroupGrid.Clear()
                _cfg.Fields.ClientInvoiceGroupGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
            End If

        End Sub
        ''' <summary>
        ''' Unfiltered tab: it always initialises and reloads by the shared dirty/invalid rule.
        ''' </summary>
        Public Sub RefreshGrids_ClientAssetModelTab(sender As Object, e As EventArgs)
            ' There is no filter guard here, so this runs even while a tab filter refresh is in
            ' progress or filter events are queued.
            If Not _cfg.Fields.ClientAssetModelGrid.IsInitialised Then
                _cfg.Fields.ClientAssetModelGrid.Initialise()
            End If


            ' On the screen's first pass, the OrElse chain stops at the first term, and the grid
            ' loads whatever its dirty flag or data validity would say.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientAssetModelGrid.IsDirty OrElse Not ClientAssetModelGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_ClientAssetModelGrid()
                _cfg.Fields.ClientAssetModelGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub
        ''' <summary>
        ''' Unfiltered tab, same rule as the asset model grid.
        ''' </summary>
        Public Sub RefreshGrids_ClientBadgeLabelTab(sender As Object, e As EventArgs)
            ' Lazy initialisation as on the asset model tab: only the first activation calls
            ' Initialise.
            If Not _cfg.Fields.ClientBadgeLabelGrid.IsInitialised Then
                _cfg.Fields.ClientBadgeLabelGrid.Initialise()
            End If


            ' Same three-term reload test. Unsaved edits in the badge label grid force a reload
            ' the next time the tab is activated.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientBadgeLabelGrid.IsDirty OrElse Not ClientBadgeLabelGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_ClientBadgeLabelGrid()
                _cfg.Fields.ClientBadgeLabelGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub
        ''' <summary>
        ''' Unfiltered tab, same rule as the asset model grid.
        ''' </summary>
        Public Sub RefreshGrids_ClientAssetTypeTab(sender As Object, e As EventArgs)
            ' Initialisation again precedes the reload test, so Refresh_ClientAssetTypeGrid always
            ' runs against an initialised grid.
            If Not _cfg.Fields.ClientAssetTypeGrid.IsInitialised Then
                _cfg.Fields.ClientAssetTypeGrid.Initialise()
            End If


            ' If the screen is initialised and nothing is dirty or invalid, returning to this tab
            ' keeps the rows it already has.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientAssetTypeGrid.IsDirty OrElse Not ClientAssetTypeGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_ClientAssetTypeGrid()
                _cfg.Fields.ClientAssetTypeGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub
        ''' <summary>
        ''' Filtered tab: it waits while tab filter refresh is busy and clears the grid when its
        ''' filters are invalid.
        ''' </summary>
        Public Sub RefreshGrids_ModelGroup_ForeignAssetTab(sender As Object, e As EventArgs)
            ' Same guard as the other filtered tabs. The tab is left exactly as it was until
            ' filter refresh and queued filter events are finished.
            If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then
                Exit Sub
            End If

            ' ModelGroup_ForeignAssetTabFilters_IsValid decides both initialisation and loading
            ' for this grid. When it is false, neither happens.
            If _cfg.DataBinder.ModelGroup_ForeignAssetTabFilters_IsValid Then
                If Not _cfg.Fields.ModelGroup_ForeignAssetGrid.IsInitialised Then
                    _cfg.Fields.ModelGroup_ForeignAssetGrid.Initialise()
                End If


                ' Trace: on the screen's first pass with valid filters, the first term is true, so
                ' the grid loads and is enabled whatever its dirty state or data validity.
                If Not _cfg.IsInitialised OrElse _cfg.Fields.ModelGroup_ForeignAssetGrid.IsDirty OrElse Not ModelGroup_ForeignAssetGrid_DATA.IsValid Then
                    _cfg.DataBinder.Refresh_ModelGroup_ForeignAssetGrid()
                    _cfg.Fields.ModelGroup_ForeignAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                End If
            Else
                ' With invalid filters, any rows from a previous valid filter are removed before
                ' the grid is disabled.
                _cfg.Fields.ModelGroup_ForeignAssetGrid.Clear()
                _cfg.Fields.ModelGroup_ForeignAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
            End If

        End Sub
#End Region

    End Class
End Namespace
