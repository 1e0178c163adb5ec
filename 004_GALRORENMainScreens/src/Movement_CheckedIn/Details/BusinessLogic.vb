' Handles the user events of a checked-in movement details screen: toolbar and grid row buttons,
' keyboard shortcuts, and the filter panel's buttons and checkboxes. Each handler reaches
' controls, the data binder and screen flags through the shared Configuration. Filter and clear
' actions empty Grid_DATA.CacheItem and call _cfg.Refresh to reload. Checkbox changes instead
' revalidate the filters, hide the content and call RefreshState. RefreshState derives a State
' from whether the grid cache is empty and uses it to set the work requirement button's
' permission. Most handlers route exceptions to SetAbortAndClose, and a Finally block then raises
' ScreenCriticalError.
Imports RalnoRo.Internet
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Movement_CheckedIn.Grid_DATA
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Main.OfflineData.Assets

Namespace Movement_CheckedIn.Details

    ''' <summary>
    ''' Keeps only the configuration reference and the last computed State; every control, flag and
    ''' data binder is reached through _cfg.
    ''' </summary>
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Replaced only by RefreshState, so CurrentState shows the grid cache as it was at the
        ''' last RefreshState call, not as it is now.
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

#Region "Event Methods"

#Region "Button Clicks"
        ''' <summary>
        ''' Opens a new work requirement (the editor asks for the serial number), then refreshes the
        ''' screen.
        ''' </summary>
        Public Sub ADDSALESORDERLINE_WORKREQBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_WorkReq.Editor.Configuration),
                                                New Screens.SalesOrderLine_WorkReq.Editor.SpawnParameters()
                                    )

                ' Runs after OpenDialog so that the screen reloads once the editor has been
                ' opened.
                _cfg.Refresh()
            End With
        End Sub


#End Region 'Button Clicks End

#Region "Key Down Event"

        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' Return exits the whole Sub, not just the Try. Finally still runs, but
                    ' CustomMethods.KeyDown below is skipped for F11 and Alt+C.
                    If e.KeyCode = Keys.F11 Then Return
                    ' The comparison binds tighter than And, so this reads as e.Alt And (e.KeyCode
                    ' = Keys.C).
                    If e.Alt And e.KeyCode = Keys.C Then Return
                    ' A width of 0 on the expanded filter column means the panel is collapsed, so
                    ' F4 highlights the expand button. Otherwise it highlights the collapse
                    ' button.
                    If e.KeyCode = Keys.F4 Then
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf (e.Alt And e.KeyCode = Keys.F) Then
                        With .Fields
                            If .FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                .FilterPanelFilterButton.Select()
                                _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                            End If
                        End With

                    ElseIf (e.Alt And e.KeyCode = Keys.L) Then
                        With .Fields
                            If .FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                .FilterPanelClearButton.Select()
                                _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                            End If
                        End With
                    End If
                End With

            Catch sdEx As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message on to the
                ' abort. Other exceptions pass only the exception.
                _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' Checked in Finally so the critical-error screen appears after either catch has
                ' set the abort flag.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

            ' Kept in a separate Try, so a failure in customisations is only logged and never
            ' aborts the screen. It runs even when the first block has aborted, but not after the
            ' early Returns.
            Try
                _cfg.CustomMethods.KeyDown(e) 'User Customisations
            Catch cmEx As Exception
                MainForm.LogCustomMethodException(cmEx)
            End Try

        End Sub

#End Region 'Key Down Event

#Region "Grid Event Methods"
#Region "Grid Control Click Event Methods"
        ''' <summary>
        ''' Initialises the grid the first time the tab is shown. Data is reloaded only when the
        ''' screen is not yet initialised, the grid is dirty, or Grid_DATA is not valid; otherwise
        ''' the current rows stay. After a reload, the grid's dependency permission is set to
        ''' Enabled.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            If _cfg.IsInitialised = False OrElse
               _cfg.Fields.Grid.IsDirty OrElse
               Grid_DATA.IsValid = False Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub


