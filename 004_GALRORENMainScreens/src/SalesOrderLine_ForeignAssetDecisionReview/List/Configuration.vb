' Builds and drives the foreign asset decision list screen around one configuration object.
' Initialise checks the user's permission for the "Foreign Asset Handling" group, then creates the
' Fields, DataBinder, BusinessLogic, Controller and View, each given this configuration, and
' initialises the view. ShowScreen clears cached filter and grid data with events suppressed, then
' calls Refresh, which decides whether the content panel and grid are shown. Failures in
' Initialise and Refresh go through SetAbortAndClose, and an abort is escalated to the main form
' as a critical screen error.
Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Settings.CurrentScreenValues
Imports GALROREN.Common.Settings.Menu
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_ForeignAssetDecisionReview.List
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region " Declarations "

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		''' <summary>
		''' Refresh copies this flag into IsContentShowing, so content stays hidden until it becomes
		''' True; a spawn call carrying a visible filter value also sets it.
		''' </summary>
		Private _IsFilterButtonClicked As Boolean = False
		Private _SpawnParameters As SpawnParameters

#End Region

#Region " Enumerations "

		Friend Enum ScreenMode
			None = -1
		End Enum

#End Region

#Region " Properties "

		Public Property IsFilterButtonClicked As Boolean
			Get
				Return _IsFilterButtonClicked
			End Get
			Set(value As Boolean)
				_IsFilterButtonClicked = value
			End Set
		End Property

		Public Property SpawnParameters As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set(value As SpawnParameters)
				_SpawnParameters = value
			End Set
		End Property

		''' <summary>
		''' Untyped and looked up on every access, so GetNextControl, SelectNextControl and
		''' IsCancelButtonActive all act on the current content panel.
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

		Friend ReadOnly Property DataBinder As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

#Region " Fields Properties "

		Friend ReadOnly Property Fields As Fields
			Get
				Return _fields
			End Get
		End Property

#End Region

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' True only when the focused control in the content panel is named exactly
				' "CancelButton".
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property


#End Region

#Region " Screen Methods "

#Region " Initialisation / Dispose "

		Public Overrides Sub Initialise(ByVal spawnParams As WinForms.Interfaces.ISpawnParameters)
			' CType throws if the caller passes a different ISpawnParameters implementation,
			' because this cast is not a TryCast.
			Me.SpawnParameters = CType(spawnParams, SpawnParameters)
			' Resets initialised and abort state so a repeat Initialise starts clean;
			' IsInitialised becomes True again only at the end of ShowScreen.
			IsInitialised = False
			ClearAbortAndClose()

			ScreenName = "SalesOrderLine_ForeignAssetDecisionReview.List"
			ScreenTitle = "Foreign Decision Review"

			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Foreign Asset Handling", False) = WinForms.Security.PermissionType.AccessDenied Then

				AccessDenied(
					String.Format("User has Access Denied permission for {0} Security Group", "Foreign Asset Handling"),
					"You do not have permission to access to this screen",
					"Initialise")

				' The return comes before the Try, so on denied access no collaborators are built
				' and the Finally escalation below never runs.
				Return

			End If

			Try

				' Each collaborator is created only if absent, so repeat calls reuse the same
				' instances; Fields must exist before the tab selection below.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()

			Catch ex As ScreenDataException

				' ScreenDataException carries parameter text and a user-facing message, which are
				' passed on; other exceptions pass only the exception.
				SetAbortAndClose(ex,
					ex.Message,
					ex.ParameterText,
					ex.UserErrorMessage)
			Catch ex As Exception

				SetAbortAndClose(ex)

			Finally

				If IsAbortAndClose Then

					MainForm.ScreenCriticalError(Me)

				End If

			End Try
		End Sub

#End Region

#Region " Permissions "

		''' <summary>
		''' Applies each filter control's and the grid tab's configured permission type; a new
		''' filter control needs its own line here to be governed.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()

			With Fields
				.GridTab.ControlPermissions.ApplyPermissionType()
				.ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ForeignAssetDecisionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ForeignAssetDecisionByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ForeignAssetDecisionDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.IsLastForeignAssetDecisionFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
			End With

		End Sub

#End Region

#Region " Show Screen "

		Public Overrides Sub ShowScreen()

			Fields.Tabs.SuspendDrawing()

			' Events are suppressed while caches are emptied and the grid is cleared, then
			' re-enabled before Refresh so refresh-driven changes raise events.
			WFSV.IsSuppressEvents = True

			FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ForeignAssetDecisionID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ForeignAssetDecisionByUID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.AssetStatusID_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing

			Fields.Grid.Clear()

			WFSV.IsSuppressEvents = False

			Refresh()

			' Set after Refresh, so the first Refresh sees Not IsInitialised, which forces
			' RefreshMainFilters and, without a spawn call value, keeps content hidden.
			IsInitialised = True

		End Sub

