' Builds and drives a filtered list screen of dispatch orders. Configuration creates its Fields,
' DataBinder, BusinessLogic, Controller and View helpers once, blocks entry when the user's
' permission for the list is denied, and then uses Refresh to decide whether the results content
' is shown. Controller attaches the control events held in Fields to handlers on BusinessLogic, so
' both must exist before it is built. Refresh behaves differently while IsInitialised is False:
' ShowScreen clears the cached filter data and the grid, runs Refresh in that state, and only then
' sets IsInitialised to True. State is a small read-only value saying whether the grid has no
' data.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants

Namespace DispatchOrder.List

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		''' <summary>
		''' Starts True, so on the first Refresh with valid filters the content panel is shown,
		''' because IsContentShowing is copied from this flag.
		''' </summary>
		Private _IsFilterButtonClicked As Boolean = True
		''' <summary>
		''' Set from the parameters passed to Initialise; Refresh reads
		''' HasVisibleFilterSpawnCallValue from it on the first pass only.
		''' </summary>
		Private _SpawnParameters As SpawnParameters

		Public Property IsFilterButtonClicked() As Boolean
			Get
				Return _IsFilterButtonClicked
			End Get
			Set(ByVal value As Boolean)
				_IsFilterButtonClicked = value
			End Set
		End Property

		Public Property SpawnParameters() As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set(ByVal value As SpawnParameters)
				_SpawnParameters = value
			End Set
		End Property