#End Region 'Grid Control Click Event Methods
#Region "Grid Send Click Methods"

        ''' <summary>
        ''' Opens the details screen for the asset, sales order or stock cage location of the
        ''' clicked row. The chosen screen depends on the button name, and it opens only when the
        ''' row has a MovementID. Any other button name does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case GRID_EDITASSETBUTTON
                        If row.Value(Fields.Grid_Columns.MovementID) IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), New Screens.Asset.Details.SpawnParameters() With {.AssetID = row.Value(Fields.Grid_Columns.AssetID)})
                        End If
                    Case GRID_EDITSALESORDERBUTTON
                        If row.Value(Fields.Grid_Columns.MovementID) IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters() With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})
                        End If
                    Case GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON
                        If row.Value(Fields.Grid_Columns.MovementID) IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(Screens.StockLocation_StockCage.Details.Configuration), New Screens.StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.Grid_Columns.StockCageStockLocationID)})
                        End If

                End Select
            End With
        End Sub


#End Region 'Grid Send Click Methods
#Region "Grid Send Completed Event Methods"

#End Region 'Grid Send Completed Event Methods
#End Region 'Grid Event Methods
#Region "Toolstrip Event Methods"

#End Region 'Toolstrip Event Methods
#Region "Filter Panel Button Click Event"

        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                ' Clearing the cache makes Refresh load fresh data. The flag records that the
                ' filters were applied on purpose.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

#End Region 'Filter Panel Button Click Event
#Region "Clear Filter Panel Button Click Event"

        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Grid_DATA.CacheItem = Nothing
                ' New SpawnParameters drops any values the screen was opened with. Both checkboxes
                ' then go back to checked, and the applied flag is cleared before reloading.
                _cfg.SpawnParameters = New SpawnParameters()
                .IsRecentFilterCheckBox.IsChecked = True
                .IsCurrentUserFilterCheckBox.IsChecked = True
                _cfg.IsFilterButtonClicked = False

                _cfg.Refresh()
            End With
        End Sub

#End Region 'Clear Filter Panel Button Click Event
#Region "Collapse Filter Panel Button Click Event"

        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Focus moves forward from the first control of the content panel, so the panel must
            ' contain at least one control.
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
        End Sub

#End Region 'Collapse Filter Panel Button Click Event
#Region "Expand Filter Panel Button Click Event"

        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' Once the panel is open, focus goes to its first filter.
            _cfg.SelectFirstFilter()
        End Sub

#End Region 'Expand Filter Panel Button Click Event
#Region "Filter Panel MVE Event"

        ''' <summary>
        ''' Marks the filter button Invalid while the filters fail validation. Once the screen is
        ''' initialised, it also hides the content and resets the applied flag, so stale results
        ''' stay hidden until Filter is pressed again. Before initialisation, only the cache and
        ''' state are refreshed.
        ''' </summary>
        Public Sub IsRecentFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invalid
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With

            Catch sdEx As ScreenDataException
                _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End Sub

        ''' <summary>
        ''' Same logic as the recent-items checkbox handler, so any change to one should be made to
        ''' both.
        ''' </summary>
        Public Sub IsCurrentUserFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invalid
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
                End With

            Catch sdEx As ScreenDataException
                _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End Sub

#End Region 'Filter Panel MVE Event

#End Region 'Event Methods
#Region "State Methods"
        ''' <summary>
        ''' The State depends on a single fact: its constructor gets True when Grid_DATA.CacheItem
        ''' is Nothing.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing)
            End With
        End Function

        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' Each control's permissions are reset, given their state values and then
                    ' applied, in that order. Applying before the state value is set would push
                    ' the old value to the control.
                    .GridTab.ControlPermissions.ResetState()
                    .AddSalesOrderLine_WorkReqButton.ControlPermissions.ResetState()
                    ' Defaults to Enabled and is overridden to Invalid when the current state
                    ' reports an invalid grid. The grid tab is only reset and reapplied here.
                    .AddSalesOrderLine_WorkReqButton.ControlPermissions.StatePermissionType = PermissionType.Enabled
                    If _currentState.HasInvalidGrid Then
                        .AddSalesOrderLine_WorkReqButton.ControlPermissions.StatePermissionType = PermissionType.Invalid

                    End If
                    .AddSalesOrderLine_WorkReqButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With


            Catch dEx As ScreenDataException
                _cfg.SetAbortAndClose(dEx, dEx.Message, dEx.ParameterText, dEx.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region 'State Methods

    End Class
End Namespace