#End Region

#Region " Refresh "

		Public Overrides Sub Refresh()

			Try
				Fields.Tabs.SuspendDrawing()

				' Filters are rebuilt on first show, when the binder is dirty, or when the filter
				' panel data no longer matches the current fields.
				If Not IsInitialised OrElse _dataBinder.IsDirty _
					OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then

					_dataBinder.RefreshMainFilters()

				End If

				' Do we refresh visible content
				If Not _dataBinder.Filters_IsValid() _
					OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then

					' Example: first show with no spawn call value gives IsInitialised False and
					' HasSpawnCallValue False, so content is hidden and the default tab selected
					' even when the filters are valid.
					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)

				Else

					If SpawnParameters.HasVisibleFilterSpawnCallValue Then
						IsFilterButtonClicked = True
					End If


					' Nothing in this file resets the flag to False, so once set, later refreshes
					' keep content showing while the filters stay valid.
					IsContentShowing = IsFilterButtonClicked

				End If

				SetContentPanelVisibility(IsContentShowing)

				' Only the "Grid" tab is handled; Exit Sub after an abort still runs the Finally
				' block, which escalates it.
				Select Case Fields.Tabs.SelectedTab
					Case "Grid"
						If IsContentShowing Then
							_businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						End If

						If IsAbortAndClose Then Exit Sub

				End Select

				'when filter panel collapsed
				ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
				SelectInitialControl()

				If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' The filter panel collapses only when content is showing and the auto-collapse
				' setting is on; otherwise it expands.
				If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If

				Fields.Tabs.ResumeDrawing()

			Catch ex As ScreenDataException

				SetAbortAndClose(ex,
					ex.Message,
					ex.ParameterText,
					ex.UserErrorMessage)

			Catch ex As Exception

				SetAbortAndClose(ex)

			Finally

				' Unlike Initialise, escalation here also requires IsNotValidation.
				If IsAbortAndClose AndAlso IsNotValidation Then

					MainForm.ScreenCriticalError(Me)

				End If

			End Try

		End Sub

#End Region

#Region " Get Screen View "

		Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel

			' Depends on Initialise having created the view.
			Return _view.CreateScreen

		End Function

#End Region

#Region " Key Down "

		Public Overrides Sub KeyDown(key As KeyEventArgs)

			_businessLogic.KeyDown(key)

		End Sub

#End Region

#Region " Screen Navigation "

#Region " Next Tab "

		Public Overrides Sub SelectNext()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
				Fields.Tabs.SelectNext()
			End If
		End Sub

#End Region

#Region " Previous Tab "

		Public Overrides Sub SelectPrevious()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
				Fields.Tabs.SelectPrevious()
			End If
		End Sub

#End Region

#Region " Select Initial Control "

		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub

#End Region

#Region " Get / Select Next Control "

		''' <summary>
		''' Recursively skips controls whose TabStop is False; currentIndex counts steps, so with
		''' the default limit of 50 the first call makes it 1 and the 51st call returns Nothing.
		''' Nothing is also returned when no next control exists.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

			currentIndex += 1

			If currentIndex > limit Then Return Nothing

			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, isForward, currentIndex, limit)
			Else
				Return nextControl
			End If

		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

			' Moves focus rather than returning a control, and wraps, so from the last tab stop it
			' cycles back to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

		End Sub

		Friend Sub SelectFirstFilter()

			Dim expandedFilterPanel = CType(ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control)
			' Starts from the collapse button, so the first tab-stop control after it gets focus;
			' wrap cycles to the panel start if none follows.
			expandedFilterPanel.SelectNextControl(ctl:=Fields.FilterPanelCollapseButton, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

		End Sub

#End Region

#End Region

#Region " Set Content Panel Visibility "

		Friend Sub SetContentPanelVisibility(isVisible As Boolean)

			With Fields
				' When the dock has no content panel, neither visibility nor the collapse button
				' permission changes.
				Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)
				If contentPanel IsNot Nothing Then
					contentPanel.Visible = isVisible

					If isVisible Then
						' The collapse button is enabled only while content is visible and denied
						' while it is hidden.
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.AccessDenied
					End If

				End If
			End With

		End Sub

#End Region

#End Region

	End Class
End Namespace
