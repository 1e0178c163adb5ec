' Handles the list screen's user input: shortcut keys, grid buttons and double-clicks, and the
' filter panel's buttons and client filter. Each handler reads and changes the Configuration
' passed to the constructor. Before calling Configuration.Refresh, the filter handlers clear the
' cached grid item and set IsFilterButtonClicked, and Refresh uses that flag to decide whether the
' content panel and grid are shown. Grid buttons open other screens with spawn parameters built
' from the clicked row. KeyDown and the filter change handler turn errors into the configuration's
' abort flag, and their Finally blocks then report a critical screen error.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base

Namespace SalesOrderLine_ForeignAssetConfirmedDispatch.List

    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration; every handler reaches the fields, data binder and refresh
        ''' logic through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    ' F11 and Alt+C are left unhandled here; because "=" binds tighter than "And"
                    ' in VB, the second test reads as Alt together with the C key.
                    If e.KeyCode = Windows.Forms.Keys.F11 Then Return
                    If e.Alt And e.KeyCode = Windows.Forms.Keys.C Then Return

                    If e.KeyCode = Windows.Forms.Keys.F4 Then
                        ' A width of zero for the expanded filter panel column means the panel is
                        ' collapsed, so F4 highlights the expand button; otherwise it highlights
                        ' the collapse button.
                        If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    Else
                        If e.Alt And e.KeyCode = Windows.Forms.Keys.F Then
                            ' Alt+F acts only while the Filter button's current permission is
                            ' Modal; it moves focus to the button and then calls the click handler
                            ' directly with no sender or event arguments.
                            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modal Then
                                .Fields.FilterPanelFilterButton.Select()
                                .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                            End If

                        ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.L Then
                            ' Alt+L clears the filters under the same Modal check as Alt+F.
                            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modal Then
                                .Fields.FilterPanelClearButton.Select()
                                .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                            End If
                        End If
                    End If
                End With

            Catch ex As Common.Structures.ScreenDataException
                ' Screen data errors carry a message for the user; any other exception aborts with
                ' the exception alone.
                _cfg.SetAbortAndClose(ex,,, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs after either catch and after a normal finish, so any abort flag
                ' already set on the configuration ends in a critical screen error.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Loads the grid tab. The grid is initialised on first use. It is then reloaded through
        ''' the data binder when the screen has not finished initialising, the grid is dirty, or
        ''' Grid_DATA reports itself invalid.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                ' After a reload the grid's dependency permission is set back to Normal.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Normal
            End If
        End Sub
        ''' <summary>
        ''' Opens another screen for the clicked row, chosen by button name; a name matching neither
        ''' case does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case GRID_VIEWDISPATCHORDERBUTTON
                        ' Rows without an originator client open nothing. The dispatch order list
                        ' opens filtered to this consignment client, with the originator as the
                        ' dispatch-to client and status Open.
                        If Not (row.Value(.Grid_Columns.OriginatorClientID) Is Nothing) Then
                            App.MainForm.OpenScreen(GetType(Screens.DispatchOrder.List.Configuration),
                                                        New Screens.DispatchOrder.List.SpawnParameters With {.ConsignmentClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID),
                                                        .DispatchToClientID = row.Value(Fields.Grid_Columns.OriginatorClientID),
                                                        .FilterDispatchOrderStatusID = CType(Common.DAL.Constants.Enums.DispatchOrderStatus.Open, Integer)}, False)
                        End If

                    ' The batch destruction approval details screen gets the row's asset type,
                    ' consignment client and originator client, under the same originator check as
                    ' the dispatch order case.
                    Case GRID_VIEWSALESORDERLINE_BATCHDESTRUCTIONAPPROVALBUTTON
                        If Not (row.Value(.Grid_Columns.OriginatorClientID) Is Nothing) Then
                            ' The destruction approval date defaults to the system date, and asset
                            ' matching is set to ForeignAssetConfirmed.
                            App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_BatchDestructionApproval.Details.Configuration),
                                                    New Screens.SalesOrderLine_BatchDestructionApproval.Details.SpawnParameters With {.AssetTypeID = row.Value(Fields.Grid_Columns.AssetTypeID),
                                                                                                                                     .ConsignmentClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID),
                                                                                                                                     .DestructionApprovedDate = Common.Helpers.APSV.SysDate,
                                                                                                                                     .FilterAssetMatchTypeID = CType(Common.DAL.Constants.Enums.AssetMatchType.ForeignAssetConfirmed, Integer),
                                                                                                                                     .OriginatorClientID = row.Value(Fields.Grid_Columns.OriginatorClientID)}, False)
                        End If
                End Select
            End With

        End Sub

        ''' <summary>
        ''' A double-click acts as a grid button in two cases: the dropdown's first menu item has
        ''' Normal permission, or it has Modal permission while being neither a data action nor
        ''' modal in its own permissions. It passes the literal text "GRID_VIEWDISPATCHORDERBUTTON",
        ''' so Grid_ButtonClick opens a screen only if that text equals one of its Case constants.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.Normal OrElse
                 (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.Modal AndAlso
                  Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_VIEWDISPATCHORDERBUTTON", row)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Shows results for the current filters. With IsFilterButtonClicked True,
        ''' Configuration.Refresh makes the content panel visible whenever the filters are valid.
        ''' The combo's EnterKeyPressed event and Alt+F also end here.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
            End With
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Resets the filters: empty SpawnParameters replace the ones the screen was opened with,
        ''' and the originator combo is cleared. Refresh then runs with IsFilterButtonClicked False,
        ''' so the content panel stays hidden even when the filters are valid.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing

                _cfg.SpawnParameters = New SpawnParameters
                .OriginatorClientIDFilterComboBox.SelectedValue = Nothing
            End With

            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End Sub

        ''' <summary>
        ''' Collapses the filter panel, then moves focus to the next tab stop after the content
        ''' panel's first control, wrapping if needed.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), Windows.Forms.TableLayoutPanel).Controls.Item(0), True)
        End Sub
        ''' <summary>
        ''' Expands the filter panel and focuses the first tab stop after the collapse button.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Runs on every change of the originator filter. The Filter button's modal permission
        ''' becomes Normal only when the data binder reports the filters valid, and Denied
        ''' otherwise.
        ''' </summary>
        Public Sub OriginatorClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Denied
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ''filters have changed - close the filter panel and clear the grid
                    If _cfg.IsInitialised Then
                        ' This happens only once ShowScreen has marked the screen initialised, so
                        ' changes made while the screen is first filled leave visibility to
                        ' Refresh. A False flag keeps the grid hidden on later refreshes until
                        ' Filter is pressed again.
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex,,, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

    End Class

End Namespace
