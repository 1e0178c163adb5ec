' Handles the user events of a list screen of database users: keyboard shortcuts, the filter
' panel, grid row buttons and an Excel export. Every handler works through the Configuration held
' in _cfg, which supplies the screen fields, the data binder, Refresh and the abort-and-close
' flag. Changing a filter clears the cached grid data, hides the content panel once the screen is
' initialised, and calls RefreshState, which rebuilds the State from that cache and disables
' export while there is no grid data. Add and edit open the editor dialog and refresh afterwards,
' while row actions run data-layer procedures, report their outcome in message boxes and refresh
' the screen.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Reports.DBUser.Excel
Imports GALROREN.Common.Structures

Namespace DBUser.List
    Public Class BusinessLogic

        ''' <summary>
        ''' Set once by the constructor and never replaced. Handlers reach the fields and binder
        ''' through it, and KeyDown also calls click handlers through _cfg.BusinessLogic.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Remains Nothing until RefreshState first runs. After that, each call replaces it with a
        ''' new State.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#Region " New "

        Public Sub New(config As Configuration)
            _cfg = config

        End Sub

#End Region

#Region " Screen Events "

#Region " Screen KeyDown "

        ''' <summary>
        ''' Each recognised shortcut returns as soon as it is handled, so one key press triggers at
        ''' most one action; keys not listed fall through and do nothing. In VB the comparison binds
        ''' tighter than And, so the Alt tests read as e.Alt And (KeyCode = key).
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        ' Ignore Browser Full Screen
                        Return
                    End If

                    If e.Alt And e.KeyCode = Keys.C Then
                        ' Ignore Close Tab
                        Return
                    End If

                    If e.KeyCode = Keys.F4 Then
                        ' F4 acts as a toggle. A zero-width expanded-filter column means the panel
                        ' is collapsed, so the expand button is highlighted; any other width
                        ' highlights the collapse button.
                        If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Return
                    End If

                    If e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F only filters when the button's current permission is Enabled,
                        ' matching what a mouse click would allow. The button is selected first so
                        ' focus lands on it, and the handler receives Nothing arguments because it
                        ' ignores them.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            Call .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                    If e.Alt And e.KeyCode = Keys.L Then
                        ' Alt+L follows the same pattern for the clear button: it checks the
                        ' permission, moves focus and calls the handler directly.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            Call .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If
                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message through; any
                ' other exception passes only the exception. Finally checks the flag even when
                ' nothing was thrown here, so an abort already set on _cfg also ends in
                ' ScreenCriticalError.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#End Region

#Region " Grid Events "

#Region " RefreshGrids_GridTab "

        ''' <summary>
        ''' The grid is initialised lazily on the first visit to its tab. Data is reloaded only if
        ''' the screen is not yet initialised, the grid is dirty, or the cache is not valid, so
        ''' switching back to a tab with a valid cache does not query again.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

#End Region

#Region " Add DBUser Button OnClick "

        Public Sub ADDDBUSERBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult
                ' The SpawnParameters are left empty and no DBUserID is set, which opens the
                ' editor for a new user.
                result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.DBUser.Editor.Configuration), New GALROREN.Main.Screens.DBUser.Editor.SpawnParameters)

                ' A refresh runs on any result except Cancel, and also on Cancel when
                ' HasRowVersionValidation is set. A cancel with row-version validation therefore
                ' both refreshes and returns focus to the first filter.
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                    _cfg.Refresh()
                End If

                If result.Result = DialogResult.Cancel Then
                    _cfg.SelectFirstFilter()
                End If
            End With
        End Sub

#End Region

