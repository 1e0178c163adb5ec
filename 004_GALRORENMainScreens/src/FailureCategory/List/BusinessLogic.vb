' Runs a filtered list screen of failure categories: filter controls, a grid whose rows are cached
' in Grid_DATA.CacheItem, add and edit dialogs, and an Excel export. Every handler works through
' the configuration object passed to the constructor. Filter edits clear the cache, hide the
' results once the screen is initialised, and call RefreshState, which takes a fresh State
' snapshot and re-applies button permissions from it. The Filter and Clear buttons clear the cache
' before calling the configuration's Refresh. The add, edit and double-click paths open the editor
' dialog and refresh afterwards. Keyboard shortcuts reuse the same click handlers.
#Region " Imports "

Imports GALROREN.Common.Helpers.Constants

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.Reporting.Helpers

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Reports.FailureCategory.Excel
Imports GALROREN.Main.Screens.FailureCategory.Editor

#End Region

Namespace FailureCategory.List
Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor; holds the controls, data binder, flags and spawn parameters
    ''' that every handler here reads or changes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds the snapshot from the most recent RefreshState; the constructor does not set it, so it
    ''' stays unset until RefreshState first runs.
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

#Region "State"

    ''' <summary>
    ''' Grid data counts as missing when there is no cache item or its Data is empty according to
    ''' GeneralHelpers.IsEmpty. The filter counts as missing when the combo box has no selected
    ''' value.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(
                Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data),
                Not .ServiceItemTypeIDFilterComboBox.SelectedValue.HasValue
            )
        End With
    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()
                ' Each permission is reset before the state restrictions are set, so a button
                ' disabled earlier is enabled again once its condition clears. For example,
                ' choosing a service item type makes HasNoServiceItemTypeIDFilter False, so Add
                ' stays at its reset permission. Apply must come after the restriction is set, or
                ' the restriction would not take effect.
                .GridTab.ControlPermissions.ResetState()
                .AddFailureCategoryButton.ControlPermissions.ResetState()
                .ExportReportButton.ControlPermissions.ResetState()
                ' Add needs a selected service item type, because ADDFAILURECATEGORYBUTTON_Click
                ' passes that value to the editor as ServiceItemTypeID.
                If _currentState.HasNoServiceItemTypeIDFilter Then .AddFailureCategoryButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                .AddFailureCategoryButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
            End With
        Catch objScreenDataException As ScreenDataException
            ' ScreenDataException passes its parameter text and user message along; any other
            ' exception is passed on its own.
            _cfg.SetAbortAndClose(objScreenDataException, objScreenDataException.Message, objScreenDataException.ParameterText, objScreenDataException.UserErrorMessage)
        Catch objException As System.Exception
            _cfg.SetAbortAndClose(objException)
        Finally
            ' The Finally block runs after either catch, so an abort flagged during the refresh
            ' always reaches the main form's critical-error handling.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "Buttons"

    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Refresh the data by clearing out the cache
            Grid_DATA.CacheItem = Nothing
            ' The cache is cleared first so that Refresh has no cached rows to reuse; the flag
            ' records that the filter was applied explicitly.
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Clear the cache and spawn parameters
            Grid_DATA.CacheItem = Nothing
            ' Replacing the spawn parameters drops any values the screen was opened with, so
            ' Refresh uses only the cleared filter controls.
            _cfg.SpawnParameters = New SpawnParameters

            ' Clears all the filter panel controls
            .ServiceItemTypeIDFilterComboBox.SelectedValue = Nothing
            .DBSearchTextFilterTextBox.Value = Nothing

            ' Refresh the screen
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

#End Region

#Region "Export Report"

    Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields

            Try
                ' The report takes the current filter values, not the cached grid rows.
                ' RefreshState disables this button while there is no grid data.
                Dim objReportHelper As New ReportHelper(
                    New Report(.ServiceItemTypeIDFilterComboBox.SelectedValue, .DBSearchTextFilterTextBox.Value)
                )

                ' A False result reports the helper's own message. Exceptions are logged, and each
                ' also shows a message to the user.
                If Not objReportHelper.OpenAsExcel Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(objReportHelper.ErrorMessage, False)
                End If
            Catch objException As CacheItemException
                ' CacheItemException shows its user-facing message without the extra False
                ' argument; other exceptions show their raw Message.
                MainForm.LogCustomMethodException(objException)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(objException.UserErrorMessage, False)
                Exit Sub
            Catch objException As Exception
                MainForm.LogCustomMethodException(objException)
                MessageBoxHelper.ShowOK(objException.Message)
                Exit Sub
            End Try

        End With
    End Sub

#End Region

