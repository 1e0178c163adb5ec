' Drives the service contract list screen. Initialise checks the user's Service Contracts
' permission, then creates the fields, data binder, business logic, controller and view once each,
' and builds the view; any exception there sets abort-and-close and reports a critical screen
' error. ShowScreen clears the filter and grid cache items and the grid, then calls Refresh and
' only afterwards marks the screen initialised. Refresh decides from filter validity, spawn
' parameters and the filter-button flag whether content shows, loads the grid on the Grid tab,
' then updates state, focus, menu and the filter panel. The controller is created after Fields and
' BusinessLogic because it wires their events.
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants


Namespace ServiceContract.List

Partial Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

	''' <summary>
	''' Refresh sets this when spawn parameters carry a visible filter value, and content shows only
	''' while it is True. Nothing in this class resets it.
	''' </summary>
	Public Property IsFilterButtonClicked As Boolean = False
	Public Property SpawnParameters As SpawnParameters


	''' <summary>
	''' Declared without a type, so this is Object and member calls on it, such as ActiveControl,
	''' are late bound.
	''' </summary>
	Friend ReadOnly Property Screen
		Get
			Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
		End Get
	End Property

	Friend ReadOnly Property BusinessLogic As BusinessLogic
		Get
			Return _businessLogic
		End Get
	End Property

	Friend ReadOnly Property DataBinder As DataBinder
		Get
			Return _dataBinder
		End Get
	End Property

	Friend ReadOnly Property Fields As Fields
		Get
			Return DirectCast(_fields, Fields)
		End Get
	End Property

	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property

	Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
		' The cast throws if the caller passes another ISpawnParameters type, and it runs outside
		' the Try.
		Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

		' Resetting this makes the next Refresh reload the main filters and hide content unless
		' the spawn parameters carry a call value.
		IsInitialised = False
		ClearAbortAndClose()
		ScreenName = "ServiceContract.List"
		ScreenTitle = "Service Contracts"

		' Denied users leave before any collaborator is created.
		If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Service Contracts", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
			AccessDenied("User has Access Denied permission for Service Contracts Security Group", "You do not have permission to access to this screen")
			Exit Sub
		End If

		Try

			' These null checks let a repeated Initialise on the same configuration reuse its
			' existing collaborators.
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


		Catch ex As ScreenDataException
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally
			' Reached from either catch, so both kinds of failure report the critical error once.
			If IsAbortAndClose Then
				MainForm.ScreenCriticalError(configuration:=Me)
			End If

		End Try
	End Sub

	Public Overrides Sub ApplyInitialPermissions()
		With Fields
			.AddServiceContractButton.ControlPermissions.ApplyPermissionType()
			.ExportReportButton.ControlPermissions.ApplyPermissionType()
			.GridTab.ControlPermissions.ApplyPermissionType()
			.ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.ServiceTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			.IsDefaultFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
			.DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
		End With

	End Sub


	Public Overrides Sub ShowScreen()
		Fields.Tabs.SuspendDrawing()
		' The suppress flag is set only around the clearing and is lifted before Refresh runs.
		Settings.WFSV.IsSuppressEvents = True
		FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
		Grid_DATA.CacheItem = Nothing
		Fields.Grid.Clear()
		Settings.WFSV.IsSuppressEvents = False
		Refresh()
		' This is set after Refresh, so the first Refresh of a show always sees IsInitialised
		' False.
		IsInitialised = True
	End Sub

	Public Overrides Sub Refresh()
		Try
			Fields.Tabs.SuspendDrawing()

			' Main filters reload on the first show, when the binder is dirty, or when the filter
			' panel data no longer matches the fields.
			If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
				_dataBinder.RefreshMainFilters()
			End If

			' For example, on a first show with valid filters but no spawn call value, content
			' stays hidden and the default tab is selected. Later refreshes with valid filters
			' show content once the flag is set.
			If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
				IsContentShowing = False
				Fields.Tabs.SelectDefaultTab(False)
			Else
				If SpawnParameters.HasVisibleFilterSpawnCallValue Then
					IsFilterButtonClicked = True
				End If
				IsContentShowing = IsFilterButtonClicked
			End If

			SetContentPanelVisibility(IsContentShowing)

			' Only the Grid tab loads data, and only while content shows. An abort exits here,
			' skipping the later steps, but the Finally still resumes drawing.
			Select Case Fields.Tabs.SelectedTab

				Case "Grid"
					If IsContentShowing Then
						_businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
					End If
					If IsAbortAndClose Then Exit Sub

			End Select

			ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

			_businessLogic.RefreshState()

			SelectInitialControl()

			If APSV.IsRefreshMenuCount Then
				MainForm.RefreshMenuItems()
			End If

			' The panel collapses only when content shows and the user's auto-collapse setting is
			' on. Otherwise it expands.
			If (IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel) Then
				App.MainForm.CollapseFilterPanel(IsContentShowing)
			Else
				App.MainForm.ExpandFilterPanel(IsContentShowing)
			End If

		Catch exception As ScreenDataException
			SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage, Nothing)
			Exit Sub

		Catch ex As Exception
			SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Exit Sub

		Finally
			Fields.Tabs.ResumeDrawing()
			' Unlike Initialise, Refresh reports the critical error only when IsNotValidation is
			' also true.
			If IsAbortAndClose AndAlso IsNotValidation Then
				MainForm.ScreenCriticalError(configuration:=Me)
			End If

		End Try
	End Sub

	Public Overrides Function GetScreenView() As LayoutPanel
		Return _view.CreateScreen

	End Function

	Public Overrides Sub KeyDown(key As KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub


	Public Overrides Sub SelectNext()
		If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
			Fields.Tabs.SelectNext()
		End If
	End Sub

	Public Overrides Sub SelectPrevious()
		If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then
			Fields.Tabs.SelectPrevious()
		End If
	End Sub

	Public Overrides Sub SelectInitialControl()
		If InitialControl IsNot Nothing Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			SelectFirstFilter()
		End If
	End Sub

	''' <summary>
	''' Recursively skips controls that are not tab stops. The index rises before the check, so the
	''' default limit allows 50 lookups and the 51st call returns Nothing. The result is also
	''' Nothing when the screen has no next control.
	''' </summary>
	Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
		currentIndex += 1
		If currentIndex > limit Then
			Return Nothing
		End If
		Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
		If nextControl Is Nothing OrElse nextControl.TabStop Then
			Return nextControl
		Else
			Return GetNextControl(nextControl, isForward, currentIndex, limit)
		End If
	End Function

	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		Screen.SelectNextControl(currentControl, isForward, True, True, True)
	End Sub


	Friend Sub SelectFirstFilter()
		' Selects the first tab-stop control after the collapse button inside the expanded filter
		' panel, wrapping if needed.
		With CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control)
			.SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End With
	End Sub

	Friend Sub SetContentPanelVisibility(isVisible As Boolean)
		With Fields
			' If the dock has no content panel, neither visibility nor the collapse button
			' permission changes.
			Dim contentPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
			If contentPanel IsNot Nothing Then
				contentPanel.Visible = isVisible
				If isVisible Then
					' The collapse button is editable only while content is visible, and
					' access-denied otherwise.
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
				End If
			End If
		End With
	End Sub


End Class

End Namespace
