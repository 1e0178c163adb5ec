' Drives a stock-analysis list screen made of a filter panel, a Grid tab and an export button.
' Initialise checks the user's "Warehouse Reports" permission, then builds Fields, DataBinder,
' BusinessLogic, Controller and View in that order, because Controller's constructor reads Fields
' and BusinessLogic. ShowScreen clears the cached filter items and the grid, then calls Refresh.
' Refresh decides from filter validity, spawn parameters and IsFilterButtonClicked whether the
' content panel is shown. It also reloads the grid on the Grid tab and sets focus and filter-panel
' collapse. Controller routes control events to BusinessLogic handlers, and State carries a single
' grid-validity flag.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.GridView
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace StockLocation_StockAnalysis.List
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		#Region " Constructors "

		''' <summary>
		''' Starts False so that Refresh keeps the content hidden until the flag is set, either by a
		''' visible-filter spawn value or by code outside this class.
		''' </summary>
		Public Sub New()
			IsFilterButtonClicked = False
		End Sub

		#End Region

		#Region " Private (backing) variables and readonly properties "

		''' <summary>
		''' These references start as Nothing and are created once in Initialise, so repeat calls to
		''' Initialise reuse the existing instances.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		#End Region

		#Region " Public Properties (for derived Configuration classes to override) "

		#End Region

		#Region " Public (internal) variables "

		#End Region

		#Region " Public (internal) Properties "

		''' <summary>
		''' When the filters are valid, Refresh copies this value into IsContentShowing, so it alone
		''' decides whether the grid is shown.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean

		''' <summary>
		''' Set at the start of Initialise, so it must run before Refresh reads HasSpawnCallValue
		''' and HasVisibleFilterSpawnCallValue from it.
		''' </summary>
		Public Property SpawnParameters As SpawnParameters

		''' <summary>
		''' Declared without a type, so it returns Object and members such as GetNextControl and
		''' ActiveControl are resolved at run time. The content panel is looked up again on every
		''' access.
		''' </summary>
		Friend ReadOnly Property Screen
			Get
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

		''' <summary>
		''' Casts the base class's _fields, which stays Nothing until Initialise creates it or if
		''' Initialise exits on access denied.
		''' </summary>
		Friend ReadOnly Property Fields() As Fields
			Get
				Return CType(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' True only when the focused control of the content panel has the exact name
		''' "CancelButton".
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive() As Boolean
			Get
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

		#End Region

		#Region " Public (overidden) Sub's and Function's "

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Initialises the screen.
		''' Creates fields, databinder, businesslogic, controller and view and initialises the view
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			' Clearing IsInitialised makes the next Refresh treat the load as a first one, so it
			' calls RefreshMainFilters and requires a spawn call value before showing content.
			Me.IsInitialised = False
			' Clears any earlier abort, so the Finally block below reacts only to failures raised
			' during this run.
			Me.ClearAbortAndClose()
			Me.ScreenName = "StockLocation_StockAnalysis.List"
			Me.ScreenTitle = "Stock Analysis"

			' The permission check comes before any objects are built, so on AccessDenied the
			' fields, binder, logic, controller and view all stay Nothing.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Warehouse Reports", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Warehouse Reports"), "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If

			Try
				' This order matters, because Controller's constructor attaches handlers from
				' Fields to BusinessLogic, so both must exist before it is created.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				Me.Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()
			Catch ex As GALROREN.Common.Structures.ScreenDataException
				Me.SetAbortAndClose(ex, Message:=ex.Message, ParameterText:=ex.ParameterText, UserErrorMessage:=ex.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(ex)
			Finally
				' Runs after success and failure alike, so a critical-error report is raised
				' exactly once for any abort set in this method.
				If Me.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Apply permissiontype to all screen controls
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Overrides Sub ApplyInitialPermissions()
			' Only the export button, grid tab and filter controls are listed here, because the
			' collapse button's permission is set separately in SetContentPanelVisibility.
			With Fields

				.ExportToExcelButton.ControlPermissions.ApplyPermissionType()
				.GridTab.ControlPermissions.ApplyPermissionType()

				.StockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
				.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ParentStockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.HasMixedStatusFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.HasAssetFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.IsAllDestructionApprovedFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.IsAllDispatchApprovedFilterCheckBox.ControlPermissions.ApplyPermissionType()

			End With
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' showscreen. which is called by showscreen() in screenwindow. 
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Overrides Sub ShowScreen()
			' Drawing is not resumed in this method; Refresh, called below, resumes it in its
			' Finally block.
			Me.Fields.Tabs.SuspendDrawing()
			' Events are suppressed only while the cached lookup items and grid are reset, and are
			' re-enabled before Refresh runs.
			WFSV.IsSuppressEvents = True
			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ParentStockLocationStockLocationID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing
			Me.fields.Grid.Clear()
			WFSV.IsSuppressEvents = False
			Me.Refresh()
			' Set only after the first Refresh, so that pass sees Not IsInitialised and follows
			' the first-load rules.
			Me.IsInitialised = True
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Refresh the screen with new data and valid actions based on state of whats changed.
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Overrides Sub Refresh()
			Try
				Me.fields.Tabs.SuspendDrawing()

				' Main filters are reloaded on a first load, after the binder reports changes, or
				' when the filter panel data fails validation against Fields.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()

				' For example, on a first show with valid filters but no spawn call value,
				' IsInitialised is False and HasSpawnCallValue is False, so content is hidden and
				' the default tab is selected. Once IsInitialised is True, the same filters lead
				' to the Else branch.
				If (_dataBinder.Filters_IsValid() AndAlso (Me.SpawnParameters.HasSpawnCallValue OrElse IsInitialised)) = False Then
					IsContentShowing = False
					Me.fields.Tabs.SelectDefaultTab(False)
				Else
					'This is to show content after Filter button in Filter panel has been clicked
					If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
					IsContentShowing = IsFilterButtonClicked
				End If
				SetContentPanelVisibility(IsContentShowing)

				' Only the Grid tab reloads data, and only while content is showing. An abort
				' during that reload exits early, but the Finally block still resumes drawing.
				Select Case Me.fields.Tabs.SelectedTab
					Case "Grid"
						If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						If IsAbortAndClose Then Exit Sub
				End Select

				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

				_businessLogic.RefreshState()

				SelectInitialControl()

				If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' The filter panel is collapsed only when content is showing and the auto-collapse
				' setting is on. In every other case it is expanded.
				If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If

			Catch ex As GALROREN.Common.Structures.ScreenDataException
					SetAbortAndClose(ex, Message:=ex.Message, ParameterText:=ex.ParameterText, UserErrorMessage:=ex.UserErrorMessage)

				Catch ex As Exception
					SetAbortAndClose(ex)
				Finally
					Me.fields.Tabs.ResumeDrawing()
					' The critical-error report is skipped when IsNotValidation is False, even if
					' an abort was set.
					If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Get view
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			' Depends on _view, which exists only after Initialise has passed the permission
			' check.
			Return _view.CreateScreen()
		End Function


		''' -----------------------------------------------------------------------------
		''' <summary>
		''' override this to add new event handler(called from screenwindow keyeventhandler); 
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Allows for the user to press Tab to navigate to the next Tab
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Overrides Sub SelectNext()
			' The guards cover a screen whose Initialise exited on access denied and so has no
			' Fields.
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Allows for the user to press Shift+Tab to navigate to the previous Tab
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Overrides Sub SelectPrevious()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Selects the first control to be selected
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Overrides Sub SelectInitialControl()
			' An explicit InitialControl wins; otherwise focus goes to the first filter control.
			If Me.InitialControl IsNot Nothing Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub

		#End Region

		#Region " Private/Friend Sub's and Function's "

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' get next control in form. This routine will pick it up simply from tab order.
		''' </summary>
		''' -----------------------------------------------------------------------------
		Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
			' Each recursive call adds one to currentIndex, skipping controls with TabStop False.
			' With the defaults, the 51st call returns Nothing, so at most 50 controls are
			' examined before giving up.
			currentIndex += 1
			If currentIndex > limit Then Return Nothing
			Dim res As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If res IsNot Nothing AndAlso Not res.TabStop Then
				Return Me.GetNextControl(currentControl:=res, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
			Else
				Return res
			End If
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' selects next control in Form from the currentControl
		''' </summary>
		''' -----------------------------------------------------------------------------
		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' Unlike GetNextControl, this wraps past the last control and descends into nested
			' containers, skipping controls that are not tab stops.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstFilter()
			' Starting from the collapse button, this selects the next tab-stop control in the
			' expanded filter panel, with wrapping.
			ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
			With Fields
				' The panel is fetched from the main form's dock rather than ScreenWindow. If it
				' is not found, neither visibility nor the button permission changes.
				Dim cp As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				If cp IsNot Nothing Then
					cp.Visible = isVisible
					If isVisible Then
						' The collapse button's modal permission is AccessAllowed only while
						' content is visible and AccessDenied whenever it is hidden.
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessAllowed
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
					End If
				End If
			End With
		End Sub

	#End Region

	End Class

	''' <summary>
	''' An immutable value whose only flag is set in the constructor. Me.New() zero-fills the
	''' structure before the backing field is assigned.
	''' </summary>
	Public Structure State
		Public ReadOnly Property HasInvalidGrid() As Boolean
		Public Sub New(ByVal HasInvalidGrid As Boolean)
			Me.New()
			_HasInvalidGrid = HasInvalidGrid
		End Sub
	End Structure

	''' <summary>
	''' All wiring happens in the constructor and no handler is ever removed, so one Controller per
	''' Configuration avoids duplicate calls. Pressing Enter in the text box or any filter combo box
	''' runs the same handler as the Filter button, while the check boxes have no Enter handler.
	''' </summary>
	Public Class Controller

		Public Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
				AddHandler .Fields.ExportToExcelButton.Click, AddressOf .BusinessLogic.ExportToExcelButton_Click
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				AddHandler .Fields.StockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameFilterTextBox_TextChanged
				AddHandler .Fields.StockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ParentStockLocationStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ParentStockLocationStockLocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ParentStockLocationStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.HasMixedStatusFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasMixedStatusFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.HasAssetFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasAssetFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.IsAllDestructionApprovedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAllDestructionApprovedFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.IsAllDispatchApprovedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAllDispatchApprovedFilterCheckBox_ToggleStateChanged
			End With
		End Sub

	End Class

End Namespace
