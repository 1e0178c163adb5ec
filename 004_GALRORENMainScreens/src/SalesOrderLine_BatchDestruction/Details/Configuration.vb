' Runs the lifecycle of the Batch Asset Destruction details screen and holds the state that its
' helper classes share. Initialise creates the Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View helpers, passing each of them this instance. ShowScreen clears the grid and
' then calls Refresh. Refresh reloads controls and filters when needed, decides from filter
' validity and IsFilterButtonClicked whether content is shown, and refreshes the Main tab grid. It
' then applies the PostRefresh custom result and collapses or expands the filter panel. Failures
' go through SetAbortAndClose and end in MainForm.ScreenCriticalError.
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports System.Windows.Forms
Imports GALROREN.Common
Imports GALROREN.Main.Screens.SalesOrderLine_BatchDestruction.Details
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_BatchDestruction.Details

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' The helper instances are created only when still Nothing, so a repeated Initialise
        ''' reuses the ones already built.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        ''' <summary>
        ''' Starts True, so once the filters are valid Refresh shows the content unless something
        ''' has set this to False.
        ''' </summary>
        Private _IsFilterButtonClicked As Boolean = True
        Public Property IsFilterButtonClicked() As Boolean
            Get
                Return _IsFilterButtonClicked
            End Get
            Set(value As Boolean)
                _IsFilterButtonClicked = value
            End Set
        End Property
        Private _SpawnParameters As SpawnParameters
        Public Property SpawnParameters() As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the result of the most recent custom method call; Refresh reads it straight after
        ''' calling PostRefresh.
        ''' </summary>
        Private _CustomMethodResult As Structures.ICustomMethodResult
        Friend Property CustomMethodResult() As Structures.ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As Structures.ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property

        ''' <summary>
        ''' Looks up the content panel by id on every access; focus navigation and
        ''' IsCancelButtonActive both go through it.
        ''' </summary>
        Friend ReadOnly Property Screen()
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the active control of the content panel is named exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property


#Region " Initialise Screen "

        'Important Note:
        'This method is called once as the Screen loads into the screen array,
        'NOT each time the screen is loaded!

        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            ' Stored first because Refresh later checks HasVisibleFilterSpawnCallValue on it.
            Me.SpawnParameters = spawnParameters
            ' With IsInitialised False, the next Refresh reloads the controls and main filters
            ' whether or not the binder is dirty.
            IsInitialised = False

            ' Resets any earlier abort state, so the IsAbortAndClose check in Finally reflects
            ' only this run.
            ClearAbortAndClose()

            ScreenName = "SalesOrderLine_BatchDestruction.Details"
            ScreenTitle = "Batch Asset Destruction"

            'ACCESS DENIED
            If WFSV.CurrentUser.SecurityContext.GetPermissionType(ScreenTitle) = Security.PermissionType.AccessDenied Then
                ' The permission lookup uses ScreenTitle as the security group name; on
                ' AccessDenied the method returns before any helper is created.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", ScreenTitle), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
                End If

                'Data Binder
                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                'Business Methods
                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                'Controller Methods
                If _controller Is Nothing Then
                    ' The Controller must come after Fields and BusinessLogic, because its
                    ' constructor binds BusinessLogic handlers to events on Fields controls.
                    _controller = New Controller(Me)
                End If

                'View
                If _view Is Nothing Then
                    _view = New View(Me)
                End If


                ' Custom initialisation runs before the default tab is selected and before the
                ' view initialises.
                _customMethods.Initialise()


                'Select the default tab (current used when initialising fields)
                Fields.Tabs.SelectDefaultTab()

                _view.Initialise()

            Catch e As Structures.ScreenDataException
                ' The parameter text and user message carried by the screen exception are passed
                ' through to the abort handling.
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Either catch leaves IsAbortAndClose set, so any failure during initialisation is
                ' reported to the main form.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

#End Region

#Region " Apply Initial Permissions"

        ''' <summary>
        ''' Applies stored permissions to the destroy-all button, the main tab and both filter
        ''' controls.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .Main_SalesOrderLine_DestroyAllButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()

                .DestroyedDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .StockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

#End Region

