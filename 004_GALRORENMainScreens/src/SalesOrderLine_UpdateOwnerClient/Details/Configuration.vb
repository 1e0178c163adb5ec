' Sets up and drives a WinForms screen that lists grid rows behind four filter combos and assigns
' a new owner client chosen in a combo. Configuration creates its collaborators once, each given
' the same Configuration. Controller then wires control events to BusinessLogic handlers.
' ShowScreen clears cached filter, combo and grid data, then calls Refresh while IsInitialised is
' still False. Refresh reloads controls and filters when needed, decides whether the content panel
' shows, refreshes the Main tab, and finally sets state and focus. Any exception sets
' abort-and-close and shows a critical error.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base

Namespace SalesOrderLine_UpdateOwnerClient.Details

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration


#Region "Declarations"

#Region "Private"

		''' <summary>
		''' Created only in Initialise and reused on later calls; every one holds a reference back
		''' to this Configuration.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

#End Region

#Region "Fields"

		''' <summary>
		''' Looked up on every access rather than cached. It is typed Object, so the members called
		''' on it in this class are resolved at run time.
		''' </summary>
		Friend ReadOnly Property Screen() As Object
			Get
				Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
			End Get
		End Property 'Screen

		Friend ReadOnly Property BusinessLogic() As BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property 'BusinessLogic

		Friend ReadOnly Property DataBinder() As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property 'DataBinder

		Friend ReadOnly Property Fields() As Fields
			Get
				' The backing field comes from the base class and is cast to this screen's own
				' Fields type.
				Return CType(_fields, Fields)
			End Get
		End Property 'Fields

		Friend ReadOnly Property IsCancelButtonActive() As Boolean
			Get
				' Matches by control name only, so whichever control on the content panel is named
				' "CancelButton" counts.
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property 'IsCancelButtonActive

		Friend ReadOnly Property CustomMethods() As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property 'CustomMethods


#End Region

#Region "Public Properties"

		''' <summary>
		''' Defaults to True, so valid filters show the content on the first Refresh without a
		''' Filter click.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = True
		Public Property SpawnParameters As SpawnParameters

		Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
#End Region

#Region "Initialise"

		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			' CType requires the caller to pass this screen's SpawnParameters type; any other
			' ISpawnParameters type raises InvalidCastException here.
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			' Reset so that the next Refresh reloads controls and filters unconditionally.
			IsInitialised = False

			ClearAbortAndClose()
			ScreenName = "SalesOrderLine_UpdateOwnerClient.Details"
			ScreenTitle = "Change Repat Owner (Decision In Progress)"

			' Test whether Access is Denied
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Repatriation Change Owner") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				' Runs before any collaborator is created, so after this Exit Sub the screen has
				' no Fields, DataBinder or View.
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Repatriation Change Owner"), "You do not have permission to access to this screen")
				Exit Sub
			End If

			Try

				' Order matters: Controller's constructor reads Fields and BusinessLogic to attach
				' handlers, so both must exist first. The Is Nothing guards stop a repeat
				' Initialise from attaching every handler a second time.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				' Initialise Custom Methods here
				_customMethods.Initialise()

				Fields.Tabs.SelectDefaultTab()

				_view.Initialise()

			Catch ex As ScreenDataException
				' ScreenDataException carries parameter text and a user-facing message, which are
				' passed through to the abort.
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally

				' Covers aborts raised by either catch block. The access-denied exit above happens
				' before the Try, so it never reaches this block.
				If IsAbortAndClose Then

					' We must always display a CRITICAL error message
					MainForm.ScreenCriticalError(Me)

				End If

			End Try

		End Sub 'Initialise

#End Region