#Region "Properties"

		''' <summary>
		''' Looked up by panel id on every access and typed as Object, so calls made through it such
		''' as ActiveControl, GetNextControl and SelectNextControl are late-bound and resolved at
		''' run time.
		''' </summary>
		Friend ReadOnly Property Screen As Object
			Get
				Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
		''' Casts the base class's field collection to this screen's Fields type; it is Nothing
		''' until Initialise has created it.
		''' </summary>
		Friend ReadOnly Property Fields As Fields
			Get
				Return DirectCast(Me._fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' True only when the focused control of the content panel is named exactly
				' "CancelButton".
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

#End Region

		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			' Marking the screen uninitialised makes the next Refresh reset the super filter
			' values and rebuild the main filters.
			Me.IsInitialised = False

			Me.ClearAbortAndClose()
			Me.ScreenName = "DispatchOrder.List"
			Me.ScreenTitle = "Dispatch Orders"

			' The permission check runs before the Try block, so a denied user leaves without any
			' helpers being built and without the Finally block's critical-error report.
			If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Order List", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Order List"), "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If

			Try
				' Helpers are created only when missing, so a repeated Initialise reuses them. The
				' order matters: Controller subscribes to events on Fields using handlers on
				' BusinessLogic, so both must already exist.
				If Me._fields Is Nothing Then Me._fields = New Fields(Me)
				If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
				If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				Me.Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()

			Catch ex As GALROREN.Common.Structures.ScreenDataException
				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.List\Configuration.vb", "Initialise")
			Catch ex As Exception
				Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.List\Configuration.vb", "Initialise")
			Finally
				If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' Applies the configured permission type to the action buttons, the grid tab and each
		''' filter control. A control not listed here keeps whatever permission state it already
		''' had.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields
				.AddDispatchOrderButton.ControlPermissions.ApplyPermissionType()
				.ExportReportButton.ControlPermissions.ApplyPermissionType()
				.GridTab.ControlPermissions.ApplyPermissionType()
				.FilterDispatchOrderStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.DispatchOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
				.DispatchOrderPriorityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.DispatchOrderTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.IsSpecifiedSerialNoFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.IsNotSpecifiedSerialNoFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.OwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.DispatchToClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ClientPORefFilterTextBox.ControlPermissions.ApplyPermissionType()
				.IsRepatriationFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.ControlPermissions.ApplyPermissionType()
				.OrderDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.OrderDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' SuspendDrawing here is paired with the ResumeDrawing at the end of Refresh.
		''' </summary>
		Public Overrides Sub ShowScreen()
			Me.Fields.Tabs.SuspendDrawing()

			' Events are suppressed while the cached filter lookup items and the grid cache are
			' dropped and the grid is cleared, so filter and grid handlers do not fire during the
			' reset.
			WFSV.IsSuppressEvents = True
			FILTER_PANEL_DATA.FilterDispatchOrderStatusID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.DispatchOrderPriorityID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.DispatchOrderTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.DispatchToClientID_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing
			Me.Fields.Grid.Clear()
			WFSV.IsSuppressEvents = False
			' Refresh runs while IsInitialised is still False, so it resets the super filters and
			' rebuilds the filters before the flag is set to True.
			Me.Refresh()
			Me.IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				Me.Fields.Tabs.SuspendDrawing()

				If Me.IsInitialised = False Then _businessLogic.ResetSuperFilterValues()

				' The main filters are rebuilt on the first pass, when the binder reports changes,
				' or when the cached filter panel data is no longer valid for the current fields.
				If Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse FILTER_PANEL_DATA.IsValid(Me.Fields) = False Then _dataBinder.RefreshMainFilters()

				If _dataBinder.Filters_IsValid = False Then
					'This can happen if no valid filters are selected and the Clear button is clicked.
					Me.IsContentShowing = False
					Me.Fields.Tabs.SelectDefaultTab(False)
				Else
					' On the first pass, spawn parameters carrying a visible filter value force
					' the content to show. For example, with IsInitialised False, valid filters
					' and HasVisibleFilterSpawnCallValue True, IsContentShowing becomes True and
					' the grid is refreshed if the Grid tab is selected.
					If Me.IsInitialised = False AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
						Me.IsFilterButtonClicked = True
					End If

					Me.IsContentShowing = Me.IsFilterButtonClicked
				End If

				' Besides showing or hiding the content panel, this also enables or denies the
				' filter panel's collapse button.
				Me.SetContentPanelVisibility(Me.IsContentShowing)

				' Only the "Grid" tab has a refresh step. The grid is loaded only while content is
				' showing, and Refresh returns at once if that load flagged an abort, skipping the
				' remaining steps.
				Select Case Me.Fields.Tabs.SelectedTab
					Case "Grid"
						If Me.IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

						If IsAbortAndClose Then Exit Sub
				End Select

				Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

				_businessLogic.RefreshState()

				SelectInitialControl()

				If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' The filter panel collapses only when content is showing and the user's
				' auto-collapse setting is on; otherwise it is expanded.
				If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
				End If

				Me.Fields.Tabs.ResumeDrawing()

			Catch ex As GALROREN.Common.Structures.ScreenDataException
				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.List\Configuration.vb", "Refresh")
			Catch ex As Exception
				Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.List\Configuration.vb", "Refresh")
			Finally
				' Unlike Initialise, a critical error is reported here only when the abort is not
				' part of a validation.
				If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectNext()
			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
		End Sub

		Public Overrides Sub SelectPrevious()
			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
		End Sub

		''' <summary>
		''' A screen-specific initial control takes priority; without one, focus goes to the first
		''' filter.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If Me.InitialControl IsNot Nothing Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub


		''' <summary>
		''' Walks the tab order of the content panel from currentControl in the given direction,
		''' recursing past controls whose TabStop is False. currentIndex counts the steps and limit
		''' caps them: with the defaults, the first call uses step 1, and after 50 consecutive
		''' skipped controls the 51st call returns Nothing. It also returns Nothing when the panel
		''' reports no next control.
		''' </summary>
		Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then Return Nothing
			Dim ctl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If ctl IsNot Nothing AndAlso Not ctl.TabStop Then ctl = GetNextControl(ctl, isForward, currentIndex, limit)
			Return ctl
		End Function

		''' <summary>
		''' Delegates to the panel's SelectNextControl, stopping only at tab stops, searching nested
		''' children and wrapping past the last control.
		''' </summary>
		Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
			Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		''' <summary>
		''' Starts from the collapse button in the expanded filter panel and moves forward to the
		''' next tab stop, wrapping if needed, so focus lands on the first filter after that button.
		''' </summary>
		Friend Sub SelectFirstFilter()
			DirectCast(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		''' <summary>
		''' The panel is looked up on the main form's dock. If it is not found, neither its
		''' visibility nor the collapse button's permission changes.
		''' </summary>
		Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
			With Me.Fields
				Dim layoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

				If layoutPanel IsNot Nothing Then
					layoutPanel.Visible = isVisible
					If isVisible = True Then
						' The collapse button is enabled only while the content panel is visible
						' and is denied access while it is hidden.
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
					End If
				End If
			End With
		End Sub
	End Class

	''' <summary>
	''' Read-only value; HasNoGridData can be set only through the constructor.
	''' </summary>
	Public Structure State
		Public ReadOnly Property HasNoGridData As Boolean

		Public Sub New(ByVal HasNoGridData As Boolean)
			_HasNoGridData = HasNoGridData
		End Sub

	End Structure

	''' <summary>
	''' All subscriptions are made once, in the constructor, and none are removed here, so each
	''' handler stays attached for as long as the controls exist.
	''' </summary>
	Public Class Controller
		Sub New(ByVal config As Configuration)
			With config

				AddHandler .Fields.AddDispatchOrderButton.Click, AddressOf .BusinessLogic.ADDDISPATCHORDERBUTTON_Click
				AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
				AddHandler .Fields.FilterDispatchOrderStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterDispatchOrderStatusIDFilterComboBox_SelectedValueChanged
				' Enter in any filter combo box, text box or date picker is routed to
				' FilterButton_Click, so it acts like pressing the Filter button. The check boxes
				' only report toggle changes.
				AddHandler .Fields.FilterDispatchOrderStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.DispatchOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.DispatchOrderNoFilterTextBox_TextChanged
				' Only the order-number text box and the two date pickers also handle Leave; the
				' client PO reference text box handles only TextChanged and Enter.
				AddHandler .Fields.DispatchOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.DispatchOrderNoFilterTextBox_Leave
				AddHandler .Fields.DispatchOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.DispatchOrderPriorityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchOrderPriorityIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.DispatchOrderPriorityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.DispatchOrderTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchOrderTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.DispatchOrderTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.IsSpecifiedSerialNoFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSpecifiedSerialNoFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.IsNotSpecifiedSerialNoFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotSpecifiedSerialNoFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.OwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.OwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.DispatchToClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchToClientIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.DispatchToClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ClientPORefFilterTextBox.TextChanged, AddressOf .BusinessLogic.ClientPORefFilterTextBox_TextChanged
				AddHandler .Fields.ClientPORefFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.IsRepatriationFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRepatriationFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.OrderDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderDateFromFilterDatePicker_ValueChanged
				AddHandler .Fields.OrderDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderDateFromFilterDatePicker_Leave
				AddHandler .Fields.OrderDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.OrderDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderDateToFilterDatePicker_ValueChanged
				AddHandler .Fields.OrderDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderDateToFilterDatePicker_Leave
				AddHandler .Fields.OrderDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			End With
		End Sub
	End Class
End Namespace
