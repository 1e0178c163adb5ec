Imports RalnoRo.WinForms.Security
Imports GALROREN.Common

Namespace ClientAsset.List

    ''' <summary>
    ''' Event logic for the client asset list. It handles the filter shortcuts, the filter panel
    ''' buttons and the grid refresh, and reports failures through the screen's abort-and-close
    ''' handling.
    ''' </summary>
    Public Class BusinessLogic

#Region " Auto-Generated Code "

        'set the reference to the designer config
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)

            'set the cfg reference
            _cfg = config

        End Sub

        ''' <summary>
        ''' Runs the screen's hotkeys. F11 and Alt+C end the handler before any filter shortcut is
        ''' checked.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            ' Any failure here sets the abort flag. The Finally block then raises the screen
            ' critical error.
            Try

                With _cfg

                    'check the custom hotkey
                    If e.KeyCode = Keys.F11 Then Return

                    'check the custom hotkey
                    If e.Alt And e.KeyCode = Keys.C Then Return

                    'check the panel panel controls hotkeys
                    If e.KeyCode = Keys.F4 Then

                        'if the filters are closed then open the collapse button
                        If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then _cfg.Fields.FilterPanelExpandButton.Highlight() Else _cfg.Fields.FilterPanelCollapseButton.Highlight()

                        'when alt + F then focus on the filter button and tab to it
                    ElseIf e.Alt And e.KeyCode = Keys.F Then

                        'check the filter button permissions
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Access Then

                            'focus on the filter button and show the filtered data
                            .Fields.FilterPanelFilterButton.Select()
                            ' Sender and args are passed as Nothing. FilterButton_Click does not
                            ' read them, so the shortcut behaves like a click. It only runs while
                            ' the button has Access permission.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)

                        End If

                        'when alt + L then focus on the clear button and tab to it
                    ElseIf e.Alt And e.KeyCode = Keys.L Then

                        'check the filter button permissions
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Access Then

                            'focus on the clear button and clear the filters
                            .Fields.FilterPanelClearButton.Select()
                            ' Runs only with Access permission on the clear button, the same rule
                            ' the Alt+F shortcut follows.
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                        End If

                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException

                'Abort Logic 27/06/2011
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) ' set the abort and close

            Catch ex As Exception

                'Abort Logic 27/06/2011
                _cfg.SetAbortAndClose(ex) ' set the abort and close

            Finally

                'screen critical error handler
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region " Grid Events "

        ''' <summary>
        ''' Initialises the grid only on first use. It rebinds only when the screen is not yet
        ''' initialised, the grid is dirty, or the cached grid data is no longer valid.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg

                'Check if grid is initialised
                If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

                'Check if grid is dirty
                If Not _cfg.IsInitialised OrElse .Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

                    'rebind the grid
                    .DataBinder.Refresh_Grid()
                    ' The grid is granted Access as a dependency only after a rebind, so it never
                    ' becomes usable on data that was not refreshed.
                    .Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Access

                End If

            End With
        End Sub

#End Region

#Region " Filter Events "

        ''' <summary>
        ''' Dropping the cache item before Refresh makes the grid load fresh data for the current
        ''' filter values rather than reuse the earlier result.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            'get the fields
            With _cfg.Fields

                'set the cache item to nothing
                Grid_DATA.CacheItem = Nothing

                ' The flag must be set before Refresh so the refresh treats this as an applied
                ' filter.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()

            End With

        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            'get the fields
            With _cfg.Fields

                'set the cache item to nothing
                Grid_DATA.CacheItem = Nothing
                ' A fresh SpawnParameters discards any values the screen was opened with, so
                ' Refresh cannot reapply them once the filters are cleared.
                _cfg.SpawnParameters = New SpawnParameters

                'clear the controls
                .AssetSerialNoFilterTextBox.Value = Nothing
                ' Both combo boxes are set to Nothing, which raises their SelectedValueChanged
                ' handlers. Those handlers re-check validity and hide the content.
                .ClientIDFilterComboBox.SelectedValue = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing

                'refresh the filter controls hierachy
                _cfg.IsFilterButtonClicked = False
                ' The flag is cleared before Refresh so the refresh does not treat the now-empty
                ' filters as an applied filter.
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' After collapsing, focus moves to the first control inside the content panel, so the
        ''' keyboard stays usable.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            'collapse the filter panel
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            'select the first grid control
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

        End Sub

        ''' <summary>
        ''' After expanding, focus moves to the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            'expand the filter panel
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            'select the first filter control
            _cfg.SelectFirstFilter()

        End Sub

        ''' <summary>
        ''' The three filter-change handlers share the same steps and must stay in step. They gate
        ''' the filter button on Filters_IsValid, drop the cached grid data, and hide the grid until
        ''' the filter is applied again.
        ''' </summary>
        Public Sub AssetSerialNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'check if the filters are valid
                    If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    'set the cache item to nothing
                    Grid_DATA.CacheItem = Nothing

                    'hide the content until the filter is applied
                    If _cfg.IsInitialised Then
                        ' The content is hidden only after initialisation. Values set while the
                        ' screen loads therefore do not hide the content or reset the flag.
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException

                'Abort Logic 27/06/2011
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) ' set the abort and close

            Catch ex As Exception

                'Abort Logic 27/06/2011
                _cfg.SetAbortAndClose(ex) ' set the abort and close

            Finally

                'screen critical error handler
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the serial number handler, run when the selected client changes.
        ''' </summary>
        Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'check if the filters are valid
                    If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

                    'set the cache item to nothing
                    Grid_DATA.CacheItem = Nothing

                    'hide the content until the filter is applied
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException

                'Abort Logic 27/06/2011
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) ' set the abort and close

            Catch ex As Exception

                'Abort Logic 27/06/2011
                _cfg.SetAbortAndClose(ex) ' set the abort and close

            Finally

                'screen critical error handler
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the serial number handler, run when the selected asset type changes.
        ''' </summary>
        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    'check if the filters are valid
                    If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    'set the cache item to nothing
                    Grid_DATA.CacheItem = Nothing

                    'hide the content until the filter is applied
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException

                'Abort Logic 27/06/2011
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) ' set the abort and close

            Catch ex As Exception

                'Abort Logic 27/06/2011
                _cfg.SetAbortAndClose(ex) ' set the abort and close

            Finally

                'screen critical error handler
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

    End Class

End Namespace
