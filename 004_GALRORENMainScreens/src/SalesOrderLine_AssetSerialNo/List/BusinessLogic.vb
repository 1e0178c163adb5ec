' Runs the user actions of a filtered list screen: keyboard shortcuts, filter panel buttons, grid
' row buttons and edits to the serial number filter. Each handler works through the Configuration
' given to the constructor. It changes that object's IsFilterButtonClicked flag or SpawnParameters
' and then calls its Refresh, which uses the flag to decide whether the results panel is shown.
' Typing in the filter hides the results and clears the flag. Results come back only after
' FilterButton_Click runs, from the Filter button, Alt+F or Enter.
Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace SalesOrderLine_AssetSerialNo.List
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration

        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' F11 and Alt+C end the method without doing anything. Each matched key exits
                    ' at once, so only one shortcut runs per key press.
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    End If
                    If e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If
                    If e.KeyCode = Keys.F4 Then
                        ' A zero width for the expanded filter panel column means the panel is
                        ' collapsed. F4 therefore highlights the button that reverses the current
                        ' state: expand when collapsed, collapse otherwise.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If
                    If e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F and Alt+L act only when the button's current permission is Edit.
                        ' Focus moves to the button first, then the handler is called directly
                        ' with Nothing arguments, which it does not read.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Edit Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                    If e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Edit Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As Common.Structures.ScreenDataException
                ' A ScreenDataException passes its message, parameter text and user message on to
                ' the abort; any other exception passes only itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The flag is checked even when no exception reached this method, because a
                ' Refresh run by the filter handlers can also set it.
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            ' The grid is initialised only when its tab is first refreshed.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If
            ' Data reloads on the screen's first Refresh, because IsInitialised turns True only
            ' after ShowScreen's Refresh. It also reloads when the grid is dirty or when Grid_DATA
            ' reports it is not valid.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Edit
            End If
        End Sub

        Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName

                    Case "GRID_EDITSALESORDERBUTTON"
                        ' Both buttons do nothing for a row with no SalesOrderLineID value. The
                        ' order screen opens on its order lines tab with the row's SalesOrderID.
                        If row.Value(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration), New SalesOrder.Details.SpawnParameters With {.IsSalesOrderLineTab = True,
                                                     .SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)}, False)
                        End If
                    Case "GRID_EDITASSETBUTTON"
                        If row.Value(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(Asset.Details.Configuration), New Asset.Details.SpawnParameters With {.AssetID = row.Value(Fields.Grid_Columns.AssetID)}, False)
                        End If
                End Select
            End With
        End Sub

        Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing       'reset grid when filter button clicked
                ' With the flag set, Refresh shows the results panel whenever the filters are
                ' valid. With invalid filters the panel stays hidden anyway.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' A new SpawnParameters drops any filter value the screen was opened with. The
                ' cleared flag then makes Refresh hide the results: valid filters take the flag's
                ' False, and invalid filters give False anyway.
                _cfg.SpawnParameters = New SpawnParameters

                .AssetSerialNoFilterTextBox.Value = Nothing

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Focus moves to the first tab stop after the content panel's first control, so that
            ' panel must hold at least one control.
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
        End Sub

        Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        Sub AssetSerialNoFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Filter validity is checked again on every text change, and the Filter button
                    ' is shown only while it holds.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Edit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Invisible
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        ' Clear, but only after the form has
                        ' been initialised to ensure this logic doesn't fire for every new instance
                        ' of this form that is opened
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

    End Class
End Namespace
