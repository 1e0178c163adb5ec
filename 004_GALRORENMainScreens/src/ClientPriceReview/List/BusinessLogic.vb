' Handles the user's actions on the client price review list screen. These are keyboard shortcuts,
' the filter panel buttons, changes to filter values, date range checks when a date picker loses
' focus, and opening the editor from the grid. Every handler works through the shared
' Configuration in _cfg, using its Fields, its DataBinder and its screen-level methods such as
' Refresh. A change to any filter clears the cached grid data, re-checks whether the Filter button
' may be used and hides the content panel until Filter is pressed again. The key and filter-change
' handlers send every exception to SetAbortAndClose, and their Finally block reports a flagged
' screen to the main form as a critical error.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.ClientPriceReview.Editor
Imports GALROREN.Common.Extensions
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace ClientPriceReview.List
''' <summary>
''' Holds no state of its own besides the configuration, so each handler reads and writes screen
''' state only through _cfg.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration that gives access to the controls, the data binder, the filter
    ''' flags and the refresh and abort methods used by every handler below.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every handler dereferences _cfg, so this must receive the Configuration of the screen these
    ''' handlers are attached to.
    ''' </summary>
    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ' **********************************************************************************************
    ' *                                        Key Handlers                                        *
    ' **********************************************************************************************
    '
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        ' Any exception in a shortcut marks the screen for abort instead of propagating into the
        ' form's key processing.
        Try
            With _cfg
                ' The With block lets the branches reach Fields and BusinessLogic through the
                ' configuration, so a shortcut runs the same handler instance the buttons use.
                If (e.KeyCode = Windows.Forms.Keys.F11) Then
                    '  Prevent the standard full screen action
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = Windows.Forms.Keys.C) Then
                    ' Don't allow close button here

                ElseIf (e.KeyCode = Windows.Forms.Keys.F4) Then
                    ' The width of the expanded filter panel's column shows its state: a width of
                    ' 0 means the panel is collapsed, so F4 highlights Expand; any other width
                    ' highlights Collapse.
                    If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0F Then
                        .Fields.FilterPanelExpandButton.Highlight()
                    Else
                        .Fields.FilterPanelCollapseButton.Highlight()
                    End If

                ElseIf (e.Alt And e.KeyCode = Windows.Forms.Keys.F) Then    'Alt+F
                    ' Alt+F runs the filter only when the Filter button has full access, so a
                    ' Filter button disabled by invalid filters cannot be bypassed from the
                    ' keyboard.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                        .Fields.FilterPanelFilterButton.Select()
                        ' FilterButton_Click ignores its sender and event arguments, so passing
                        ' Nothing is enough. The button is selected first so that focus leaves the
                        ' current filter control.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If

                ElseIf (e.Alt And e.KeyCode = Windows.Forms.Keys.L) Then   'Alt+L
                    ' Clear follows the same rule as Alt+F: without full access on the Clear
                    ' button, Alt+L does nothing.
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If

                End If
            End With

        Catch ex As ScreenDataException
            ' A ScreenDataException passes on its message, its parameter text and its user-facing
            ' message, while any other exception is recorded with defaults.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' The Finally block runs on every path, but it only escalates when one of the Catch
            ' blocks has set the abort flag.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ' **********************************************************************************************
    ' *                                        Grid Tab Change                                      *
    ' **********************************************************************************************
    '
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
        ' Initialises the grid the first time its tab is shown. It then reloads the grid only when
        ' the screen has not finished initialising, the grid is marked dirty or the cached grid
        ' data is not valid, so switching back to an unchanged tab does not reload it.
        With _cfg
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                .DataBinder.Refresh_Grid()
                ' Only after a reload is the grid's dependency permission raised to full access.
                .Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            End If
        End With
    End Sub

    ' **********************************************************************************************
    ' *                                        Grid Button Handlers                                       *
    ' **********************************************************************************************
    '
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        ' Dispatches on the button's Name; a name matching no Case is ignored silently.
        With _cfg.Fields
            Select Case buttonName
                Case .Grid_Columns.EditClientPriceReviewButton.Name
                    ' Rows with no ClientPriceReviewID do not open the editor.
                    If row.Value(.Grid_Columns.ClientPriceReviewID) IsNot Nothing Then
                        Dim spawnParam As New GALROREN.Main.Screens.ClientPriceReview.Editor.SpawnParameters() With {.ClientPriceReviewID = row.Value(_cfg.Fields.Grid_Columns.ClientPriceReviewID)}
                        ' Opens the editor as a modal dialog keyed by the row's ID and waits for
                        ' its ScreenResult.
                        Dim b As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ClientPriceReview.Editor.Configuration), spawnParam)
                        ' Any result other than Cancel reloads the list. A cancelled dialog still
                        ' reloads it when HasRowVersionValidation is set, so the grid is refreshed
                        ' after a row-version validation even when the user cancels.
                        If b.Result <> Windows.Forms.DialogResult.Cancel OrElse b.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' A double-click is routed through the edit button's own handler, so both gestures open the
    ''' editor the same way.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields

            ' A double-click passes in two cases: the edit button has full access, or it is
            ' read-only and is neither a data action nor modal. For example, a read-only button
            ' with IsDataAction True blocks the double-click.
            If Not (.Grid_Columns.EditClientPriceReviewButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess OrElse
                    (.Grid_Columns.EditClientPriceReviewButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso Not .Grid_Columns.EditClientPriceReviewButton.IsDataAction AndAlso Not .Grid_Columns.EditClientPriceReviewButton.ControlPermissions.IsModal)
                    ) Then
                Exit Sub
            End If

            Grid_ButtonClick(sender, .Grid_Columns.EditClientPriceReviewButton.Name, row)

        End With

    End Sub


    ' **********************************************************************************************
    ' *                                      Filter Button Handlers                                 *
    ' **********************************************************************************************
    '
    Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields

            ' All validation messages are gathered before any is shown, so a user who reversed
            ' both ranges sees both messages at once.
            Dim ValidationErrors = New List(Of String)

            ' A From date later than its To date is rejected; for example, a From date of 10/03
            ' with a To date of 01/03 adds the first message.
            If (.PriceReviewFromDateFilterDatePicker.Value > .PriceReviewToDateFilterDatePicker.Value) Then
                ValidationErrors.Add("'Price Review From Date' cannot be after 'Price Review To Date'")
            End If

            If (.NextPriceReviewDueFromDateFilterDatePicker.Value > .NextPriceReviewDueToDateFilterDatePicker.Value) Then
                ValidationErrors.Add("'Next Price Review Due From Date' cannot be after 'Next Price Review Due To Date'")
            End If


            If ValidationErrors.Count > 0 Then
                ' The messages are joined one per line, and the method returns before touching the
                ' cache, so invalid filters leave the current results in place.
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, ValidationErrors), False)
                Exit Sub
            End If

            ' Clearing the cache comes before Refresh, so the reload reads with the current
            ' filters rather than reusing earlier data. The flag is set before Refresh so that
            ' Refresh sees a filter request.
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Resets the screen to no filters, drops the cached data and reloads.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            ' Clear all Filters
            _cfg.SpawnParameters = New SpawnParameters()

            .ClientIDFilterComboBox.SelectedValue = Nothing
            .PriceReviewFromDateFilterDatePicker.Value = Nothing
            .PriceReviewToDateFilterDatePicker.Value = Nothing
            .NextPriceReviewDueFromDateFilterDatePicker.Value = Nothing
            .NextPriceReviewDueToDateFilterDatePicker.Value = Nothing
            ' Unlike FilterButton_Click, this leaves the flag False before Refresh, so the reload
            ' runs as an unfiltered state.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus into the content panel.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)

        ' Collapse the Filter panel
        RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        ' Select the first control on the Content Panel
        _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel, then moves focus to the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)

        ' Expand the Filter panel
        RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        ' Select the first control on the Filter Panel
        _cfg.SelectFirstFilter()

    End Sub

#Region "Filter Change Handlers"

    ''' <summary>
    ''' Pattern shared by every filter-change handler: re-evaluate the filters, clear the cached
    ''' grid data and, once the screen is initialised, hide the results until Filter is pressed
    ''' again.
    ''' </summary>
    Public Sub ClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    ' ModalPermissionType is used to enable or disable the Filter button according
                    ' to DataBinder.Filters_IsValid, and the same rule guards the Alt+F shortcut.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' Cleared on every change, including changes during initialisation, so the next
                ' refresh cannot show data fetched under the old filter.
                Grid_DATA.CacheItem = Nothing

                ' Before initialisation, changes are treated as the setup of starting values, so
                ' the content panel stays visible and the flag keeps its value.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the client filter handler, run when the price review From date changes.
    ''' </summary>
    Public Sub PriceReviewFromDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the client filter handler, run when the price review To date changes.
    ''' </summary>
    Public Sub PriceReviewToDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the client filter handler, run when the next price review due From date
    ''' changes.
    ''' </summary>
    Public Sub NextPriceReviewDueFromDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the client filter handler, run when the next price review due To date changes.
    ''' </summary>
    Public Sub NextPriceReviewDueToDateFilterDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region " Date Change Handlers "

    ''' <summary>
    ''' Checks a typed date against the picker's MinValue and MaxValue when focus leaves it. A date
    ''' outside that range is reported with the limit in dd/MM/yyyy form and the picker is emptied.
    ''' An empty picker is never checked.
    ''' </summary>
    Public Sub PriceReviewFromDateFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            If .PriceReviewFromDateFilterDatePicker.Value IsNot Nothing AndAlso .PriceReviewFromDateFilterDatePicker.Value < .PriceReviewFromDateFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK($"'Price Review From Date' cannot be before {.PriceReviewFromDateFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                .PriceReviewFromDateFilterDatePicker.Value = Nothing
            End If
            ' This check repeats the IsNot Nothing test, so a value already cleared by the
            ' MinValue check is not compared again.
            If .PriceReviewFromDateFilterDatePicker.Value IsNot Nothing AndAlso .PriceReviewFromDateFilterDatePicker.Value > .PriceReviewFromDateFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK($"'Price Review From Date' cannot be after {.PriceReviewFromDateFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                .PriceReviewFromDateFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same range check as the From date picker, applied to the price review To date.
    ''' </summary>
    Public Sub PriceReviewToDateFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            If .PriceReviewToDateFilterDatePicker.Value IsNot Nothing AndAlso .PriceReviewToDateFilterDatePicker.Value < .PriceReviewToDateFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK($"'Price Review To Date' cannot be before {.PriceReviewToDateFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                .PriceReviewToDateFilterDatePicker.Value = Nothing
            End If
            If .PriceReviewToDateFilterDatePicker.Value IsNot Nothing AndAlso .PriceReviewToDateFilterDatePicker.Value > .PriceReviewToDateFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK($"'Price Review To Date' cannot be after {.PriceReviewToDateFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                .PriceReviewToDateFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same range check, applied to the next price review due From date.
    ''' </summary>
    Public Sub NextPriceReviewDueFromDateFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            If .NextPriceReviewDueFromDateFilterDatePicker.Value IsNot Nothing AndAlso .NextPriceReviewDueFromDateFilterDatePicker.Value < .NextPriceReviewDueFromDateFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK($"'Next Price Review Due From Date' cannot be before {.NextPriceReviewDueFromDateFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                .NextPriceReviewDueFromDateFilterDatePicker.Value = Nothing
            End If
            If .NextPriceReviewDueFromDateFilterDatePicker.Value IsNot Nothing AndAlso .NextPriceReviewDueFromDateFilterDatePicker.Value > .NextPriceReviewDueFromDateFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK($"'Next Price Review Due From Date' cannot be after {.NextPriceReviewDueFromDateFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                .NextPriceReviewDueFromDateFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same range check, applied to the next price review due To date.
    ''' </summary>
    Public Sub NextPriceReviewDueToDateFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            If .NextPriceReviewDueToDateFilterDatePicker.Value IsNot Nothing AndAlso .NextPriceReviewDueToDateFilterDatePicker.Value < .NextPriceReviewDueToDateFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK($"'Next Price Review Due To Date' cannot be before {.NextPriceReviewDueToDateFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                .NextPriceReviewDueToDateFilterDatePicker.Value = Nothing
            End If
            If .NextPriceReviewDueToDateFilterDatePicker.Value IsNot Nothing AndAlso .NextPriceReviewDueToDateFilterDatePicker.Value > .NextPriceReviewDueToDateFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK($"'Next Price Review Due To Date' cannot be after {.NextPriceReviewDueToDateFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                .NextPriceReviewDueToDateFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

#End Region

End Class
End Namespace