#Region " Grid_ButtonClick "

        ''' <summary>
        ''' Dispatches on the button's name string, and an unrecognised name does nothing. Each
        ''' branch reads the row values it needs, such as DBUserID.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITDBUSERBUTTON"
                        ' A row with no DBUserID is the add row, so its Edit button is ignored.
                        If row.Value(Fields.Grid_Columns.DBUserID) Is Nothing Then
                            ' Ignore Edit Button click on Add Row
                            Return
                        End If

                        Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult
                        Dim parms As New GALROREN.Main.Screens.DBUser.Editor.SpawnParameters
                        ' The row's DBUserID is passed so that the editor opens the existing user.
                        ' The refresh rule that follows is the same as for the Add button, but
                        ' focus is not moved on cancel.
                        parms.DBUserID = row.Value(Fields.Grid_Columns.DBUserID)
                        result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.DBUser.Editor.Configuration), parms)

                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                    Case "GRID_EMAILVERIFYREQUESTBUTTON"
                        ' The Boolean returned by EmailVerifyRequest is not used here, because
                        ' that method shows its own messages.
                        _cfg.BusinessLogic.EmailVerifyRequest(row)

                    Case "GRID_RESETPASSWORDBUTTON"
                        Try
                            Dim result As ICustomMethodResult
                            ' A CustomMethodError carries the failure's message, and a success
                            ' does not show one. Any exception is logged and then swallowed, so
                            ' the screen stays open.
                            result = _cfg.BusinessLogic.Grid_ResetPasswordButton_Action(row)
                            If result.HasMessage Then MessageBoxHelper.ShowOK(result.UserMessage)
                        Catch ex As System.Exception
                            MainForm.LogCustomMethodException(ex)
                            Exit Sub
                        End Try

                End Select
            End With
        End Sub

#End Region

#Region " Grid_RowDoubleClick "

        ''' <summary>
        ''' A double-click acts as Edit when the edit button is Enabled. It also acts as Edit under
        ''' EnabledPrecheck, provided the button is neither a data action nor modal. The call goes
        ''' through Grid_ButtonClick, so the add-row guard still applies.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If Fields.Grid_Columns.EditDBUserButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse _
                   (Fields.Grid_Columns.EditDBUserButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledPrecheck AndAlso _
                    Not Fields.Grid_Columns.EditDBUserButton.IsDataAction AndAlso _
                    Not Fields.Grid_Columns.EditDBUserButton.ControlPermissions.IsModal) Then

                    Call Grid_ButtonClick(sender, "GRID_EDITDBUSERBUTTON", row)
                End If
            End With
        End Sub

#End Region

#End Region

#Region " Filter Control events "

#Region " Filter Button OnClick "

        Public Sub FilterButton_Click(ByVal sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Clearing the cache before Refresh forces fresh data instead of reusing rows
                ' fetched under earlier filter values.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

#End Region

#Region " Clear Filter Button OnClick "

        Public Sub ClearFilterButton_Click(ByVal sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' New SpawnParameters drop any values the screen was opened with. The controls are
                ' then reset to their defaults: no role, composite-active checked, use-case
                ' unchecked, empty search text and IsNotSystemFilter True.
                _cfg.SpawnParameters = New SpawnParameters

                .UserRoleIDFilterComboBox.SelectedValue = Nothing
                .IsCompositeActiveFilterCheckBox.IsChecked = True
                .IsUseCase4AuthorisedFilterCheckBox.IsChecked = False
                .DBSearchTextFilterTextBox.Value = Nothing
                .IsNotSystemFilter = True
                ' IsFilterButtonClicked is set to False here, while FilterButton_Click sets it to
                ' True. This lets Refresh tell an explicit filter apart from a reset.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

#End Region

#Region " Collapse Filter Panel Button OnClick "

        ''' <summary>
        ''' Collapses the panel and then moves focus forward from the first child of the content
        ''' panel. DirectCast throws if the found panel is not a TableLayoutPanel, and Controls(0)
        ''' requires at least one child.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, e As EventArgs)
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing),
                                              TableLayoutPanel).Controls(0),
                                   True)
        End Sub

#End Region

#Region " Expand Filter Panel Button OnClick "

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, e As EventArgs)
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' After expanding, focus returns to the first filter, as it does when an add is
            ' cancelled.
            _cfg.SelectFirstFilter()
        End Sub

#End Region

#Region " UserRoleIDFilterComboBox_SelectedValueChanged "

        ''' <summary>
        ''' The four filter-change handlers share identical steps. The filter button's modal
        ''' permission follows Filters_IsValid, so it is disabled while a mandatory filter is
        ''' missing.
        ''' </summary>
        Public Sub UserRoleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Need only check for mandatory filters when setting the Filter button state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    ' Stale results are dropped whenever a filter changes. For example, after a
                    ' filter returns rows, changing the role sets the cache to Nothing. GetState
                    ' then reports no grid data, and RefreshState disables export until Filter is
                    ' pressed again.
                    Grid_DATA.CacheItem = Nothing

                    ' The flag and panel visibility are left alone before initialisation, so that
                    ' setting the filters up during screen load does not hide the content panel.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " IsCompositeActiveFilterCheckBox_ToggleStateChanged "

        ''' <summary>
        ''' Runs the same steps as the role combo handler whenever the composite-active box is
        ''' toggled.
        ''' </summary>
        Public Sub IsCompositeActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Need only check for mandatory filters when setting the Filter button state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " IsUseCase4AuthorisedFilterCheckBox_ToggleStateChanged "

        ''' <summary>
        ''' Runs the same steps as the role combo handler for the use-case checkbox.
        ''' </summary>
        Public Sub IsUseCase4AuthorisedFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Need only check for mandatory filters when setting the Filter button state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " DBSearchTextFilterTextBox_TextChanged "

        ''' <summary>
        ''' Runs on each change to the search text, so every edit clears the cache and hides the
        ''' content until Filter is pressed.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Need only check for mandatory filters when setting the Filter button state
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#End Region

#Region " State Machine "

#Region " Get State "

        Protected Function GetState() As State
            With _cfg.Fields
                ' The State receives True when there is no cache or when GeneralHelpers.IsEmpty
                ' finds its Data empty. RefreshState reads that outcome back as HasNoGridData.
                Return New State((Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)))
            End With
        End Function