#Region "Filters"

    Public Sub ServiceItemTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                ' The Filter button is enabled only while the data binder reports the filter set
                ' as valid; this is re-checked on each change.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Reset the cache
                Grid_DATA.CacheItem = Nothing

                ' The guard keeps filter values set during screen setup from hiding the content
                ' panel or clearing the filter flag. Once initialised, any filter change hides the
                ' stale results.
                If _cfg.IsInitialised Then
                    ' Any changes to the filters always hides the results and clears the cache
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Resets the states
                RefreshState()
            End With
        Catch objException As ScreenDataException
            _cfg.SetAbortAndClose(objException, objException.Message, objException.ParameterText, objException.UserErrorMessage)
        Catch objException As Exception
            _cfg.SetAbortAndClose(objException)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the combo box handler step for step; a change to one should be made to the other as
    ''' well.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Reset the cache
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    ' Any changes to the filters always hides the results and clears the cache
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Resets the states
                RefreshState()
            End With
        Catch objException As ScreenDataException
            _cfg.SetAbortAndClose(objException, objException.Message, objException.ParameterText, objException.UserErrorMessage)
        Catch objException As Exception
            _cfg.SetAbortAndClose(objException)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "Grid"

    ''' <summary>
    ''' The grid is initialised lazily on the first tab refresh. Data is reloaded only when the
    ''' screen is not yet initialised, the grid is dirty, or the cache is invalid; otherwise the
    ''' existing rows are kept.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            If Not .Grid.IsInitialised Then .Grid.Initialise()
            If Not _cfg.IsInitialised OrElse .Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                .Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End With
    End Sub

    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
        With _cfg.Fields
            ' Only the edit button name is handled; any other button name is ignored.
            Select Case buttonName
                Case "GRID_EDITFAILURECATEGORYBUTTON"
                    ' A row with no FailureCategoryID opens no dialog.
                    If row.Value(Fields.Grid_Columns.FailureCategoryID) IsNot Nothing Then
                        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.FailureCategoryID = row.Value(Fields.Grid_Columns.FailureCategoryID)})
                        ' The list refreshes unless the dialog was cancelled without row-version
                        ' validation. A Cancel with HasRowVersionValidation True still refreshes,
                        ' presumably because the data may have changed underneath.
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                    End If
            End Select

        End With
    End Sub

    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
        With _cfg.Fields
            ' AndAlso binds tighter than OrElse, so a double-click edits when the button is
            ' Enabled, or when it is ReadOnly and is neither a data action nor modal.
            If Fields.Grid_Columns.EditFailureCategoryButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
             Fields.Grid_Columns.EditFailureCategoryButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditFailureCategoryButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditFailureCategoryButton.ControlPermissions.IsModal Then
                Grid_ButtonClick(sender, "GRID_EDITFAILURECATEGORYBUTTON", row)
            End If
        End With
    End Sub

#End Region

#Region "Add and Edit"

    Public Sub ADDFAILURECATEGORYBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.ServiceItemTypeID = _cfg.Fields.ServiceItemTypeIDFilterComboBox.SelectedValue})
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
            End If

            ' After a cancel, focus returns to the first filter control.
            If result.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If
        End With
    End Sub

#End Region

#Region "Screen Events"

    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                ' When the F11 key is pressed..
                If e.KeyCode = Keys.F11 Then Exit Sub

                ' When the ALT + C key is pressed..
                If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                ' When the F4 key is pressed..
                If e.KeyCode = Keys.F4 Then
                    ' A zero-width expanded filter column means the panel is collapsed, so F4
                    ' highlights the expand button; otherwise it highlights the collapse button.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                    Exit Sub
                End If

                ' When the ALT + F key is pressed..
                If e.Alt And e.KeyCode = Keys.F Then
                    ' The shortcut acts only when the button is currently Enabled, matching what a
                    ' mouse click allows. Nothing is passed as sender and args because the click
                    ' handlers do not use them.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If

                    Exit Sub
                End If

                ' When the ALT + L key is pressed..
                If e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If

                    Exit Sub
                End If
            End With
        Catch objScreenDataException As ScreenDataException
            _cfg.SetAbortAndClose(objScreenDataException, objScreenDataException.Message, objScreenDataException.ParameterText, objScreenDataException.UserErrorMessage)
        Catch objException As System.Exception
            _cfg.SetAbortAndClose(objException)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "Filter Panel Buttons"

    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing())
        ' Focus moves to the first control of the content panel. This needs that panel to be a
        ' TableLayoutPanel with at least one control, or the cast or the item lookup throws.
        _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing())
        ' After expanding, focus goes to the first filter so typing can start right away.
        _cfg.SelectFirstFilter()
    End Sub

#End Region

End Class
End Namespace
