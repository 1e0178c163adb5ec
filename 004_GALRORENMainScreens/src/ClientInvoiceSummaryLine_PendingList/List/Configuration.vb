' Runs the "Pending Invoice Lines" list screen. Initialise checks the "Client Invoices"
' permission, then creates the Fields, DataBinder, BusinessLogic, Controller and View helpers,
' each given this Configuration, and calls View.Initialise last. ShowScreen clears cached filter
' data and the grid with events suppressed, then calls Refresh. Refresh checks the filters,
' decides whether the content panel shows, loads the grid tab and sets the filter panel's collapse
' state. Failures in either path go through SetAbortAndClose and MainForm.ScreenCriticalError.
' IsInitialised stays False until ShowScreen's first Refresh returns, and that makes the first
' pass reload the main filters.
Imports RalnoRo.WinForms.Base

Namespace ClientInvoiceSummaryLine_PendingList.List
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

	'##region##START OF USER CODE REGION -->>> General --- USER CODE REGION STARTS HERE-----------------------------------

	Public Property IsFilterButtonClicked As Boolean = True
	''' <summary>
	''' Set by Initialise and read by Refresh on the first pass to decide whether content shows at
	''' once.
	''' </summary>
	Public Property SpawnParameters As SpawnParameters

	'##endregion##END OF USER CODE REGION -->>> General ----- USER CODE REGION ENDS HERE-----------------------------------

#Region "Initialise"
	Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
		Me.SpawnParameters = spawnParameters
		Me.IsInitialised = False
		' Clearing the abort flag first means the Finally check below reacts only to failures
		' raised during this call.
		ClearAbortAndClose()
		MyBase.ScreenName = "ClientInvoiceSummaryLine_PendingList.List"
		MyBase.ScreenTitle = "Pending Invoice Lines"

		' On denial only AccessDenied runs, and none of the helper objects are created on this
		' path.
		If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
			MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"), "You do not have permission to access to this screen")
		Else
			Try
				' Each helper is created only when still Nothing, so repeated Initialise calls
				' reuse the existing objects. Fields comes first because the default-tab selection
				' and View.Initialise below rely on it.
				If Me.Fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
				Me.Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()

			Catch ex As GALROREN.Common.Structures.ScreenDataException
				MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				MyBase.SetAbortAndClose(ex)
			Finally
				If MyBase.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
			End Try
		End If
	End Sub

	Public Overrides Sub ApplyInitialPermissions()
		With Me.Fields
			' Each control applies its own permission type, so a new filter control is covered
			' only if it gets a line here.
			Me.Fields.ExportClientInvoiceSummaryLine_PendingListButton.ControlPermissions.ApplyPermissionType()
			.GridTab.ControlPermissions.ApplyPermissionType()

			Me.Fields.ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			Me.Fields.SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
			Me.Fields.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			Me.Fields.InvoiceLineTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			Me.Fields.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			Me.Fields.HazardousBatteryConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
		End With
	End Sub

