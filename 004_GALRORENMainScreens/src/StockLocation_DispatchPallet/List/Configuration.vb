' Drives a list screen of dispatch pallets, with filter controls and a grid tab. Initialise checks
' the user's permission, then creates the Fields, DataBinder, BusinessLogic, Controller and View
' objects once each, passing each this configuration. ShowScreen clears the cached filter items
' and the grid, then calls Refresh. Refresh decides whether the content panel shows, loads the
' grid and collapses or expands the filter panel. Controller needs Fields and BusinessLogic to
' exist before it is built, because it wires their events together. Failures in Initialise and
' Refresh go through SetAbortAndClose and can end in MainForm.ScreenCriticalError.
Imports Telerik.WinControls
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Base.Events
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main

Namespace StockLocation_DispatchPallet.List

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		''' <summary>
		''' Collaborators are created lazily in Initialise and then reused for the life of this
		''' configuration.
		''' </summary>
		Dim _view As View
		Dim _dataBinder As DataBinder
		Dim _businessLogic As BusinessLogic
		Dim _controller As Controller

#Region " Core Fields "

		''' <summary>
		''' Refresh copies this into IsContentShowing when the filters are valid, so the content
		''' panel stays hidden until it is True.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = False
		Public Property SpawnParameters As SpawnParameters

#End Region

#Region " Properties - Private "

		Friend ReadOnly Property Screen
			Get
				' The property has no declared type, so it returns Object, and members called on
				' it such as GetNextControl are resolved at run time.
				Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
				' _fields comes from the base class and is cast to this screen's Fields type, so
				' it is Nothing until Initialise creates it.
				Return CType(_fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive() As Boolean
			Get
				' Works by comparing the focused control's name, so renaming the cancel button
				' breaks this check.
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

#End Region

#Region " Methods - Initialisation "

		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			' Reset so that the first Refresh after ShowScreen takes the first-time branches:
			' super filters reset and main filters rebuilt.
			MyBase.IsInitialised = False
			ClearAbortAndClose()

			ScreenName = "StockLocation_DispatchPallet.List"                            'Must be Set before first 'Exit Method' --- used in BaseScreenForm for Not Found Record Messages
			ScreenTitle = "Dispatch Pallets"

			' The permission check runs before any collaborator exists, so a denied user leaves
			' Fields, BusinessLogic and the others Nothing.
			If (WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Pallets", False) = PermissionType.AccessDenied) Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Pallets"), "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If

			Try
				' Each object is created only when missing, so calling Initialise again reuses
				' them and the Controller does not add its event handlers a second time.
				If (_fields Is Nothing) Then
					_fields = New Fields(Me)
				End If

				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If

				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If

				' Must follow Fields and BusinessLogic, because the Controller constructor reads
				' both to attach handlers.
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If

				If _view Is Nothing Then
					_view = New View(Me)
				End If

				Fields.Tabs.SelectDefaultTab(True)

				_view.Initialise()

			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Runs whether or not an exception was caught, so any abort recorded above ends in
				' a critical screen error.
				If (IsAbortAndClose) Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		''' <summary>
		''' Applies the permission type to the grid tab and each of the six filter controls.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.GridTab.ControlPermissions.ApplyPermissionType()
				.DispatchPalletStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
				.LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.StockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.DispatchLoadIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.DispatchOrderIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.FilterStockLocationStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			'================
			' Prevent the screens Tabs from being drawn to screen until we are ready
			'----------------
			Fields.Tabs.SuspendDrawing()
			'================        

			WFSV.IsSuppressEvents = True

			' Events are suppressed around these resets so that clearing the caches and the grid
			' does not fire the filter and grid handlers.
			FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.DispatchLoadID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.FilterStockLocationStatusID_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing

			Fields.Grid.Clear()

			WFSV.IsSuppressEvents = False

			Refresh()

			' Set only after the first Refresh, so later Refresh calls keep the current filter
			' values instead of resetting them.
			MyBase.IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				'================
				' Prevent the screens Tabs from being drawn to screen until we are ready
				'----------------
				Fields.Tabs.SuspendDrawing()
				'================

				If Not MyBase.IsInitialised Then BusinessLogic.ResetSuperFilterValues()

				' Main filters are rebuilt on the first refresh, when the binder is dirty, or when
				' the filter panel data fails validation.
				If (Not MyBase.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields)) Then _dataBinder.RefreshMainFilters()

				' AndAlso binds tighter than OrElse. Content is hidden when the filters are
				' invalid, or on the first refresh with no spawn call value. For example, valid
				' filters and no spawn value hide it before initialisation but reach the Else
				' branch afterwards.
				If (_dataBinder.Filters_IsValid() = False) OrElse (SpawnParameters.HasSpawnCallValue = False) AndAlso (MyBase.IsInitialised = False) Then
					MyBase.IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)
				Else
					' A visible filter value passed in at spawn counts as a click on the Filter
					' button, so content shows without the user pressing it.
					If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
					MyBase.IsContentShowing = IsFilterButtonClicked
				End If

				SetContentPanelVisibility(MyBase.IsContentShowing)

				Select Case Fields.Tabs.SelectedTab

					Case "Grid"
						' The grid is loaded only when content is showing, and the abort check
						' stops the rest of the refresh if loading failed.
						If MyBase.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						If MyBase.IsAbortAndClose Then Exit Sub

				End Select

				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
				SelectInitialControl()

				If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' The filter panel collapses only when content is showing and the auto-collapse
				' setting is on; otherwise it expands.
				If MyBase.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(MyBase.IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(MyBase.IsContentShowing)
				End If


				'================
				' Resume the drawing of the Tabs
				'----------------
				Fields.Tabs.ResumeDrawing()
				'================

			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Unlike Initialise, a critical error is raised only when the abort is not a
				' validation case.
				If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

#End Region

#Region " Methods - Base Inherited - Excluding load and refresh "

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub
		Public Overrides Sub SelectNext()
			If (Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing) Then Me.Fields.Tabs.SelectNext()
		End Sub
		Public Overrides Sub SelectPrevious()
			If (Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing) Then Me.Fields.Tabs.SelectPrevious()
		End Sub

		Public Overrides Sub SelectInitialControl()
			If (MyBase.InitialControl IsNot Nothing) Then
				MyBase.InitialControl.Focus()
				MyBase.InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub

#Region " Methods - ControlSelectors "

		''' <summary>
		''' Recursively skips controls whose TabStop is False, counting each step. currentIndex
		''' becomes 1 on the first call, so with limit 50 the 51st step returns Nothing. Nothing is
		''' also returned when no further control exists.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			currentIndex = currentIndex + 1
			If currentIndex > limit Then Return Nothing

			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, isForward, currentIndex, limit)
			Else
				Return nextControl
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' wrap is True, so selection cycles back to the first tab stop after the last.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub
		Friend Sub SelectFirstFilter()
			' Starts from the collapse button, so focus lands on the first tab-stop control after
			' it in the expanded filter panel.
			CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

#End Region

#End Region

#Region " Methods - Private "

		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Fields
				' The content panel is looked up on the main form's dock each time. If it is not
				' found, neither visibility nor the collapse button's permission changes.
				Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

				If contentPanel IsNot Nothing Then
					contentPanel.Visible = isVisible

					If isVisible Then
						' The collapse button's modal permission follows the content panel: Modal
						' when the panel is shown, AccessDenied when it is hidden.
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
					End If
				End If
			End With
		End Sub

#End Region

	End Class

	''' <summary>
	''' Has no state of its own; its constructor only attaches Fields events to BusinessLogic
	''' handlers.
	''' </summary>
	Public Class Controller
		Public Sub New(config As Configuration)
			With config

				'SUPER FILTER PANEL
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				' The Filter button handler is also wired to the Enter key of every filter control
				' below, so pressing Enter in any filter applies the filter.
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				' Each filter control gets its own change handler, plus the shared
				' FilterButton_Click for Enter.
				AddHandler .Fields.DispatchPalletStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.DispatchPalletStockLocationNameFilterTextBox_TextChanged
				AddHandler .Fields.DispatchPalletStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.StockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationStockLocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.StockLocationStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.DispatchLoadIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchLoadIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.DispatchLoadIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.DispatchOrderIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchOrderIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.DispatchOrderIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.FilterStockLocationStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterStockLocationStatusIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.FilterStockLocationStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			End With
		End Sub

	End Class

End Namespace