#Region "Apply Initial Permissions"


		''' <summary>
		''' Applies permission types only to the controls listed; the grid and filter panel buttons
		''' are left as they are.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()

			With Fields

				.NewOwnerClientIDComboBox.ControlPermissions.ApplyPermissionType()
				.NewOwnerClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.Main_SelectAllButton.ControlPermissions.ApplyPermissionType()

				.MainTab.ControlPermissions.ApplyPermissionType()

				.MainSaveButton.ControlPermissions.ApplyPermissionType()

				.OwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.RepatAssetActionTextIDFilterComboBox.ControlPermissions.ApplyPermissionType()


			End With

		End Sub 'ApplyInitialPermissions

#End Region


#Region "Show Screen"

		Public Overrides Sub ShowScreen()

			' Suspends drawing of the screen for the duration
			Fields.Tabs.SuspendDrawing()

			' Suppress change events until initialisation is complete
			WFSV.IsSuppressEvents = True

			' Drops the cached selection for every filter combo, the new-owner combo and the grid
			' while events are suppressed. Without suppression, clearing them would fire their
			' change handlers.
			FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM = Nothing
			SCREENDATA.NewOwnerClientIDComboBox_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing

			Fields.Grid.Clear()

			WFSV.IsSuppressEvents = False
			' IsInitialised is still False here, so this Refresh reloads controls and filters
			' regardless of the dirty flag.
			Refresh()

			' Runs after Refresh has loaded the controls, so their initial values have data to
			' bind to.
			DataBinder.SetControlInitialValues()

			' Set last so that later Refresh calls reload only when the DataBinder is dirty or the
			' filters are invalid.
			IsInitialised = True

		End Sub 'ShowScreen

#End Region

#Region "Refresh"

		Public Overrides Sub Refresh()

			Try

				Fields.Tabs.SuspendDrawing()

				' This order is important, allow refresh only if data has been changed.
				If IsInitialised = False OrElse _dataBinder.IsDirty Then
					_dataBinder.RefreshControls()
				End If

				' Filters are also reloaded when FILTER_PANEL_DATA fails validation against the
				' current Fields. For example, when initialised, not dirty and valid, neither
				' reload runs.
				If IsInitialised = False OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
					_dataBinder.RefreshMainFilters()
				End If

				' Just in case the values have come back from the server differently
				' Check to see if the filter values are valid, if not hide the content panel
				If Not _dataBinder.Filters_IsValid Then

					' Filters are *not* valid
					IsContentShowing = False
					' Invalid filters hide the content whatever IsFilterButtonClicked holds.
					Fields.Tabs.SelectDefaultTab(False)

				Else

					' Filters *are* valid
					' Check if this is a redirect/second spawn call and a filter panel value has been passed in
					If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
						' On first load with a visible filter value passed in at spawn, the
						' content shows without a Filter click.
						IsFilterButtonClicked = True
					End If

					IsContentShowing = IsFilterButtonClicked

				End If

				SetContentPanelVisibility(IsContentShowing)

				' Only a tab named "Main" is handled; any other selection skips the grid refresh
				' and permission update.
				Select Case Fields.Tabs.SelectedTab

					Case "Main"

						' Refresh grid here only if content panel is shown, otherwise refresh will happen
						' when content panel shows and refresh is called again
						If IsContentShowing Then
							_businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
						End If

						' The grid refresh can set abort-and-close. Exiting here still runs the
						' Finally block, which shows the critical error, but skips the rest of the
						' refresh.
						If IsAbortAndClose Then
							Exit Sub
						End If

						_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

				End Select

				Dim filterPanel = ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL)
				filterPanel.ResetScrollbars()

				' Always call this last as it sets the focus
				_businessLogic.RefreshState()

				' Runs after RefreshState so the focus it sets is the one that stays.
				SelectInitialControl()

				' Update the Toolbar MenuItem Counts as necessary
				If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				' AutoCollapse
				' If the content is shown and auto collapse has been selected
				' collapse the expanded filter panel automatically
				If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					' Collapses only when the content is showing and the user setting asks for it;
					' every other case expands the panel.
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

				' The dirty flag is cleared so the failed data does not force a reload on the next
				' Refresh.
				If IsAbortAndClose AndAlso IsNotValidation Then

					DataBinder.IsDirty = False
					BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

					' We must always display a CRITICAL error message
					MainForm.ScreenCriticalError(Me)

				End If

			End Try

		End Sub 'Refresh

#End Region

#Region "Get Screen View"


		''' <summary>
		''' Builds the layout from the View created in Initialise, so it needs Initialise to have
		''' run first.
		''' </summary>
		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function 'GetScreenView

#End Region

#Region "Key Down"

		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

			_businessLogic.KeyDown(key)

		End Sub 'KeyDown

#End Region

#Region "Select Next"

		Public Overrides Sub SelectNext()

			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()

		End Sub 'SelectNext

#End Region

#Region "Select Previous"

		Public Overrides Sub SelectPrevious()

			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()

		End Sub 'SelectPrevious


#End Region


#Region "Select Initial Control"

		Public Overrides Sub SelectInitialControl()

			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstFilter()
			End If

		End Sub 'SelectInitialControl

#End Region


#Region "Helper Functions"

		''' <summary>
		''' Returns the next control that has TabStop set
		''' </summary>
		''' <param name="currentControl">the control to start from</param>
		''' <returns>the next control that meets the requirements</returns>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

			' Counts calls so the recursion stops. With the default limit of 50, the 51st call
			' returns Nothing, so at most 50 lookups are made. The function also returns Nothing
			' when the tab order runs out.
			currentIndex += 1

			If currentIndex > limit Then Return Nothing

			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then

				Return GetNextControl(nextControl, isForward, currentIndex, limit)

			Else

				Return nextControl

			End If

		End Function 'GetNextControl

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

			' With wrap set, moving forward from the last tab-stop control selects the first one.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

		End Sub 'SelectNextControl


		Friend Sub SelectFirstControl()

			' Starting from the panel itself selects its first tab-stop control, searching nested
			' children.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

			' A focused text box has its selection reset, using its own ResetSelection method.
			If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If

		End Sub 'SelectFirstControl

		Friend Sub SelectFirstFilter()

			' Starts from the collapse button inside the expanded filter panel, so focus lands on
			' the next tab-stop control after it, wrapping around if needed.
			CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

		End Sub 'SelectFirstFilter

		Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

			With Fields

				' Show or hide the Content Panel
				Dim contentPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				' If the content panel is not found, neither its visibility nor the collapse
				' button's permission changes.
				If contentPanel IsNot Nothing Then

					CType(contentPanel, Control).Visible = isVisible

					' Prevent the "Collapse Filters" button from being clicked when the Content Panel is hidden
					If isVisible Then
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
					End If

				End If

			End With

		End Sub 'SetContentPanelVisibility


