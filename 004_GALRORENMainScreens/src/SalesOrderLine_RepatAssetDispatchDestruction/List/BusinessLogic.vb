' Handles the actions of the repat asset list screen: key shortcuts, grid button and double-click
' actions, the filter panel buttons and the owner client filter combo. Every method works through
' the shared Configuration held in _cfg. Each one reads its Fields, changes flags such as
' IsFilterButtonClicked and then calls _cfg.Refresh, which rebuilds the filters, content panel and
' grid. The filter handlers set Grid_DATA.CacheItem to Nothing before refreshing. Grid actions
' open other screens through MainForm.OpenScreen, with spawn parameters taken from the clicked
' row. KeyDown and the combo handler record any exception with SetAbortAndClose, and their Finally
' passes an aborted screen to MainForm.ScreenCriticalError.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common


Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine_RepatAssetDispatchDestruction.List

    Public Class BusinessLogic

        ''' <summary>
        ''' Configuration creates this class with itself as the argument, so every handler reaches
        ''' fields, data binder and refresh through this one instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "Keys"

        ''' <summary>
        ''' Configuration.KeyDown forwards each key press here, and each matched shortcut exits at
        ''' once, so at most one action runs per key.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        'ignore
                        Exit Sub
                    End If

                    If (e.Alt And e.KeyCode = Keys.C) Then
                        'ignore
                        Exit Sub
                    End If

                    ' F4 only highlights the expand or collapse button and does not toggle the
                    ' panel. A zero-width expanded filter column means the panel is collapsed, so
                    ' the expand button is highlighted.
                    If e.KeyCode = Keys.F4 Then
                        If MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            .Fields.FilterPanelExpandButton.Highlight()
                        Else
                            .Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If

                    ' Alt+F acts like a Filter click only while the button's current permission is
                    ' Enabled, so the shortcut does nothing while the button is disabled.
                    If (e.Alt And e.KeyCode = Keys.F) Then
                        If (.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' Nothing is passed for sender and args because FilterButton_Click
                            ' uses neither.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    ' Alt+L clears the filters through the same permission check as Alt+F.
                    If (e.Alt And e.KeyCode = Keys.L) Then
                        If (.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException passes on its parameter text and user message, while any
                ' other exception passes only itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, , , , , , )
            Finally
                ' Finally runs after either catch, so a recorded abort always reaches the
                ' critical-error path.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Grid Layout"



#End Region

#Region "Grid"

        ''' <summary>
        ''' Refresh Grids - Tab
        ''' </summary>
        ''' <param name="sender">Sender object.</param>
        ''' <param name="e">Event args.</param>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            ' Configuration.Refresh calls this only when the Grid tab is selected and content is
            ' showing.
            With _cfg

                ' The grid control is initialised lazily, on the first refresh that reaches it.
                If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()

                ' Data is rebound on first display, when the grid is dirty or when Grid_DATA is
                ' not valid. In every other case the current rows stay as they are.
                If Not .IsInitialised OrElse .Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                    .DataBinder.Refresh_Grid()
                    ' After a rebind, the grid's dependency permission is set to Enabled.
                    .Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                End If

            End With

        End Sub


        ''' <summary>
        ''' Dispatches on the button name string, so a name that matches no Case does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_VIEWDISPATCHORDERBUTTON"

                        ' A row with no composite owner client opens no screen.
                        If row.Value(.Grid_Columns.CompositeOwnerClientID) IsNot Nothing Then
                            ' Opens the dispatch order list filtered to Open orders for the row's
                            ' owner and consignment clients, with the repatriation flag set.
                            Dim spawnParameters As New Screens.DispatchOrder.List.SpawnParameters With {
                                .FilterDispatchOrderStatusID = CInt(Common.DAL.Constants.Enums.DispatchOrderStatus.Open),
                                .OwnerClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID),
                                .ConsignmentClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID),
                                .IsRepatriation = True
                            }
                            MainForm.OpenScreen(GetType(Screens.DispatchOrder.List.Configuration), spawnParameters, False)
                        End If

                    Case "GRID_VIEWSALESORDERLINE_BATCHDESTRUCTIONAPPROVALBUTTON"

                        If row.Value(.Grid_Columns.CompositeOwnerClientID) IsNot Nothing Then
                            ' Opens destruction approval for RepatAsset status with the row's
                            ' asset type and clients, and sets the approved date from
                            ' APSV.SysDate.
                            Dim spawnParameters As New Screens.SalesOrderLine_BatchDestructionApproval.Details.SpawnParameters With {
                                .AssetStatusID = CInt(Common.DAL.Constants.Enums.AssetStatus.RepatAsset),
                                .AssetTypeID = row.Value(Fields.Grid_Columns.AssetTypeID),
                                .CompositeOwnerClientID = row.Value(Fields.Grid_Columns.CompositeOwnerClientID),
                                .ConsignmentClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID),
                                .DestructionApprovedDate = APSV.SysDate
                            }
                            MainForm.OpenScreen(GetType(Screens.SalesOrderLine_BatchDestructionApproval.Details.Configuration), spawnParameters, False)
                        End If


                End Select
            End With

        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                ' A double-click acts only if the first drop-down menu item is Enabled, or is
                ' DataAction while neither a data action nor modal. The row's IsDispatchable value
                ' must also be true.
                If (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                    OrElse (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.DataAction _
                        AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction _
                        AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal)) _
                    AndAlso row.Value(.Grid_Columns.IsDispatchable) Then

                    ' The double-click reuses the view-dispatch-order button path, including its
                    ' owner client check.
                    Grid_ButtonClick(sender, "GRID_VIEWDISPATCHORDERBUTTON", row)

                End If
            End With
        End Sub

#End Region

        ''' <summary>
        ''' Filter Button Click - occurs on the click of the Filter Button.
        ''' </summary>
        ''' <param name="sender">Sender object.</param>
        ''' <param name="e">Event args.</param>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            ' Marks the filter as applied, then refreshes so results appear for valid filters.
            With _cfg
                With .Fields
                    Grid_DATA.CacheItem = Nothing

                    ' When the filters are valid, Refresh copies this flag into IsContentShowing.
                    _cfg.IsFilterButtonClicked = True

                    _cfg.Refresh()
                End With
            End With
        End Sub


        ''' <summary>
        ''' Clear Filter Button Click - occurs on the click of the Clear Filter Button.
        ''' </summary>
        ''' <param name="sender">Sender object.</param>
        ''' <param name="e">Event args.</param>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            'filter panel is reset - so when filter button is clicked, dataset is rebuilt and therefore .Fields cache item will be dirty.
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
            End With
            ' A fresh SpawnParameters drops the filter values passed in when the screen was
            ' opened.
            _cfg.SpawnParameters = New SpawnParameters
            _cfg.Fields.CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
            ' With the flag false, the Refresh below hides the content panel until Filter is
            ' clicked again.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Collapse Filter Button Click - occurs on the click of the Collapse Filters option arrow.
        ''' </summary>
        ''' <param name="sender">Sender object.</param>
        ''' <param name="e">Event args.</param>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            ' After collapsing, focus moves to the next tab stop after the content panel's first
            ' child, so that panel must hold at least one control.
            MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expand Filter Button Click - occurs on the click of the Expand Filters option.
        ''' </summary>
        ''' <param name="sender">Sender object.</param>
        ''' <param name="e">Event args.</param>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            ' After expanding, focus goes to the first filter control after the collapse button.
            MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()

        End Sub

#Region "Filter"

        ''' <summary>
        ''' Enables the Filter button only while the filters are valid, and drops the grid cache
        ''' whenever the selection changes.
        ''' </summary>
        Public Sub CompositeOwnerClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' Once the screen is initialised, a new selection hides the results and resets
                    ' the flag, so stale rows for the old client are not shown. During setup,
                    ' Refresh decides visibility.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As ScreenDataException
                ' The combo handler uses the same abort pattern as KeyDown.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, , , , , , )
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


#End Region


    End Class


End Namespace