#Region " Show Screen "

        'Important Note:
        'This method is called each time the Screen has been retrieved from the Screen array
        'and loaded into the Screen Queue or if the Screen is already in the Screen Queue,
        'but it is not the current Screen (Screen Window has switched from one Tab to another).

        Public Overrides Sub ShowScreen()
            ' Refresh, called below, resumes drawing in its Finally block.
            Fields.Tabs.SuspendDrawing()

            ' Events are suppressed while the cached grid item and the grid rows are cleared, so
            ' clearing does not trigger grid or selection handlers.
            WFSV.IsSuppressEvents = True
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            WFSV.IsSuppressEvents = False

            Refresh()

            ' Initial control values are set after Refresh, so they are applied to freshly loaded
            ' controls.
            DataBinder.SetControlInitialValues()

            'Let Initialise know that the Screen is ready to load content
            IsInitialised = True
        End Sub

#End Region

#Region " Refresh "

        'Important Note:
        'This method is used to re/load the content of the screen.

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' Controls are reloaded only on the first refresh or when the binder reports
                ' pending changes.
                If IsInitialised = False OrElse _dataBinder.IsDirty Then
                    _dataBinder.RefreshControls()
                End If

                ' Main filters are reloaded under the same conditions, and also when the filter
                ' panel data reports the filter fields as invalid.
                If IsInitialised = False OrElse _dataBinder.IsDirty OrElse FILTER_PANEL_DATA.IsValid(Fields) = False Then
                    _dataBinder.RefreshMainFilters()
                End If

                'Note. Possibility of IsAbortAndClose due to User Reply above
                If _dataBinder.Filters_IsValid = False Then
                    ' With invalid filters no content is shown, whatever the state of
                    ' IsFilterButtonClicked.
                    IsContentShowing = False
                    'Need to make sure we go to the Default Tab as some controls (in the same Tab as the Filter) may not
                    'be displayed or enabled
                    Fields.Tabs.SelectDefaultTab(False)
                Else

                    ' For example, on a first refresh whose spawn parameters carry a visible
                    ' filter value, content is shown without the user pressing Filter.
                    If IsInitialised = False AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                End If

                'Note. This is required here because DefaultTab may have been automatically changed above prior to a valid Refresh
                SetContentPanelVisibility(IsContentShowing)


                ' Only the "Main" tab has a grid to refresh; any other selected tab skips straight
                ' to the post-refresh steps.
                Select Case Fields.Tabs.SelectedTab

                    Case "Main"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                        End If

                        ' A failed grid refresh stops the method here; the Finally block still
                        ' resumes drawing and reports the error.
                        If IsAbortAndClose Then Exit Sub

                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                ' A PostRefresh result flagged as a screen data exception is rethrown and caught
                ' below; otherwise any message it carries is shown to the user.
                CustomMethodResult = _customMethods.PostRefresh()

                If CustomMethodResult.IsScreenDataException Then
                    Throw New Structures.ScreenDataException(CustomMethodResult)
                ElseIf CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
                End If

                ' State is recalculated after the grid and the custom steps have run, so it sees
                ' the loaded data.
                _businessLogic.RefreshState()

                SelectInitialControl()


                'Flags MainForm to RefreshMenuItems
                If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel is collapsed only when content is showing and auto-collapse is
                ' enabled; in every other case it is expanded.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

            Catch e As Structures.ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                Fields.Tabs.ResumeDrawing()

                ' The critical-error report is skipped when IsNotValidation is False, even if an
                ' abort was set.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

#End Region

#Region " Get Screen Layout Panel "

        ''' <summary>
        ''' The layout is built by the View on each call.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region

#Region " Future Use Methods "

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub

            Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub

            Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                'No Filter set an InintialControl, so look for the Next Filter
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Walks the tab order from currentControl and skips controls whose TabStop is off,
        ''' recursing once per skip. Each call raises currentIndex by one, so starting from 0 the
        ''' search gives up and returns Nothing once the count passes limit (more than 50 steps by
        ''' default).
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            currentControl = Screen.GetNextControl(currentControl, isForward)

            ' A Nothing result from the panel, meaning there is no next control, is returned
            ' directly rather than searched further.
            If (Not currentControl Is Nothing) AndAlso (Not currentControl.TabStop) Then
                Return GetNextControl(currentControl, isForward, currentIndex, limit)
            Else
                Return currentControl
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starts from the collapse button, so focus lands on the first tab-stop control after
            ' it in the expanded filter panel.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

#End Region

        ''' <summary>
        ''' The content panel is taken from the main form's dock; if it is not found, neither
        ''' visibility nor the collapse button permission changes.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If Not contentPanel Is Nothing Then
                    contentPanel.Visible = isVisible

                    ' While content is visible the collapse button gets a NoAccess modal
                    ' permission; while content is hidden it gets AccessDenied.
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub



    End Class

End Namespace
