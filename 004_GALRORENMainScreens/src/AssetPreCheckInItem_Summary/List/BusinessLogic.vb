' Drives the behaviour of a summary list screen of asset pre check in items: hot keys, the
' date-range filter panel, grid refresh and opening the full item screen from a grid row. Each
' handler works through the shared Configuration held in _cfg, which gives access to the screen's
' fields, data binder and flags. The filter and clear handlers empty the grid cache, set
' IsFilterButtonClicked and call Refresh, while date changes invalidate the cache and hide the
' content until the filter is run again. Hot keys reuse the same button handlers, so keyboard and
' mouse follow one path.
Option Explicit On
Option Infer Off
Option Strict On
Imports RalnoRo.WinForms.Constants
Imports Telerik.WinControls
Namespace AssetPreCheckInItem_Summary.List
Public Class BusinessLogic

        ''' <summary>
        ''' Screen configuration passed in by the constructor; every handler reads and updates
        ''' screen state only through this object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)

        _cfg = config

    End Sub
    ''' <summary>
    ''' Handles screen hot keys by acting on the first matching key and then returning. F11 and
    ''' Alt+C return straight away, so nothing further is done for them here.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Try

            With _cfg

                'Use this function to add any Hot Key functionality to the screen

                If e.KeyCode = Keys.F11 Then Exit Sub

                ''Alt Keys and combinations
                If (e.Alt And e.KeyCode = Keys.C) Then Exit Sub

                ''Filter and Locator Panel navigation
                If e.KeyCode = Keys.F4 Then

                    ' A zero-width expanded filter column means the panel is collapsed, so F4
                    ' points the user to the expand button; otherwise it points to the collapse
                    ' button.
                    If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight() 'Highlights the button on the screen
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight() 'Highlights the button on the screen
                    End If

                    Exit Sub

                End If

                If (e.Alt And e.KeyCode = Keys.F) Then

                    ' Alt+F runs the filter only when the filter button is Enabled, so the
                    ' keyboard cannot bypass a hidden or read-only button.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing) 'Actions the button click
                    End If

                    Exit Sub

                End If

                If (e.Alt And e.KeyCode = Keys.L) Then

                    ' Alt+L follows the same rule for the clear button before resetting the
                    ' filters.
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing) 'Actions the button click
                    End If

                    Exit Sub

                End If

            End With

        Catch exDataMessage As Common.Structures.ScreenDataException

            ' A ScreenDataException passes its message, parameter text and user message
            ' separately; any other exception is passed whole in the next catch.
            With exDataMessage
                _cfg.SetAbortAndClose(exDataMessage, .Message, .ParameterText, .UserErrorMessage)
            End With

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            ' The Finally block checks the abort flag whether or not this call threw, and reports
            ' a critical error for the screen when the flag is set.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub
    ''' <summary>
    ''' Refreshes the grid when its tab is shown. The grid control is initialised on first use. Data
    ''' is reloaded if the screen has not finished initialising, the grid is dirty, or the cached
    ''' grid data is not valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)

        With _cfg

            If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()

            If Not .IsInitialised OrElse .Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                'If the grids have not been initialised before - they will be here. 
                .DataBinder.Refresh_Grid()
                ' Marks the grid as enabled by dependency once its data has been bound.
                .Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
            End If

        End With

    End Sub
    ''' <summary>
    ''' Handles grid button clicks by button name; any name other than the full-view button is
    ''' ignored.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields

            Select Case buttonName

                Case "GRID_VIEWASSETPRECHECKINITEM_FULLBUTTON"

                    ' Used to launch the View Full Asset Pre Check in Item Screen
                    If row.Value(Fields.Grid_Columns.AssetPreCheckInStatusID) IsNot Nothing Then
                        ' Opens the full item screen filtered to the same added-date range and to
                        ' the clicked row's status. Rows with no status ID open nothing.
                        MainForm.OpenScreen(GetType(Screens.AssetPreCheckInItem_Full.List.Configuration),
                        New Screens.AssetPreCheckInItem_Full.List.SpawnParameters With
                        {
                            .AddedFromDate = _cfg.Fields.AddedFromDateFilterDatePicker.Value,
                            .AddedToDate = _cfg.Fields.AddedToDateFilterDatePicker.Value,
                            .FilterAssetPreCheckInStatusID = DirectCast(row.Value(Fields.Grid_Columns.AssetPreCheckInStatusID), Integer?)
                        }, False)

                    End If

            End Select

        End With

    End Sub
    ''' <summary>
    ''' A double click acts like the full-view button, but only if that button is Enabled, or if it
    ''' is ReadOnly, is not a data action and is not modal. AndAlso binds tighter than OrElse, so
    ''' the three ReadOnly tests form one group.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As Controls.Grids.GridRow)

        With _cfg.Fields

            If Fields.Grid_Columns.ViewAssetPreCheckInItem_FullButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse
               Fields.Grid_Columns.ViewAssetPreCheckInItem_FullButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.ViewAssetPreCheckInItem_FullButton.IsDataAction AndAlso Not Fields.Grid_Columns.ViewAssetPreCheckInItem_FullButton.ControlPermissions.IsModal Then
                Grid_ButtonClick(sender, "GRID_VIEWASSETPRECHECKINITEM_FULLBUTTON", row)
            End If

        End With

    End Sub
    ''' <summary>
    ''' Checks the filters, then clears the grid cache, marks the filter as run and refreshes the
    ''' screen.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            Dim errorMessages As New List(Of String)

            ' Comparing two nullable dates gives Nothing when either date is empty, and If treats
            ' that as False. An empty date therefore passes this check.
            If .AddedFromDateFilterDatePicker.Value > .AddedToDateFilterDatePicker.Value Then errorMessages.Add("'Pre Check In Date From' cannot be after 'Pre Check In Date To'")

            If errorMessages.Count > 0 Then
                ' All collected messages are shown together, one per line, and the refresh is
                ' skipped.
                Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages), False)
                Exit Sub
            End If

            'Sets the Refresh Flag and triggers the Grid Refresh
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()

        End With

    End Sub
    ''' <summary>
    ''' Resets the filters to their defaults and refreshes the screen with IsFilterButtonClicked set
    ''' to False.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            'Sets the Refresh Flag and triggers the Grid Refresh
            Grid_DATA.CacheItem = Nothing
            ' New SpawnParameters drop any values the screen was opened with.
            _cfg.SpawnParameters = New SpawnParameters
            ' Moves the system date back to the first day of its month. For example, on the 17th
            ' it adds (17 - 1) * -1 = -16 days, which gives the 1st.
            .AddedFromDateFilterDatePicker.Value = GALROREN.Common.Helpers.APSV.SysDate?.AddDays(CDbl((GALROREN.Common.Helpers.APSV.SysDate?.Day - 1) * -1))
            .AddedToDateFilterDatePicker.Value = GALROREN.Common.Helpers.APSV.SysDate
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End With

    End Sub
    ''' <summary>
    ''' After collapsing the filter panel, focus moves to the next control after the first child of
    ''' the content panel.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        ''Collapse the Filter Panel
        MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        'Select the child control of the Data Tab
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

    End Sub
    ''' <summary>
    ''' After expanding the filter panel, focus moves to its first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        ''Expand the Filter Panel
        MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        'Select the first child control on the Filter Panel
        _cfg.SelectFirstFilter()

    End Sub
    ''' <summary>
    ''' Runs when the from date changes. The filter button is shown only while the filters are
    ''' valid, and any cached grid data is dropped.
    ''' </summary>
    Public Sub AddedFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try

            Dim blnIsValid As Boolean


            With _cfg.Fields

                With .FilterPanelFilterButton

                    blnIsValid = _cfg.DataBinder.Filters_IsValid()

                    If blnIsValid Then
                        .ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
                    End If

                End With

                'Always clear the cache item on a date change.
                Grid_DATA.CacheItem = Nothing

                ' Once the screen is initialised, the filter is marked as not run and the content
                ' panel is hidden, so results for the old dates are not left on screen.
                If _cfg.IsInitialised Then

                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)

                End If

            End With

        Catch exDataMessage As Common.Structures.ScreenDataException

            With exDataMessage
                _cfg.SetAbortAndClose(exDataMessage, .Message, .ParameterText, .UserErrorMessage)
            End With

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub
    ''' <summary>
    ''' Same steps as the from-date handler, applied when the to date changes.
    ''' </summary>
    Public Sub AddedToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try

            Dim blnIsValid As Boolean


            With _cfg.Fields

                With .FilterPanelFilterButton

                    blnIsValid = _cfg.DataBinder.Filters_IsValid()

                    If blnIsValid Then
                        .ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
                    End If

                End With

                'Always clear the cache item on a date change.
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then

                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)

                End If

            End With

        Catch exDataMessage As Common.Structures.ScreenDataException

            With exDataMessage
                _cfg.SetAbortAndClose(exDataMessage, .Message, .ParameterText, .UserErrorMessage)
            End With

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub
    ''' <summary>
    ''' On leaving the from date, a value outside the picker's MinValue to MaxValue range is
    ''' reported and cleared.
    ''' </summary>
    Public Sub AddedFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

        'If the value of the field is out of range, clear it
        With _cfg.Fields

            If .AddedFromDateFilterDatePicker.Value.HasValue AndAlso .AddedFromDateFilterDatePicker.Value < .AddedFromDateFilterDatePicker.MinValue Then
                Helpers.MessageBoxHelper.ShowOK(String.Format("'Pre Check In Date From' cannot be before {0:dd/MM/yyyy}", .AddedFromDateFilterDatePicker.MinValue), False)
                .AddedFromDateFilterDatePicker.Value = Nothing
            End If

            ' If the first check has already cleared the value, HasValue is False here, so only
            ' one message appears.
            If .AddedFromDateFilterDatePicker.Value.HasValue AndAlso .AddedFromDateFilterDatePicker.Value > .AddedFromDateFilterDatePicker.MaxValue Then
                Helpers.MessageBoxHelper.ShowOK(String.Format("'Pre Check In Date From' cannot be after {0:dd/MM/yyyy}", .AddedFromDateFilterDatePicker.MaxValue), False)
                .AddedFromDateFilterDatePicker.Value = Nothing
            End If

        End With

    End Sub
    ''' <summary>
    ''' Applies the same range check to the to date when focus leaves it.
    ''' </summary>
    Public Sub AddedToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

        'If the value of the field is out of range, clear it
        With _cfg.Fields

            If .AddedToDateFilterDatePicker.Value.HasValue AndAlso .AddedToDateFilterDatePicker.Value < .AddedToDateFilterDatePicker.MinValue Then
                Helpers.MessageBoxHelper.ShowOK(String.Format("'Pre Check In Date To' cannot be before {0:dd/MM/yyyy}", .AddedToDateFilterDatePicker.MinValue), False)
                .AddedToDateFilterDatePicker.Value = Nothing
            End If

            ' As with the from date, a value cleared by the MinValue check skips this MaxValue
            ' check.
            If .AddedToDateFilterDatePicker.Value.HasValue AndAlso .AddedToDateFilterDatePicker.Value > .AddedToDateFilterDatePicker.MaxValue Then
                Helpers.MessageBoxHelper.ShowOK(String.Format("'Pre Check In Date To' cannot be after {0:dd/MM/yyyy}", .AddedToDateFilterDatePicker.MaxValue), False)
                .AddedToDateFilterDatePicker.Value = Nothing
            End If

        End With

    End Sub

End Class
End Namespace
