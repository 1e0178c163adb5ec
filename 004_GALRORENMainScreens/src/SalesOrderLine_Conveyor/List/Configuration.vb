' Runs the conveyor assets list screen: it checks access, builds the screen's collaborators once,
' and controls when filters reload and when the grid content is shown. Initialise stores the spawn
' parameters, checks permission, then creates the fields, custom methods, data binder, business
' logic, controller and view. ShowScreen clears the cached filter selections and the grid, then
' calls Refresh. Refresh decides content visibility from filter validity and the filter-button
' flag, then loads the grid tab, state, focus and filter panel layout. Errors in Initialise and
' Refresh pass to SetAbortAndClose, and the screen then reports a critical error to the main form.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_Conveyor.List

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

		''' <summary>
		''' Starts True; while filters are valid, Refresh copies this flag into IsContentShowing.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = True
		Public Property SpawnParameters As SpawnParameters

		Friend Property CustomMethodResult As ICustomMethodResult

#Region "Public Methods"

		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			Me.IsInitialised = False
			ClearAbortAndClose()
			ScreenName = "SalesOrderLine_Conveyor.List"
			ScreenTitle = "Conveyor Assets"

			' This check runs before the Try block, so a denied user leaves every collaborator
			' unset and the Finally block does not run.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Checked In On Conveyor") = Security.PermissionType.AccessDenied Then
				AccessDenied($"User has Access Denied permission for Checked In On Conveyor Security Group", "You do not have permission to access to this screen")
				Exit Sub
			End If

			Try
				' Each collaborator is created only when missing, so a repeated Initialise reuses
				' the existing instances.
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If

				If _customMethods Is Nothing Then
					_customMethods = New CustomMethods(Me)
				End If

				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If

				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If

				' Controller must be created after Fields and BusinessLogic, because its
				' constructor reads both to attach event handlers.
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If

				If _view Is Nothing Then
					_view = New View(Me)
				End If

				_customMethods.Initialise()

				Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()

			Catch ex As ScreenDataException
				' ScreenDataException passes its parameter text and user-facing message on to the
				' abort.
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		''' <summary>
		''' Applies the stored permission types to the clear-conveyor button, the grid tab and the
		''' four filter controls.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.SalesOrderLine_ClearConveyorButton.ControlPermissions.ApplyPermissionType()
				.GridTab.ControlPermissions.ApplyPermissionType()
				.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' IsInitialised is set only after Refresh, so the first Refresh still reloads the main
		''' filters and honours spawn filter values.
		''' </summary>
		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()

			'Added to prevent double MainForm.RefreshMenuItems() calls
			WFSV.IsSuppressEvents = True

			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing

			Fields.Grid.Clear()

			WFSV.IsSuppressEvents = False
			Refresh()

			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()

				' Main filters reload on the first run, when the binder is dirty, or when the
				' filter panel data is not valid for the current Fields.
				If (Not IsInitialised OrElse _dataBinder.IsDirty OrElse (Not FILTER_PANEL_DATA.IsValid(Fields))) Then
					_dataBinder.RefreshMainFilters()
				End If

				'Added to deal with some of the strangeness between the screen initialization and the first call of the Refresh() method
				If Not _dataBinder.Filters_IsValid() Then
					' Invalid filters hide the content and return to the default tab, whatever
					' IsFilterButtonClicked holds.
					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab()

				Else
					' On the first refresh, a spawn call with visible filter values shows content
					' as if Filter had been clicked.
					If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
						IsFilterButtonClicked = True
					End If
					IsContentShowing = IsFilterButtonClicked

				End If

				SetContentPanelVisibility(IsContentShowing)

				'//Screen specific code
				'Grid - Refresh
				Select Case Fields.Tabs.SelectedTab
					Case "Grid"
						If IsContentShowing Then
							_businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						End If
						' Exit Sub skips the remaining steps after a grid failure, but the Finally
						' block still runs.
						If IsAbortAndClose Then
							Exit Sub
						End If
				End Select

				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

				'//State Machine settings
				_businessLogic.RefreshState()

				'Set the focus
				SelectInitialControl()

				'Display the Menu count when required
				If APSV.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If

				' The panel collapses only when content is showing and auto-collapse is on.
				' Otherwise it expands.
				If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If

				Fields.Tabs.ResumeDrawing()

			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Unlike Initialise, the critical error is raised here only when IsNotValidation
				' also holds.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			' Depends on Initialise having created _view.
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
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
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub

#End Region

#Region "Friend Properties"

		''' <summary>
		''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl on it are late
		''' bound.
		''' </summary>
		Friend ReadOnly Property Screen As Object
			Get
				Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
				Return _fields
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region

#Region "Friend Methods"

		''' <summary>
		''' Recurses past controls whose TabStop is False. With the defaults, the first call raises
		''' currentIndex to 1, and the call that reaches 51 returns Nothing, so at most 50 controls
		''' are examined. Nothing is also returned when no next control exists.
		''' </summary>
		Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			End If
			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, isForward, currentIndex, limit)
			End If
			Return nextControl
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Moves only among tab-stop controls, includes nested children, and wraps at the ends.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstFilter()
			' Starts from the collapse button, so focus lands on the first tab-stop control after
			' it in the expanded filter panel.
			ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

			With Fields
				Dim cp As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				' If the content panel is not found, neither visibility nor the collapse button
				' permission changes.
				If cp IsNot Nothing Then
					cp.Visible = isVisible
					If isVisible Then
						' The collapse button is usable only while content is visible, so the
						' filter panel cannot be collapsed over an empty screen.
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.FullControl
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessDenied
					End If
				End If
			End With

		End Sub

#End Region

	End Class

End Namespace
