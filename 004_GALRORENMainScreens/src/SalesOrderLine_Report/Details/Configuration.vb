' Runs a report screen's setup, refresh and event wiring. Initialise checks the "Client Reports"
' permission, then creates the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and
' View helpers, each given this Configuration, and initialises the view. ShowScreen clears cached
' filter items and the grid, then calls Refresh. Refresh reloads filters, decides whether content
' shows, refreshes the grid for the selected tab and collapses or expands the filter panel.
' Controller subscribes BusinessLogic handlers to the controls' events. Failures in Initialise and
' Refresh go through SetAbortAndClose and are then reported with MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Layout.Panels
Imports Telerik.WinControls.UI
Imports GALROREN.Main.Screens.SalesOrderLine_Report.Details.BusinessLogic
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.Primitives
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Layout

Namespace SalesOrderLine_Report.Details
	''' <summary>
	''' Holds one instance of each helper, and the helpers reach each other through the Friend
	''' properties below.
	''' </summary>
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

		''' <summary>
		''' Refresh only ever sets this to True. Once the filters are valid, its value alone decides
		''' whether content shows.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = False
		Public Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

		''' <summary>
		''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl on the result
		''' are late-bound calls on the content panel.
		''' </summary>
		Friend ReadOnly Property Screen As Object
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
				Return _fields
			End Get
		End Property

		''' <summary>
		''' Compares the name of the content panel's focused control with "CancelButton". If no
		''' control has focus, ActiveControl is Nothing and the late-bound Name access fails.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

		''' <summary>
		''' Any earlier abort state is cleared before the permission check. A denied user returns
		''' before any helper is created, so the helper properties stay Nothing.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			IsInitialised = False

			ClearAbortAndClose()

			ScreenName = "SalesOrderLine_Report.Details"
			ScreenTitle = "Client Summary Report"

			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Reports", False) = PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Reports"), "You do not have permission to access to this screen")
				Return
			End If

			Try

				' Each helper is created only when missing, so repeated Initialise calls reuse the
				' same instances. Controller must come after Fields and BusinessLogic because its
				' constructor attaches handlers from one to the other.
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


				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If


				If _view Is Nothing Then
					_view = New View(Me)
				End If

				' CustomMethods is initialised before the default tab is selected and before the
				' view is initialised.
				_customMethods.Initialise()

				Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()

			Catch ex As Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As System.Exception
				SetAbortAndClose(ex)

			Finally
				' Runs on every path, so an abort set by either Catch block is reported as a
				' critical screen error.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		''' <summary>
		''' Applies permission types to the export buttons, the report tab and each filter control.
		''' The filter panel's own buttons are not in this list.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.ExportSalesOrderLine_AssetSummaryButton.ControlPermissions.ApplyPermissionType()
				.ExportSalesOrderLine_AssetBreakdownButton.ControlPermissions.ApplyPermissionType()
				.SalesOrderLine_Summary_ReportTab.ControlPermissions.ApplyPermissionType()
				.ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.FilterServiceTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.FilterServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.FilterSalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
				.CheckedInDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.CheckedInDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.ActualDeliveryDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
				.ActualDeliveryDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()

			' The suppress flag stays raised only while the cached filter items and grid are
			' reset, so handlers that check it can skip these changes.
			WFSV.IsSuppressEvents = True

			FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.FilterServiceTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM = Nothing
			SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
			Fields.SalesOrderLine_Summary_ReportGrid.Clear()

			WFSV.IsSuppressEvents = False

			' IsInitialised is still False during this call. Refresh therefore reloads the main
			' filters, and without a spawn value it keeps the content hidden.
			Refresh()
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()

				' Filters are reloaded on the first refresh, when the binder reports unsaved
				' changes, or when FILTER_PANEL_DATA rejects the current field values.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
					_dataBinder.RefreshMainFilters()
				End If

				' Example: a first show with valid filters and no spawn call value has
				' IsInitialised False and HasSpawnCallValue False, so content is hidden. With a
				' visible-filter spawn value, the Else branch forces IsFilterButtonClicked to True
				' and content shows immediately.
				If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then 'the datasource is not valid OrElse if the filters return no records
					IsContentShowing = False
					Fields.Tabs.SelectDefaultTab(False)
				Else 'valid datasource
					If SpawnParameters.HasVisibleFilterSpawnCallValue Then
						IsFilterButtonClicked = True
					End If

					IsContentShowing = IsFilterButtonClicked
				End If

				SetContentPanelVisibility(IsContentShowing)

				' The report tab is the only case. Its grid is refreshed only while content is
				' showing.
				Select Case Fields.Tabs.SelectedTab
					Case "SalesOrderLine_Summary_Report"
						If IsContentShowing Then
							_businessLogic.RefreshGrids_SalesOrderLine_Summary_ReportTab(Nothing, Nothing)
						End If

						' Returning here skips ResumeDrawing and the filter panel adjustments, but
						' the Finally block still reports the abort.
						If IsAbortAndClose Then
							Return
						End If
				End Select


				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

				_businessLogic.RefreshState()
				SelectInitialControl()

				If Common.Helpers.APSV.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If

				' The panel collapses only when content is showing and the auto-collapse setting
				' is on. Otherwise it expands, and the content visibility is passed either way.
				If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If


				Fields.Tabs.ResumeDrawing()

			Catch ex As Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As System.Exception
				SetAbortAndClose(ex)

			Finally
				' Unlike Initialise, a critical error is reported here only when IsNotValidation
				' is also true.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		''' <summary>
		''' Uses _view, which only a successful Initialise creates.
		''' </summary>
		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		''' <summary>
		''' Guards against a call made before Initialise has created Fields. SelectPrevious below
		''' does the same.
		''' </summary>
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
		''' Falls back to the first filter control when no initial control has been set.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstFilter()
			End If
		End Sub

		''' <summary>
		''' Skips controls without TabStop by recursing from each one, and currentIndex counts the
		''' steps. With the default limit of 50, if 50 controls in a row lack TabStop, the 51st call
		''' sees index 51 and returns Nothing. Nothing is also returned when the panel has no next
		''' control.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Int32 = 0, Optional limit As Integer = 50) As Control
			currentIndex = currentIndex + 1
			If currentIndex > limit Then
				Return Nothing
			End If

			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, isForward, currentIndex, limit)
			Else
				Return nextControl
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Moves focus only among tab-stop controls, including nested ones, and wraps from the
			' last control back to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstFilter()
			' Starts just after the collapse button, so focus lands on the first tab-stop control
			' that follows it in the expanded filter panel, wrapping if needed.
			ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(
				ctl:=Fields.FilterPanelCollapseButton,
				forward:=True,
				tabStopOnly:=True,
				nested:=True,
				wrap:=True)
		End Sub

		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Fields
				' The content panel is looked up in the main form's dock. If it is not found,
				' neither the visibility nor the collapse button changes.
				Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				If contentPanel IsNot Nothing Then
					contentPanel.Visible = isVisible

					' While content is hidden the collapse button is access-denied, so the filter
					' panel can be collapsed only when content is visible.
					If isVisible Then
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
					End If
				End If
			End With
		End Sub

	End Class


	''' <summary>
	''' Immutable pair of flags, set only through the constructor.
	''' </summary>
	Public Structure State
		' binary values / whether or not the section is being used as a filter
		Public ReadOnly Property HasNoConsignmentClientIDFilter As Boolean

		'grid with no data
		Public ReadOnly Property HasNoSalesOrderLine_Summary_ReportGridData As Boolean

		Public Sub New(
		   HasNoConsignmentClientIDFilter As Boolean,
		   HasNoSalesOrderLine_Summary_ReportGridData As Boolean)

			Me.HasNoConsignmentClientIDFilter = HasNoConsignmentClientIDFilter
			Me.HasNoSalesOrderLine_Summary_ReportGridData = HasNoSalesOrderLine_Summary_ReportGridData
		End Sub
	End Structure

	Public Class Controller
		''' <summary>
		''' Every subscription is made in this constructor, so a second Controller for the same
		''' Configuration would attach each handler twice. Initialise creates only one.
		''' </summary>
		Public Sub New(config As Configuration)
			With config
				AddHandler .Fields.ExportSalesOrderLine_AssetSummaryButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_AssetSummaryButton_Click
				AddHandler .Fields.ExportSalesOrderLine_AssetBreakdownButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_AssetBreakdownButton_Click
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
				' Pressing Enter in any filter control runs the same handler as the filter button.
				AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterServiceTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterServiceTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.FilterServiceTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterServiceContractIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.FilterServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' The sales order selector reacts to text changes, while its separate button has
				' its own click handler.
				AddHandler .Fields.FilterSalesOrderIDFilterSelector.TextChanged, AddressOf .BusinessLogic.FilterSalesOrderIDFilterSelector_TextChanged
				AddHandler .Fields.FilterSalesOrderIDFilterSelector_Button.Click, AddressOf .BusinessLogic.FilterSalesOrderIDFilterSelector_Button_Click
				AddHandler .Fields.FilterSalesOrderIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' Each date picker gets a value-changed handler, a leave handler and the Enter-key
				' filter handler.
				AddHandler .Fields.CheckedInDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInDateFromFilterDatePicker_ValueChanged
				AddHandler .Fields.CheckedInDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInDateFromFilterDatePicker_Leave
				AddHandler .Fields.CheckedInDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.CheckedInDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInDateToFilterDatePicker_ValueChanged
				AddHandler .Fields.CheckedInDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInDateToFilterDatePicker_Leave
				AddHandler .Fields.CheckedInDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ActualDeliveryDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ActualDeliveryDateFromFilterDatePicker_ValueChanged
				AddHandler .Fields.ActualDeliveryDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.ActualDeliveryDateFromFilterDatePicker_Leave
				AddHandler .Fields.ActualDeliveryDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ActualDeliveryDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ActualDeliveryDateToFilterDatePicker_ValueChanged
				AddHandler .Fields.ActualDeliveryDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.ActualDeliveryDateToFilterDatePicker_Leave
				AddHandler .Fields.ActualDeliveryDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			End With
		End Sub
	End Class
End Namespace