#End Region



	' ------------------------------------------------------------------------
	' Show the screen
	' ------------------------------------------------------------------------
	Public Overrides Sub ShowScreen()
		' Tab drawing is suspended here and resumed only near the end of Refresh.
		Fields.Tabs.SuspendDrawing()
		' Events are suppressed while the caches and grid are cleared, so the clearing does not
		' fire change handlers. They are re-enabled before Refresh runs.
		RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
		FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
		FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM = Nothing
		Grid_DATA.CacheItem = Nothing
		Fields.Grid.Clear()
		RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

		' IsInitialised is still False here, so Refresh reloads the main filters. It becomes True
		' only afterwards.
		Refresh()
		IsInitialised = True
	End Sub

	Public Overrides Sub Refresh()
		Try
			Fields.Tabs.SuspendDrawing()

			' Filters reload on the first pass, when the binder is dirty, or when the cached panel
			' data no longer validates against the current Fields.
			If IsInitialised = False OrElse _dataBinder.IsDirty OrElse FILTER_PANEL_DATA.IsValid(Me.Fields) = False Then
				_dataBinder.RefreshMainFilters()
			End If

			If _dataBinder.Filters_IsValid() = False Then
				IsContentShowing = False
				Fields.Tabs.SelectDefaultTab(False)
			Else
				' When the screen is opened with a visible filter value in its spawn parameters,
				' the first Refresh forces the content, and so the grid, to show without a filter
				' click.
				If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
				IsContentShowing = IsFilterButtonClicked
			End If

			SetContentPanelVisibility(IsContentShowing)

			' Only the "Grid" tab loads data, and only while content is showing. An abort raised
			' by that load exits before ResumeDrawing and RefreshState, but the Finally block
			' still runs.
			Select Case Fields.Tabs.SelectedTab
				Case "Grid"
					If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
					If MyBase.IsAbortAndClose Then Exit Sub
				Case Else

			End Select

			Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
			_businessLogic.RefreshState()
			Me.SelectInitialControl()
			If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

			' The panel collapses only when content is showing and auto-collapse is on. Otherwise
			' it expands, with the visibility flag passed through.
			If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
				App.MainForm.CollapseFilterPanel(IsContentShowing)
			Else
				App.MainForm.ExpandFilterPanel(IsContentShowing)
			End If
			Fields.Tabs.ResumeDrawing()

		Catch ex As GALROREN.Common.Structures.ScreenDataException
			MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			MyBase.SetAbortAndClose(ex)
		Finally
			' A critical error is reported only when aborting and IsNotValidation also holds.
			If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
		End Try
	End Sub


	' ------------------------------------------------------------------------
	' Get the view. The view contains all the controls etc
	' ------------------------------------------------------------------------
	Public Overloads Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
		Return _view.CreateScreen()
	End Function

	Public Overrides Sub KeyDown(key As KeyEventArgs)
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

	''' <summary>
	''' Focus goes to InitialControl when one is set. Otherwise it goes to the first filter after
	''' the collapse button.
	''' </summary>
	Public Overrides Sub SelectInitialControl()
		If MyBase.InitialControl IsNot Nothing Then
			MyBase.InitialControl.Focus()
			MyBase.InitialControl.Select()
		Else
			SelectFirstFilter()
		End If
	End Sub

	''' <summary>
	''' Recursion skips controls whose TabStop is False, and every hop increments currentIndex. With
	''' the defaults, calls with currentIndex 0 through 49 each perform a lookup, and the call that
	''' would push it to 51 returns Nothing, so the search does at most 50 lookups.
	''' </summary>
	Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
		currentIndex = currentIndex + 1
		If currentIndex > limit Then Return Nothing

		Dim ctl As Control = Screen.GetNextControl(currentControl, isForward)
		If ctl IsNot Nothing AndAlso ctl.TabStop = False Then Return GetNextControl(ctl, isForward, currentIndex, limit)
		Return ctl
	End Function
	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		Screen.SelectNextControl(currentControl, isForward, True, True, True)
	End Sub

	Friend Sub SelectFirstFilter()
		Dim ep As Control = MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing)
		' The arguments are forward, tab-stop only, nested and wrap, so this picks the first
		' tab-stop control after the collapse button.
		ep.SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
	End Sub

	''' <summary>
	''' Because Screen is typed Object, calls made on it are resolved at run time.
	''' </summary>
	Friend ReadOnly Property Screen As Object
		Get
			Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
		End Get
	End Property

	Friend Sub SetContentPanelVisibility(isVisible As Boolean)
		With Me.Fields
			' If the dock has no content panel, nothing changes. Otherwise the collapse button
			' gets FullAccess only while the content is visible and AccessDenied when it is
			' hidden.
			Dim pnl = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
			If pnl IsNot Nothing Then
				pnl.Visible = isVisible
				If isVisible Then
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
				End If
			End If
		End With
	End Sub

#Region "Accessing Objects"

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
			Return _fields
		End Get
	End Property
	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			' Compares the name of the content panel's active control with "CancelButton".
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property

#End Region

End Class
End Namespace
