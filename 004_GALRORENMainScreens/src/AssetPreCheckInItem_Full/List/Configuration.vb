' Drives the pre checked in asset list screen: it creates the screen's collaborators, applies
' permissions and decides when the content grid is shown. Initialise must run first. It checks
' access, builds the collaborators (each receiving this configuration), selects the default tab
' and initialises the view. ShowScreen then clears cached filter data and grids with events
' suppressed, calls Refresh and only afterwards sets IsInitialised. Refresh works out content
' visibility from filter validity, spawn values and the filter button flag, then reloads the grid,
' state, focus and filter panel layout. Any failure records an abort and reports a critical error
' to the main form.
Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace AssetPreCheckInItem_Full.List
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' These collaborators are created lazily in Initialise and kept across re-initialisation.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Sub New()

        End Sub


        ''' <summary>
        ''' Indicates if the filter button has been clicked to show content panel
        ''' Either by user or via a spawn call
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False


        ''' <summary>
        ''' Class holding the values passed in to this screen (if any) from a SpawnMember call
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters


        ''' <summary>
        ''' The content panel is looked up on every access; focus navigation and the cancel button
        ''' check rely on it.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing)
            End Get
        End Property


        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property


        Friend ReadOnly Property DataBinder As dataBinder
            Get
                Return _dataBinder
            End Get
        End Property


        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property


        ''' <summary>
        ''' True only when the content panel's focused control is named exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


        Public Overrides Sub Initialise(spawnParameters As WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters
            ' Resetting this makes the next Refresh call RefreshMainFilters unconditionally.
            IsInitialised = False
            ClearAbortAndClose()
            ScreenName = "AssetPreCheckInItem_Full.List"
            ScreenTitle = "Pre Checked In Assets"

            ' The permission check runs before the Try, so a denied user returns with no
            ' collaborators built and no critical error reported.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Pre Check In Summary", False) = WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Pre Check In Summary"), "You do not have permission to access to this screen")
                Return
            End If

            Try

                ' Each instance is created only if missing, so calling Initialise again reuses the
                ' existing objects.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' This also runs on success, so an abort recorded during construction or view
                ' initialisation still triggers the critical error.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub


        Public Overrides Sub ApplyInitialPermissions()
            ' Applies the configured permission type to the export button, the grid tab and every
            ' filter control.
            With Fields
                .ExportToExcelButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .FilterAssetPreCheckInStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AddedFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .AddedToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .AddedByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .TrackingCodeFilterTextBox.ControlPermissions.ApplyPermissionType()
                .ReturnReasonIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .CheckedInFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .CheckedInToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .CheckedInByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub


        Public Overrides Sub ShowScreen()
            ' Drawing is suspended here, and Refresh resumes it in its Finally block.
            Fields.Tabs.SuspendDrawing()
            ' Events stay suppressed while the caches and grids are cleared, and are turned back
            ' on before Refresh so its updates raise events normally.
            WFSV.IsSuppressEvents = True

            ' Caches are cleared while IsInitialised is still False, so the Refresh below always
            ' rebuilds the main filters.
            FILTER_PANEL_DATA.FilterAssetPreCheckInStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AddedByUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.CheckedInByUID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
            GRID_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            ASSETPRECHECKINITEM_EXPORTGRID_DATA.CacheItem = Nothing
            Fields.AssetPreCheckInItem_ExportGrid.Clear()

            WFSV.IsSuppressEvents = False
            Refresh()
            ' Set only after Refresh, so the first Refresh treats the screen as not yet
            ' initialised.
            IsInitialised = True
        End Sub


        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' The filters are rebuilt when the screen is uninitialised, the binder is dirty or
                ' the filter panel data fails validation. For example, a clean binder with valid
                ' filters after initialisation skips the rebuild.
                If IsInitialised = False OrElse _dataBinder.IsDirty OrElse FILTER_PANEL_DATA.IsValid(Fields) = False Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Content needs valid filters plus either a spawn value or prior initialisation.
                ' For example, the first Refresh from ShowScreen with no spawn values has
                ' IsInitialised False, so content is hidden and the default tab is reselected.
                If _dataBinder.Filters_IsValid AndAlso (SpawnParameters.HasSpawnCallValue OrElse IsInitialised = True) Then
                    ' A visible filter spawn value counts as a filter button click. Otherwise
                    ' content shows only if the button was already clicked.
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                Else
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                End If
                SetContentPanelVisibility(IsContentShowing)

                ' Only the Grid tab has work here, and its grids reload only while content is
                ' showing.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        ' Returning early still runs the Finally block, which resumes drawing and
                        ' reports the abort.
                        If IsAbortAndClose Then Return

                End Select

                ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
                _businessLogic.RefreshState()
                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and auto-collapse is
                ' enabled. In every other case it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel = True Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

            Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                Fields.Tabs.ResumeDrawing()

                ' A critical error is reported only for aborts outside validation.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub


        Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function


        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub


        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub


        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub


        Public Overrides Sub SelectInitialControl()
            ' Focus and then Select are both called on the stored control. With none stored, focus
            ' falls back to the first filter.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub


        ''' <summary>
        ''' Walks the content panel's tab order from currentControl and skips controls whose TabStop
        ''' is False. The recursion is bounded by counting steps: with the default limit of 50, the
        ''' 51st call returns Nothing. Nothing is also returned when no further control exists.
        ''' </summary>
        Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
            currentIndex = currentIndex + 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim ctl As System.Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward)
            If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
                Return GetNextControl(ctl, isForward, currentIndex, limit)
            End If

            Return ctl
        End Function


        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' Moves only among tab-stop controls, includes nested children and wraps around at the
            ' end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub


        Friend Sub SelectFirstFilter()
            Dim filterPanel = ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing)
            ' Starting after the collapse button makes focus land on the first tab-stop control
            ' that follows it in the expanded filter panel, wrapping if needed.
            CType(filterPanel, System.Windows.Forms.Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub


        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                ' If the content layout panel is not found, neither visibility nor the collapse
                ' button permission changes.
                Dim layoutPanel = WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)
                If layoutPanel IsNot Nothing Then
                    layoutPanel.Visible = isVisible

                    ' The filter collapse button is editable only while content is visible, and
                    ' denied otherwise.
                    If isVisible = True Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Editable
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub


    End Class
End Namespace