#End Region

#End Region

	End Class 'Configuration

	''' <summary>
	''' Holds a single read-only flag about grid data, set only through the constructor.
	''' </summary>
	Public Structure State
		Public ReadOnly Property HasNoGridData() As Boolean

		Public Sub New(ByVal HasNoGridData As Boolean)
			' Assigns the auto-property's backing field, since the property is read-only and the
			' parameter shares its name.
			_HasNoGridData = HasNoGridData
		End Sub

	End Structure 'State

	''' <summary>
	''' Has no state of its own; its constructor attaches handlers once, and Configuration keeps the
	''' instance in _controller.
	''' </summary>
	Public Class Controller

#Region "Constructors"

		Public Sub New(ByVal config As Configuration)

			' Finally (after all the controls have been added)...
			' Add Event handlers to handle the Control.SomeEvent
			With config

				' Each handler is bound to the single BusinessLogic instance held by the
				' Configuration.
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


				AddHandler .Fields.Main_SelectAllButton.Click, AddressOf .BusinessLogic.Main_SelectAllButton_Click

				AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
				AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave

				AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
				AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				AddHandler .Fields.OwnerClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDFilterComboBox_SelectedValueChanged
				' Pressing Enter in any filter combo runs the same handler as the Filter button.
				AddHandler .Fields.OwnerClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.RepatAssetActionTextIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepatAssetActionTextIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.RepatAssetActionTextIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' The new-owner combo is the only non-filter combo wired for value changes.
				AddHandler .Fields.NewOwnerClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewOwnerClientIDComboBox_SelectedValueChanged

			End With
		End Sub 'New


#End Region

	End Class 'Controller

End Namespace
