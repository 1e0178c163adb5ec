' Handles user actions on a list screen of repat asset actions: keyboard shortcuts, the filter
' panel's buttons and filter inputs, grid loading, and opening a details screen from a grid row.
' All shared state lives in the Configuration held in _cfg, which exposes the screen's fields,
' data binder, flags and refresh logic. Filter handlers clear Grid_DATA.CacheItem and set
' IsFilterButtonClicked before calling _cfg.Refresh. Several handlers route any exception to
' SetAbortAndClose, then pass the configuration to the main form's ScreenCriticalError.
Imports RalnoRo.WinForms.Base

Namespace RepatAssetAction.List
Public Class BusinessLogic


    ''' <summary>
    ''' Set once by the constructor and used by every handler. Nothing checks it for Nothing, so a
    ''' missing configuration fails on the first event.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)

        _cfg = config

    End Sub

    ''' <summary>
    ''' The Alt+F and Alt+L shortcuts run the same click handlers as the buttons, passing Nothing
    ''' for sender and e, so those handlers must not read their arguments. Each shortcut acts only
    ''' while its button's current permission is Enabled.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

        Try
            With _cfg
                ' Select Case True runs only the first case whose condition is true. F11 and Alt+C
                ' are caught here and do nothing more.
                Select Case True

                    Case e.KeyCode = Keys.F11
                        Exit Sub
                    Case e.Alt And e.KeyCode = Keys.C
                        Exit Sub
                    Case e.KeyCode = Keys.F4
                        ' A zero-width expanded-filter column means the panel is collapsed, so F4
                        ' highlights the expand button. Any other width highlights the collapse
                        ' button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    Case e.Alt And e.KeyCode = Keys.F
                        If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            _cfg.Fields.FilterPanelFilterButton.Select()
                            _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                    Case e.Alt And e.KeyCode = Keys.L
                        If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            _cfg.Fields.FilterPanelClearButton.Select()
                            _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                End Select
            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            ' ScreenDataException passes its parameter text and user message along. Any other
            ' exception is passed on its own.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Finally runs on every exit, so an abort flag already set on the configuration also
            ' triggers critical-error handling.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try


    End Sub

    ''' <summary>
    ''' Initialises the grid lazily. It reloads through DataBinder.Refresh_Grid only when the screen
    ''' is not yet initialised, the grid is dirty, or Grid_DATA is not valid. Otherwise the loaded
    ''' rows are kept.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        If _cfg.Fields.Grid.IsInitialised = False Then
            _cfg.Fields.Grid.Initialise()
        End If

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        End If

    End Sub

    ''' <summary>
    ''' Only the edit button's name is handled; any other button name is ignored. A row whose
    ''' RepatAssetActionID cell is Nothing opens no screen.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields

            Select Case buttonName

                Case "GRID_EDITREPATASSETACTIONBUTTON"
                    If Not row.Value(Fields.Grid_Columns.RepatAssetActionID) Is Nothing Then

                        App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {
                            .RepatAssetActionID = row.Value(Fields.Grid_Columns.RepatAssetActionID)
                        })

                    End If


            End Select
        End With

    End Sub

    ''' <summary>
    ''' Double-click goes through the edit button's path. It acts when the button is Enabled, or
    ''' when it is Modal while it is neither a data action nor modal in its permissions.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields

            If Fields.Grid_Columns.EditRepatAssetActionButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse (Fields.Grid_Columns.EditRepatAssetActionButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal AndAlso Not Fields.Grid_Columns.EditRepatAssetActionButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditRepatAssetActionButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_EDITREPATASSETACTIONBUTTON", row)
            End If

        End With

    End Sub

    ''' <summary>
    ''' The flag is set before Refresh, so the refresh sees that the filter was applied.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Replaces the spawn parameters with a new instance and empties all three filter inputs. It
    ''' then clears the clicked flag before refreshing.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters()
            .ImportStatusIDFilterComboBox.SelectedValue = Nothing
            .OwnerClientIDFilterComboBox.SelectedValue = Nothing
            .AddedDateFilterDatePicker.Value = Nothing
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Focus moves to the first control of the content panel. That panel must be a TableLayoutPanel
    ''' with at least one control, otherwise the cast or Controls(0) throws.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

    End Sub

    ''' <summary>
    ''' After expanding, focus goes to the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' The Filter button stays enabled only while the filters are valid. Any change marks the
    ''' previous results as stale by clearing the cache, resetting the flag and hiding the content
    ''' panel.
    ''' </summary>
    Public Sub ImportStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                ' The guard keeps value changes made while the screen is still initialising from
                ' hiding the content panel.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub
    ''' <summary>
    ''' Same rules as the import status handler: re-check validity, drop the cache, and hide results
    ''' once initialised.
    ''' </summary>
    Public Sub OwnerClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub
    ''' <summary>
    ''' Same rules as the other filter handlers, applied to the added-date picker.
    ''' </summary>
    Public Sub AddedDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub
    ''' <summary>
    ''' Checks the date against the picker's limits when focus leaves. For example, with MinValue
    ''' 01/01/2000 and an entered date of 15/06/1999, a message is shown and the value is cleared.
    ''' </summary>
    Public Sub AddedDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

        With _cfg.Fields
            If .AddedDateFilterDatePicker.Value.HasValue AndAlso .AddedDateFilterDatePicker.Value < .AddedDateFilterDatePicker.MinValue Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Added Date' cannot be before {.AddedDateFilterDatePicker.MinValue:dd/MM/yyyy}")
                .AddedDateFilterDatePicker.Value = Nothing
            End If
            ' Runs after the minimum check, so a value already cleared there has no value and
            ' skips this test.
            If .AddedDateFilterDatePicker.Value.HasValue AndAlso .AddedDateFilterDatePicker.Value > .AddedDateFilterDatePicker.MaxValue Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Added Date' cannot be after {.AddedDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
                .AddedDateFilterDatePicker.Value = Nothing
            End If
        End With

    End Sub
End Class
End Namespace
