' Drives a filtered summary screen with two summary grids and three export buttons. It responds to
' filter-panel edits, button clicks and keystrokes. Every filter change re-evaluates whether the
' Filter button may be enabled, clears both grid caches, hides the content panel once the screen
' is initialised and calls RefreshState, so the results on show never outlive the filters that
' produced them. Cascading combos reload their dependent lists through the data layer, with event
' suppression switched on only while each list is refilled. RefreshState builds a State from the
' grid caches and enables or disables the exports from it, while the tab refresh methods reload a
' grid only when needed.
Namespace SalesOrderLine_OperativeSummary.Details
    ''' <summary>
    ''' Screen logic for the operative summary. Filter-panel handlers and KeyDown catch every
    ''' exception into SetAbortAndClose, and their Finally blocks raise ScreenCriticalError. Export
    ''' handlers log and show custom-method exceptions, so the screen stays open.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' The shared screen configuration. Every handler reads fields, the data binder, custom
        ''' methods and abort flags through it, and writes state back to it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Assigned only in RefreshState, so CurrentState reflects the grid caches as they stood at
        ''' the last RefreshState call.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Any tab switch asks the shared configuration to refresh, without checking which tab is
        ''' now showing.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' The export is done entirely by the custom method. A message box appears when the
        ''' result carries a message. An exception is logged, shown and leaves the screen open.
        ''' </summary>
        Public Sub ExportSalesOrderLine_OperativeSummaryTotalButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim F As Fields = _cfg.Fields

            Try

                ' The result is stored on the shared configuration rather than in a local, so it
                ' stays readable after the handler returns. If the custom method throws, the
                ' assignment never happens and the previous result stays in place.
                _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_OperativeSummaryTotalButton_Click(sender, e)

                If _cfg.CustomMethodResult.HasMessage Then
                    ' A result with no message produces no feedback here, so any confirmation of a
                    ' successful export has to come from the custom method itself.
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Same pattern as the total export: delegate, show any message, log and show exceptions.
        ''' </summary>
        Public Sub ExportSalesOrderLine_OperativeSummarySubTotalButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim F As Fields = _cfg.Fields

            Try

                ' As with the total export, the sub-total result replaces whatever
                ' CustomMethodResult held before, and the previous value survives only when the
                ' call throws.
                _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_OperativeSummarySubTotalButton_Click(sender, e)

                If _cfg.CustomMethodResult.HasMessage Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Same pattern as the other exports: delegate, show any message, log and show exceptions.
        ''' </summary>
        Public Sub ExportSalesOrderLine_OperativeProcessingButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim F As Fields = _cfg.Fields

            Try

                _cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_OperativeProcessingButton_Click(sender, e)

                If _cfg.CustomMethodResult.HasMessage Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Intercepts a short list of shortcut keys before the hosting client can act on them. Each
        ''' matched combination returns at once, and any other key falls through untouched. Failures
        ''' go to SetAbortAndClose, as in the filter handlers.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Try

                With _cfg
                    ' we need to capture a short-list of keypress combinations to 
                    ' prevent the client (VB6) interfering (e.g. Alt-F-x, Alt-X, Alt-S
                    ' and Alt-F4) do all this here.

                    ' don't let the client interfere with our context help
                    If (e.KeyCode = Keys.F11) Then Exit Sub

                    ' don't let the client interfere with our Client Addition
                    If (e.Alt And e.KeyCode = Keys.C) Then Exit Sub

                    ' don't let the client interfere with our filter panel toggle
                    If (e.KeyCode = Keys.F4) Then
                        ' The filter panel counts as collapsed when the expanded-filter-panel
                        ' column of the main form's dock has width 0. F4 then highlights the
                        ' button that would toggle the panel, Expand when collapsed and Collapse
                        ' otherwise, rather than toggling it directly.
                        If (RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        ' Exit Sub inside the Try still runs the Finally block, so an abort flag
                        ' already set on the configuration raises ScreenCriticalError even on
                        ' these early returns.
                        Exit Sub
                    End If

                    ' don't let the client interfere with our filter screen
                    If (e.Alt And e.KeyCode = Keys.F) Then
                        ' Alt+F runs the filter only when the button's current permission resolves
                        ' to Enabled, so the shortcut cannot bypass a Filter button that the
                        ' filter-change handlers have disabled.
                        If (.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' Passed Nothing for sender and args. FilterButton_Click in this class
                            ' reads neither, so it behaves the same as a real click.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    ' don't let the client interfere with our screen clear
                    If (e.Alt And e.KeyCode = Keys.L) Then
                        ' Alt+L follows the same permission rule as Alt+F, and
                        ' ClearFilterButton_Click here likewise ignores its Nothing arguments.
                        If (.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' A ScreenDataException carries parameter text and a user message, which are
                ' passed on separately. Any other exception is handed over bare.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs on every exit path, including the early Exit Sub branches, and escalates to
                ' the main form only when an abort has been recorded.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Initialises the total grid on first use, then reloads it only when the screen is not yet
        ''' initialised, the grid is dirty or its cached data fails IsValid.
        ''' </summary>
        Public Sub RefreshGrids_SalesOrderLine_OperativeSummaryTotalTab(ByVal sender As Object, ByVal e As EventArgs)

            ' Guarded by IsInitialised, so Initialise runs at most once per grid, even when no
            ' reload follows.
            If Not _cfg.Fields.SalesOrderLine_OperativeSummaryTotalGrid.IsInitialised Then _cfg.Fields.SalesOrderLine_OperativeSummaryTotalGrid.Initialise()

            If Not _cfg.IsInitialised OrElse
                _cfg.Fields.SalesOrderLine_OperativeSummaryTotalGrid.IsDirty OrElse
                Not SalesOrderLine_OperativeSummaryTotalGrid_DATA.IsValid() Then

                ' We always MUST Refresh this grid because it contains totals where the Grid Row is the only one.
                _cfg.DataBinder.Refresh_SalesOrderLine_OperativeSummaryTotalGrid()
                ' The grid is enabled through its dependency permission only after a reload. When
                ' no reload is needed, the permission keeps whatever value it already had.
                _cfg.Fields.SalesOrderLine_OperativeSummaryTotalGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Same rules as the total-tab refresh, applied to the sub-total grid and its own cache.
        ''' </summary>
        Public Sub RefreshGrids_SalesOrderLine_OperativeSummarySubTotalTab(ByVal sender As Object, ByVal e As EventArgs)

            If Not _cfg.Fields.SalesOrderLine_OperativeSummarySubTotalGrid.IsInitialised Then _cfg.Fields.SalesOrderLine_OperativeSummarySubTotalGrid.Initialise()

            If Not _cfg.IsInitialised OrElse
                _cfg.Fields.SalesOrderLine_OperativeSummarySubTotalGrid.IsDirty OrElse
                Not SalesOrderLine_OperativeSummarySubTotalGrid_DATA.IsValid() Then

                ' We always MUST Refresh this grid because it contains totals where the Grid Row is the only one.
                _cfg.DataBinder.Refresh_SalesOrderLine_OperativeSummarySubTotalGrid()
                _cfg.Fields.SalesOrderLine_OperativeSummarySubTotalGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Validates the date range. When it passes, it clears both grid caches, marks the filter
        ''' as applied and asks the configuration to refresh. Example: From 10/03 and To 09/03 add
        ''' one error, the message box shows it, and the method returns with caches and
        ''' IsFilterButtonClicked unchanged.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim F As Fields = _cfg.Fields
            ' Errors are collected in a list so every failed check is reported in a single
            ' message, with entries joined by CRLF.
            Dim errors As New List(Of String)

            If (F.DateFromFilterDatePicker.Value > F.DateToFilterDatePicker.Value) Then errors.Add("'Processed Date From' cannot be after 'Processed Date To'")

            If errors.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
                Exit Sub
            End If

            ' Always clear these caches and refresh, so the summary always reflect the filters selected
            SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
            SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing

            ' Set before Refresh so the flag is already True when the refresh runs. Each
            ' filter-change handler sets it back to False once the screen is initialised.
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()

        End Sub

        ''' <summary>
        ''' Restores the filter panel to its defaults without validation. Grid caches are cleared,
        ''' the spawn parameters are replaced with a fresh instance, both dates are set to the day
        ''' before the system date, and every combo is emptied.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim F As Fields = _cfg.Fields

            SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
            SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters()

            ' The null-conditional ?. means a Nothing SysDate leaves the date Nothing instead of
            ' throwing. Example: a SysDate of 15/06 gives 14/06 for both From and To, a one-day
            ' range that passes the From-not-after-To check.
            F.DateFromFilterDatePicker.Value = GALROREN.Common.Helpers.APSV.SysDate?.AddDays(-1)
            F.DateToFilterDatePicker.Value = GALROREN.Common.Helpers.APSV.SysDate?.AddDays(-1)
            ' New Integer? is an empty nullable, so each combo ends with no selection rather than
            ' with a chosen item.
            F.UserRoleIDFilterComboBox.SelectedValue = New Integer?
            F.ProcessedByUIDFilterComboBox.SelectedValue = New Integer?
            F.ConsignmentClientIDFilterComboBox.SelectedValue = New Integer?
            F.AssetTypeIDFilterComboBox.SelectedValue = New Integer?
            F.AssetModelIDFilterComboBox.SelectedValue = New Integer?
            F.ServiceContractIDFilterComboBox.SelectedValue = New Integer?

            ' Unlike FilterButton_Click, the filter is marked as not applied before the refresh.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End Sub

        ''' <summary>
        ''' Collapses the filter panel, passing whether content is showing. It then asks the
        ''' configuration to select the next control, starting from the first control of the content
        ''' panel.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Precondition: the content panel must hold at least one control, because Controls(0)
            ' is read without a check.
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)

        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' After expanding, focus goes to the first filter so the user can edit filters
            ' straight away.
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Re-evaluates the Filter button's ModalPermissionType from Filters_IsValid, then
        ''' invalidates both grids, hides the stale content and recomputes the export permissions.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                Dim F As Fields = _cfg.Fields

                ' Enabled and Disabled are the only outcomes, so after every date change the
                ' button follows filter validity in either direction.
                If _cfg.DataBinder.Filters_IsValid Then
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If


                ' Always clear these caches and refresh, so the summary always reflect the filters selected
                SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
                SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing

                ' Before initialisation the screen is still being set up, so the applied flag and
                ' content visibility are left alone. Afterwards, any change hides the content
                ' panel and marks the filter as no longer applied.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Called after both caches are cleared, so the State it builds sees both as
                ' Nothing.
                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The Finally also runs after a successful pass, but it escalates only when an
                ' abort flag is set.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Mirrors the From-date handler for the To date. The ordering of the two dates is checked
        ''' only in FilterButton_Click.
        ''' </summary>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                Dim F As Fields = _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If


                ' Always clear these caches and refresh, so the summary always reflect the filters selected
                SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
                SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Besides the shared steps, a role change resets the processed-by combo and reloads it
        ''' with users for the newly selected role.
        ''' </summary>
        Public Sub UserRoleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim F As Fields = _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' Cleared before the reload so a user belonging to the previous role cannot stay
                ' selected.
                F.ProcessedByUIDFilterComboBox.SelectedValue = New Integer?
                ' The selected role, which may be empty, is passed straight to the user list
                ' query. The returned item is kept in FILTER_PANEL_DATA for the combo to bind to.
                FILTER_PANEL_DATA.ProcessedByUID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.Get(True, F.UserRoleIDFilterComboBox.SelectedValue, True, False)
                If Not FILTER_PANEL_DATA.ProcessedByUID_CACHEITEM.Success Then
                    ' A failed load becomes a ScreenDataException. It is caught below and sent to
                    ' SetAbortAndClose, so a broken lookup closes the screen.
                    Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProcessedByUID_CACHEITEM, False)
                Else

                    ' IsSuppressEvents is a shared setting. It is switched on only for the
                    ' Initialize call and set back to False straight after, so it wraps nothing
                    ' but the refill.
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    F.ProcessedByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProcessedByUID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, GALROREN.Common.DAL.Silos.DBUser_SimpleList.Fields.USERINITIALS)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

                    ' Enabled only after a successful refill, so the combo stays in its previous
                    ' permission state when the load throws.
                    F.ProcessedByUIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                End If


                ' Always clear these caches and refresh, so the summary always reflect the filters selected
                SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
                SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Runs only the shared steps (permission re-check, cache clearing, hiding content and
        ''' RefreshState) and loads no dependent list.
        ''' </summary>
        Public Sub ProcessedByUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim F As Fields = _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If


                ' Always clear these caches and refresh, so the summary always reflect the filters selected
                SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
                SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' A client change resets the service contract selection, because the contract list depends
        ''' on both asset type and client.
        ''' </summary>
        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim F As Fields = _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                F.ServiceContractIDFilterComboBox.SelectedValue = New Integer?

                ' Both asset type and client must be chosen. Example: asset type 3 with no client
                ' goes to the Else branch, which clears the contract combo and makes it read-only.
                If F.AssetTypeIDFilterComboBox.SelectedValue.HasValue And F.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then

                    ' Only asset type and client are passed as filters. The remaining positions
                    ' are empty nullables and False flags.
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.Get(New Integer?,
                                                                                                                                     F.AssetTypeIDFilterComboBox.SelectedValue, New Integer?,
                                                                                                                                     F.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                                                                                     False, False, False, False)
                    If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then
                        Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False)
                    Else

                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        F.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

                        F.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    End If
                Else

                    ' Clearing the combo and making it read-only stops the user from picking a
                    ' contract while the selection it depends on is incomplete.
                    F.ServiceContractIDFilterComboBox.Clear()
                    F.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

                End If

                ' Always clear these caches and refresh, so the summary always reflect the filters selected
                SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
                SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Asset type drives two dependent combos. Models are filtered by type alone, then service
        ''' contracts by type and client, and each is reset before it reloads.
        ''' </summary>
        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim F As Fields = _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' The model selection is emptied first so a model of the old type cannot stay
                ' selected.
                F.AssetModelIDFilterComboBox.SelectedValue = New Integer?

                ' An empty asset type skips the query, clears the model combo and makes it
                ' read-only.
                If F.AssetTypeIDFilterComboBox.SelectedValue.HasValue Then

                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(New Integer?,
                                                                                                                           F.AssetTypeIDFilterComboBox.SelectedValue,
                                                                                                                           False)
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
                        Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False)
                    Else

                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        F.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

                        F.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    End If
                Else

                    F.AssetModelIDFilterComboBox.Clear()
                    F.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

                End If

                ' Repeats the client handler's contract logic, because the contract list also
                ' depends on asset type and must follow a type change.
                F.ServiceContractIDFilterComboBox.SelectedValue = New Integer?

                If F.AssetTypeIDFilterComboBox.SelectedValue.HasValue And F.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then

                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.Get(New Integer?,
                                                                                                                                     F.AssetTypeIDFilterComboBox.SelectedValue, New Integer?,
                                                                                                                                     F.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                                                                                     False, False, False, False)
                    If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then
                        Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False)
                    Else

                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        F.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

                        F.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    End If
                Else

                    F.ServiceContractIDFilterComboBox.Clear()
                    F.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

                End If

                ' Always clear these caches and refresh, so the summary always reflect the filters selected
                SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
                SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Runs only the shared steps, since a model choice feeds no further combo.
        ''' </summary>
        Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim F As Fields = _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If


                ' Always clear these caches and refresh, so the summary always reflect the filters selected
                SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
                SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Runs only the shared steps, since the service contract is the last combo in the cascade.
        ''' </summary>
        Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim F As Fields = _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If


                ' Always clear these caches and refresh, so the summary always reflect the filters selected
                SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
                SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' When focus leaves, checks the From date against the picker's own MinValue and MaxValue,
        ''' and blanks it with a message when it is out of range.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            Dim F As Fields = _cfg.Fields

            If Not F.DateFromFilterDatePicker.Value Is Nothing Then
                Dim min As Date = F.DateFromFilterDatePicker.MinValue
                ' Example: with a MinValue of 01/01/2020, an entry of 15/12/2019 shows "'Processed
                ' Date From' cannot be before 01/01/2020" and blanks the value.
                If F.DateFromFilterDatePicker.Value < min Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Processed Date From' cannot be before {0:dd/MM/yyyy}", F.DateFromFilterDatePicker.MinValue), False)
                    F.DateFromFilterDatePicker.Value = Nothing
                End If
            End If

            ' Value is checked for Nothing again, so once the minimum check has blanked the date,
            ' the maximum check is skipped and only one message appears.
            If Not F.DateFromFilterDatePicker.Value Is Nothing Then
                Dim max As Date = F.DateFromFilterDatePicker.MaxValue
                If F.DateFromFilterDatePicker.Value > max Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Processed Date From' cannot be after {0:dd/MM/yyyy}", F.DateFromFilterDatePicker.MaxValue), False)
                    F.DateFromFilterDatePicker.Value = Nothing
                End If
            End If

        End Sub

        ''' <summary>
        ''' Applies the same two-step range check to the To date against its own limits.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            Dim F As Fields = _cfg.Fields

            If Not F.DateToFilterDatePicker.Value Is Nothing Then
                Dim min As Date = F.DateToFilterDatePicker.MinValue
                If F.DateToFilterDatePicker.Value < min Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Processed Date To' cannot be before {0:dd/MM/yyyy}", F.DateToFilterDatePicker.MinValue), False)
                    F.DateToFilterDatePicker.Value = Nothing
                End If
            End If

            If Not F.DateToFilterDatePicker.Value Is Nothing Then
                Dim max As Date = F.DateToFilterDatePicker.MaxValue
                If F.DateToFilterDatePicker.Value > max Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Processed Date To' cannot be after {0:dd/MM/yyyy}", F.DateToFilterDatePicker.MaxValue), False)
                    F.DateToFilterDatePicker.Value = Nothing
                End If
            End If

        End Sub

        ''' <summary>
        ''' Builds the screen state from the two grid caches alone. The flag passed is True only
        ''' when both caches are Nothing, so a single loaded grid makes it False.
        ''' </summary>
        Protected Function GetState() As State
            Dim F As Fields = _cfg.Fields

            Return New State(SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem Is Nothing AndAlso
                             SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem Is Nothing)

        End Function

        ''' <summary>
        ''' Recomputes CurrentState and reapplies permissions for both tabs and all three export
        ''' buttons.
        ''' </summary>
        Public Sub RefreshState()

            Try
                Dim F As Fields = _cfg.Fields

                _currentState = GetState()

                ' Each control's state permission is reset before the conditions are checked
                ' again, so a Disabled state from an earlier call does not carry over.
                F.SalesOrderLine_OperativeSummaryTotalTab.ControlPermissions.ResetState()
                F.SalesOrderLine_OperativeSummarySubTotalTab.ControlPermissions.ResetState()
                F.ExportSalesOrderLine_OperativeSummaryTotalButton.ControlPermissions.ResetState()
                F.ExportSalesOrderLine_OperativeSummarySubTotalButton.ControlPermissions.ResetState()
                F.ExportSalesOrderLine_OperativeProcessingButton.ControlPermissions.ResetState()

                ' All three export buttons are disabled by the same HasInvalidGrid condition, so
                ' they are always enabled or disabled together.
                If CurrentState.HasInvalidGrid Then
                    F.ExportSalesOrderLine_OperativeSummaryTotalButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                If CurrentState.HasInvalidGrid Then
                    F.ExportSalesOrderLine_OperativeSummarySubTotalButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                If CurrentState.HasInvalidGrid Then
                    F.ExportSalesOrderLine_OperativeProcessingButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' The tabs get no state condition, so for them this apply step only applies the
                ' reset.
                F.ExportSalesOrderLine_OperativeSummaryTotalButton.ControlPermissions.ApplyPermissionType()
                F.ExportSalesOrderLine_OperativeSummarySubTotalButton.ControlPermissions.ApplyPermissionType()
                F.ExportSalesOrderLine_OperativeProcessingButton.ControlPermissions.ApplyPermissionType()
                F.SalesOrderLine_OperativeSummaryTotalTab.ControlPermissions.ApplyPermissionType()
                F.SalesOrderLine_OperativeSummarySubTotalTab.ControlPermissions.ApplyPermissionType()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

    End Class
End Namespace