#End Region

#Region " Refresh State "

        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' Both permissions are reset before the new state is applied. This stops a
                    ' Disabled left over from an earlier empty state from persisting once data
                    ' exists.
                    .GridTab.ControlPermissions.ResetState
                    .ExportReportButton.ControlPermissions.ResetState

                    If _currentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    End If

                    ' The state permission must be set before ApplyPermissionType runs. The grid
                    ' tab is reset and reapplied with no change in between.
                    .ExportReportButton.ControlPermissions.ApplyPermissionType
                    .GridTab.ControlPermissions.ApplyPermissionType
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#End Region

#Region " Grid Actions "

        Friend Function EmailVerifyRequest(row As GridRow) As Boolean
            Dim result As GALROREN.Common.DAL.Framework.ProcResult
            Dim succeeded As Boolean
            Dim msg As String

            With _cfg.Fields
                msg = "Are you sure you want to resend the Verify Request?"
                ' The user is asked to confirm first, and answering No returns False without
                ' calling the data layer.
                If Not String.IsNullOrEmpty(msg) AndAlso MessageBoxHelper.ShowYesNo(msg) = DialogResult.No Then
                    Return False
                End If

                succeeded = True
                result = DataLayer.DBUser_VerifyRequest.Execute(row.Value(Fields.Grid_Columns.DBUserID))
                If Not result.Success Then
                    succeeded = False
                    ' Validation failures are not logged but still show their user message. Other
                    ' failures are logged and shown.
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                ' Refresh runs whether or not the request succeeded, and before the success
                ' message is shown.
                _cfg.Refresh()

                If succeeded Then
                    MessageBoxHelper.ShowOK(String.Format("The Verification Request has been added to the queue.{0}{1}The user will receive an email containing instructions on how to verify their account.", vbCrLf, vbCrLf))
                End If

                Return succeeded
            End With
        End Function

#End Region

#Region " Grid Button Actions "

        ''' <summary>
        ''' Returns CustomMethodSuccess when the user declines or the request succeeds. It returns
        ''' CustomMethodError wrapping the failed ProcResult, which Grid_ButtonClick shows through
        ''' HasMessage.
        ''' </summary>
        Friend Function Grid_ResetPasswordButton_Action(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to reset the password for User '{0}'?", row.Value(Fields.Grid_Columns.DisplayName))) = DialogResult.Yes Then

                    Dim result As GALROREN.Common.DAL.Framework.ProcResult
                    ' The second argument is passed as False, and the row's DBUserID identifies
                    ' the user.
                    result = DataLayer.DBUser_AdminPasswordResetRequest.Execute(row.Value(Fields.Grid_Columns.DBUserID), False)
                    If Not result.Success Then
                        Return New GALROREN.Common.Structures.CustomMethodError(result)
                    End If

                    ' The IsWebUser value selects which message is shown. In VB a Nothing value
                    ' converts to False, so such a row gets the temporary-password message.
                    If row.Value(Fields.Grid_Columns.IsWebUser) Then
                        MessageBoxHelper.ShowOK(String.Format("The Password Reset Request has been added to the queue.{0}{1}The User will receive an email containing instructions on how to reset their password.", vbCrLf, vbCrLf))
                    Else
                        MessageBoxHelper.ShowOK(String.Format("The Password Reset Request has been added to the queue.{0}{1}The User will receive an email containing their username and a temporary password. They will be required to change their password on first login.", vbCrLf, vbCrLf))
                    End If

                    ' The screen is refreshed only after a successful request, unlike
                    ' EmailVerifyRequest, which refreshes on failure too.
                    _cfg.Refresh()

                End If

                Return New GALROREN.Common.Structures.CustomMethodSuccess

            End With
        End Function

#End Region

#Region " Report Button Actions "

        Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    ' The report is built from the filter controls' current values, not from the
                    ' cached grid data. IsChecked.Value throws if a checkbox has no value, and the
                    ' general catch below handles that.
                    Dim rh As New ReportHelper(
                        New Report(.UserRoleIDFilterComboBox.SelectedValue,
                                   .IsCompositeActiveFilterCheckBox.IsChecked.Value,
                                   .IsUseCase4AuthorisedFilterCheckBox.IsChecked.Value,
                                   .DBSearchTextFilterTextBox.Value,
                                   .IsNotSystemFilter))

                    ' A False result from OpenAsExcel means the export did not open, and the
                    ' helper's ErrorMessage is shown to the user.
                    If Not rh.OpenAsExcel Then
                        MessageBoxHelper.ShowOK(rh.ErrorMessage)
                    End If

                Catch ex As CacheItemException
                    ' A CacheItemException shows its user-facing message, while any other
                    ' exception shows its raw Message. Both are logged first.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As System.Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.Message)
                    Exit Sub
                End Try
            End With
        End Sub

#End Region

    End Class
End Namespace
