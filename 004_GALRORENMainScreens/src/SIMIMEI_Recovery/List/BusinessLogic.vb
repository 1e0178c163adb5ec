' Handles the events of a list screen that filters recovery records by consignment client, a
' recovery date range and search text, and exports the filtered set to Excel. All handlers reach
' the screen's controls and flags through the shared Configuration in _cfg. Any change to a filter
' value clears Grid_DATA.CacheItem, resets IsFilterButtonClicked and hides the content panel, and
' RefreshState then rebuilds _currentState from that cache to decide whether export is allowed.
' The Filter and Clear buttons clear the cache and call _cfg.Refresh. Most handlers send
' exceptions to SetAbortAndClose and then raise ScreenCriticalError when IsAbortAndClose is set.
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants

Namespace SIMIMEI_Recovery.List
    Public Class BusinessLogic

        ''' <summary>
        ''' Set once in the constructor; its IsAbortAndClose flag is what every Finally block tests
        ''' before raising a critical screen error.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Replaced on each RefreshState call by a fresh State from GetState, so it reflects the
        ''' cache as it was at the last refresh; it stays Nothing until RefreshState first runs.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The report takes its parameters from the filter controls as they are now, not from the
        ''' data in the grid. Errors here only show a message box and never close the screen; a
        ''' CacheItemException shows its UserErrorMessage, and any other exception shows its raw
        ''' Message.
        ''' </summary>
        Public Sub ExportToExcelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                Try

                    Dim reportHelper = New RalnoRo.Reporting.Helpers.ReportHelper(
                        New Common.Reports.SIMIMEI_Recovery.Excel.Report(
                            .ConsignmentClientIDFilterComboBox.SelectedValue,
                            .RecoveryFromDateFilterDatePicker.Value,
                            .RecoveryToDateFilterDatePicker.Value,
                            .DBSearchTextFilterTextBox.Value
                        )
                    )

                    ' OpenAsExcel signals failure by returning False and leaves the reason in
                    ' ErrorMessage, so that case gets a message box and is not raised as an
                    ' exception.
                    If Not reportHelper.OpenAsExcel() Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                    End If

                Catch cacheE As CacheItemException
                    MainForm.LogCustomMethodException(cacheE)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(cacheE.UserErrorMessage)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.Message)
                End Try

            End With

        End Sub

        ''' <summary>
        ''' Each shortcut is tested in turn and returns once it matches. F11 and Alt+C are consumed
        ''' with no action. In `e.Alt And e.KeyCode = Keys.C` the comparison binds tighter than And,
        ''' so it reads as Alt pressed and key C.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try

                With _cfg

                    If e.KeyCode = Keys.F11 Then
                        Return
                    End If

                    If e.Alt And e.KeyCode = Keys.C Then
                        'Close
                        Return
                    End If

                    If e.KeyCode = Keys.F4 Then

                        ' A zero-width expanded filter panel column means the panel is collapsed,
                        ' so F4 highlights the Expand button; otherwise it highlights the Collapse
                        ' button.
                        If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Return

                    End If

                    If e.Alt And e.KeyCode = Keys.F Then
                        'Filter
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                            ' Focus moves to the button first, so a focused filter control loses
                            ' focus before the click logic runs, the same as a real click.
                            .Fields.FilterPanelFilterButton.Select()
                            ' The call goes through the configuration's BusinessLogic instead of
                            ' Me, with Nothing sender and args; FilterButton_Click uses neither.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                    If e.Alt And e.KeyCode = Keys.L Then
                        'Clear
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                End With

            Catch scrE As ScreenDataException
                ' ScreenDataException carries ParameterText and UserErrorMessage as well as its
                ' message, and all of them are passed on to SetAbortAndClose.
                _cfg.SetAbortAndClose(scrE, scrE.Message, scrE.ParameterText, scrE.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This tests the flag rather than whether a catch ran, so an abort already flagged
                ' on _cfg also ends in ScreenCriticalError.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The grid is reloaded only when the screen is not yet initialised, the grid is dirty, or
        ''' Grid_DATA is not valid; otherwise switching to the tab keeps the current rows.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If Not _cfg.IsInitialised OrElse
                _cfg.Fields.Grid.IsDirty OrElse
                Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()

                ' This is set only after a reload, so the grid becomes writable through its
                ' dependency permission only once data has been bound.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Write
            End If
        End Sub

        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim validationErrors As New List(Of String)

                ' Select Case True runs only the first Case that is True, so more rules added here
                ' would report only the first failure, not all of them.
                Select Case True
                    ' From 10/05 with To 01/05 fails here; equal dates pass.
                    Case .RecoveryFromDateFilterDatePicker.Value > .RecoveryToDateFilterDatePicker.Value
                        validationErrors.Add("'Recovery From Date' cannot be after 'Recovery To Date'")
                End Select

                If validationErrors.Count > 0 Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, validationErrors))
                Else
                    ' Clearing the cache makes _cfg.Refresh load fresh data for the new filters
                    ' instead of reusing the previous result.
                    Grid_DATA.CacheItem = Nothing
                    _cfg.IsFilterButtonClicked = True
                    _cfg.Refresh()
                End If
            End With
        End Sub

        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The cache, spawn parameters and all four filter controls are reset before
                ' Refresh, so the reload sees no filter at all. IsFilterButtonClicked goes back to
                ' False, unlike in FilterButton_Click.
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters
                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .RecoveryFromDateFilterDatePicker.Value = Nothing
                .RecoveryToDateFilterDatePicker.Value = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            ' Once the panel is collapsed, focus moves to the control after the first child of the
            ' content panel, so focus does not stay on a hidden filter.
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            ' After the panel expands, focus goes to the first filter control.
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Filters_IsValid drives only the Filter button's modal permission; the date
                    ' order is checked again in FilterButton_Click.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read
                    End If
                    Grid_DATA.CacheItem = Nothing
                    ' While the screen is still initialising, value changes keep the content panel
                    ' as it is. After that, any edit hides results that no longer match the
                    ' filters until Filter is clicked again.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    ' With the cache now Nothing, RefreshState sees no grid data and makes Export
                    ' read-only.
                    RefreshState()
                End With
            Catch scrE As ScreenDataException
                _cfg.SetAbortAndClose(scrE, scrE.Message, scrE.ParameterText, scrE.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the same steps as the client combo handler: Filter button permission, then cache
        ''' clear, content hide and state refresh.
        ''' </summary>
        Public Sub RecoveryFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch scrE As ScreenDataException
                _cfg.SetAbortAndClose(scrE, scrE.Message, scrE.ParameterText, scrE.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the same steps as the client combo handler, for the upper date bound.
        ''' </summary>
        Public Sub RecoveryToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch scrE As ScreenDataException
                _cfg.SetAbortAndClose(scrE, scrE.Message, scrE.ParameterText, scrE.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the same steps as the client combo handler. It runs on each text change, so
        ''' every keystroke hides the results.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch scrE As ScreenDataException
                _cfg.SetAbortAndClose(scrE, scrE.Message, scrE.ParameterText, scrE.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This checks only the picker's own bounds. For example, with MinValue 01/01/2000, an
        ''' entry of 15/06/1999 shows "cannot be before 01/01/2000" and clears the value. The order
        ''' of From and To is not checked here.
        ''' </summary>
        Public Sub RecoveryFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .RecoveryFromDateFilterDatePicker.Value < .RecoveryFromDateFilterDatePicker.MinValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Recovery From Date' cannot be before {.RecoveryFromDateFilterDatePicker.MinValue:dd/MM/yyyy}")
                    .RecoveryFromDateFilterDatePicker.Value = Nothing
                End If
                ' This runs after the first check, so it compares the value that the first check
                ' may have just cleared.
                If .RecoveryFromDateFilterDatePicker.Value > .RecoveryFromDateFilterDatePicker.MaxValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Recovery From Date' cannot be after {.RecoveryFromDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
                    .RecoveryFromDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Applies the same bound checks to the To picker, with the bound formatted as dd/MM/yyyy
        ''' in the message.
        ''' </summary>
        Public Sub RecoveryToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .RecoveryToDateFilterDatePicker.Value < .RecoveryToDateFilterDatePicker.MinValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Recovery To Date' cannot be before {.RecoveryToDateFilterDatePicker.MinValue:dd/MM/yyyy}")
                    .RecoveryToDateFilterDatePicker.Value = Nothing
                End If
                If .RecoveryToDateFilterDatePicker.Value > .RecoveryToDateFilterDatePicker.MaxValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Recovery To Date' cannot be after {.RecoveryToDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
                    .RecoveryToDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' The single Boolean passed to State is True when the cache is Nothing or its Data is
        ''' empty by GeneralHelpers.IsEmpty; RefreshState reads it back as HasNoGridData.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(
                (Grid_DATA.CacheItem Is Nothing OrElse Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
                )
            End With
        End Function

        ''' <summary>
        ''' Both permission sets are reset before the state rule is applied. Without the reset, a
        ''' Read restriction from an earlier empty result would stay after data loads. For example,
        ''' after a filter edit the cache is Nothing, so Export stays Read until a reload and
        ''' another RefreshState.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    .GridTab.ControlPermissions.ResetState()
                    .ExportToExcelButton.ControlPermissions.ResetState()

                    If _currentState.HasNoGridData Then
                        .ExportToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Read
                    End If

                    .ExportToExcelButton.ControlPermissions.ApplyPermissionType()


                    ' GridTab gets no state-based rule here; it is only reset and reapplied, which
                    ' clears any leftover state permission.
                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch scrE As ScreenDataException
                _cfg.SetAbortAndClose(scrE, scrE.Message, scrE.ParameterText, scrE.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


    End Class
End Namespace
