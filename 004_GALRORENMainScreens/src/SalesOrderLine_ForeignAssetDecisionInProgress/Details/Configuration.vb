' Sets up and refreshes the Foreign Assets (Decision) screen, which has filter combo boxes, a grid
' and Main-tab combo boxes. Initialise checks the user's Foreign Asset Handling permission, then
' builds the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View helpers, each
' given this instance. ShowScreen clears the cached lookup data and the grid, then calls Refresh.
' Refresh reloads controls and filters as needed, decides whether the content panel shows, and
' refreshes the Main tab grid and its permissions. Errors in Initialise and Refresh go through
' SetAbortAndClose and are reported to the main form as critical.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods
		''' <summary>
		''' Starts True, so once the filters are valid Refresh shows the content panel without
		''' waiting for a click.
		''' </summary>
		Private _IsFilterButtonClicked As Boolean = True
		Private _SpawnParameters As SpawnParameters
		Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

#End Region

#Region "Properties"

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

		Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
			Get
				Return _CustomMethodResult
			End Get
			Set(value As GALROREN.Common.Structures.ICustomMethodResult)
				_CustomMethodResult = value
			End Set
		End Property

		''' <summary>
		''' The content panel is looked up by id on every read; focus navigation and
		''' IsCancelButtonActive work within it.
		''' </summary>
		Friend ReadOnly Property Screen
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
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Initialises this instance.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			' Clearing IsInitialised makes the next Refresh reload controls and filters whatever
			' the dirty or valid state; ShowScreen sets it back to True at the end.
			IsInitialised = False
			ClearAbortAndClose()
			ScreenName = "SalesOrderLine_ForeignAssetDecisionInProgress.Details"
			ScreenTitle = "Foreign Assets (Decision)"
			' The permission check comes before any helper is built, so for a denied user the
			' helpers stay unbuilt and the method returns after AccessDenied.
			If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Foreign Asset Handling", False) = Global.RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied("User has Access Denied permission for Foreign Asset Handling Security Group", "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If
			Try
				' Each helper is built only if absent, so a repeated Initialise reuses the same
				' instances and the Controller does not attach its handlers a second time.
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
				' Controller must come after Fields and BusinessLogic because its constructor
				' reads both to attach handlers.
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If
				If _view Is Nothing Then
					_view = New View(Me)
				End If
				_customMethods.Initialise()
				Fields.Tabs.SelectDefaultTab(True)
				_view.Initialise()
			Catch e As Common.Structures.ScreenDataException
				' A ScreenDataException passes on its parameter text and user message; any other
				' exception is passed with only the exception itself.
				SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\Configuration.vb", "Initialise")
			Catch ex As Exception
				SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\Configuration.vb", "Initialise")
			Finally
				' Runs after either catch or a clean finish; only when the abort flag is set is
				' the main form told of a critical error.
				If IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		''' <summary>
		''' Applies the initial permissions.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			' Applies the configured permission type to each listed control; controls not named
			' here, such as MainCancelButton and the filter panel buttons, are not touched by this
			' method.
			With Fields
				.ClientNameTextBox.ControlPermissions.ApplyPermissionType()
				.ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ForeignAssetDecisionIDComboBox.ControlPermissions.ApplyPermissionType()
				.ForeignAssetDecisionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.ServiceContractIDComboBox.ControlPermissions.ApplyPermissionType()
				.ServiceContractIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.SuggestedOwnerClientIDComboBox.ControlPermissions.ApplyPermissionType()
				.SuggestedOwnerClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.ViewSalesOrderLine_ForeignAssetDecisionReviewButton.ControlPermissions.ApplyPermissionType()
				.Main_ApplyAllButton.ControlPermissions.ApplyPermissionType()
				.MainTab.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.ForeignAssetActionTextIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.CompositeBadgeLabelClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' Shows the screen.
		''' </summary>
		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()
			' IsSuppressEvents is raised only around the cache and grid reset and lowered before
			' Refresh, so Refresh and SetControlInitialValues run with it off.
			Settings.WFSV.IsSuppressEvents = True
			' Every cached item is set to Nothing so nothing from an earlier showing stays cached
			' when Refresh runs.
			SCREENDATA.CacheItem = Nothing
			FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.CompositeBadgeLabelClientID_CACHEITEM = Nothing
			SCREENDATA.ForeignAssetDecisionIDComboBox_CACHEITEM = Nothing
			SCREENDATA.ServiceContractIDComboBox_CACHEITEM = Nothing
			SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM = Nothing
			Grid_DATA.CacheItem = Nothing
			Grid_DATA.ServiceContractID_CACHEITEM = Nothing
			Fields.Grid.Clear()
			Settings.WFSV.IsSuppressEvents = False
			' When Initialise has cleared IsInitialised, this Refresh always calls RefreshControls
			' and RefreshMainFilters.
			Refresh()
			' Initial values are set after Refresh and before IsInitialised becomes True, so later
			' Refresh calls reload only when the binder is dirty or the data is invalid.
			DataBinder.SetControlInitialValues()
			IsInitialised = True
		End Sub

		''' <summary>
		''' Refreshes this instance.
		''' </summary>
		Public Overrides Sub Refresh()
			Try
				Me.Fields.Tabs.SuspendDrawing()
				' Controls reload on the first pass, when the binder is dirty, or when SCREENDATA
				' fails validation; the filters below follow the same rule with FILTER_PANEL_DATA
				' checked against Fields.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
					_dataBinder.RefreshControls()
				End If
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
					_dataBinder.RefreshMainFilters()
				End If
				' Invalid filters hide the content and return the tabs to the default; otherwise
				' visibility follows IsFilterButtonClicked.
				If Not _dataBinder.Filters_IsValid() Then
					IsContentShowing = False
					Me.Fields.Tabs.SelectDefaultTab(False)
				Else
					' Example: on the first Refresh after Initialise, IsInitialised is False, so a
					' True HasVisibleFilterSpawnCallValue shows the content at once.
					If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
						IsFilterButtonClicked = True
					End If
					IsContentShowing = IsFilterButtonClicked
				End If
				SetContentPanelVisibility(IsContentShowing)
				' Only the Main tab has work here; for any other tab the grid and permission
				' refresh are skipped.
				Select Case Me.Fields.Tabs.SelectedTab
					Case "Main"
						' The grid loads only while content is visible, but Main permissions
						' refresh either way.
						If IsContentShowing Then
							_businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
						End If
						' If the grid refresh aborted, the rest of Refresh is skipped; the Finally
						' block still runs and reports the error.
						If IsAbortAndClose Then
							Exit Sub
						End If
						_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
				End Select
				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
				ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
				_businessLogic.RefreshState()
				SelectInitialControl()
				If APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
				' The filter panel collapses only when content shows and the user setting asks for
				' it; otherwise it is expanded.
				If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
					App.MainForm.CollapseFilterPanel(IsContentShowing)
				Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)
				End If
				Me.Fields.Tabs.ResumeDrawing()
			Catch e As Common.Structures.ScreenDataException
				SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\Configuration.vb", "Refresh")
			Catch ex As Exception
				SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ForeignAssetDecisionInProgress\SalesOrderLine_ForeignAssetDecisionInProgress.Details\Configuration.vb", "Refresh")
			Finally
				' On an abort outside validation the dirty flag is cleared and Main permissions
				' reapplied before the critical error is reported.
				If IsAbortAndClose AndAlso IsNotValidation Then
					DataBinder.IsDirty = False
					BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
					My.Forms.MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		''' <summary>
		''' Gets the screen view.
		''' </summary>
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		''' <summary>
		''' Selects the next control in the current Tab page
		''' or moves the focus to the next/previous Tab 
		''' </summary>
		Public Overrides Sub SelectNext()
			' Fields is built only in Initialise, so focus moves asked for before that, or after
			' the access check stopped it, do nothing.
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
				Fields.Tabs.SelectNext()
			End If
		End Sub

		''' <summary>
		''' Selects the previous.
		''' </summary>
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

		''' <summary>
		''' Gets the next control.
		''' </summary>
		''' <param name="currentControl">The current control.</param>
		''' <param name="isForward">if set to <c>true</c> [is forward].</param>
		''' <param name="currentIndex">Index of the current.</param>
		''' <param name="limit">The limit.</param>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
			' currentIndex is counted up before the check, so with the defaults of 0 and 50 at
			' most 50 lookups are made; the call that would make a 51st returns Nothing.
			currentIndex += 1
			If currentIndex > limit Then Return Nothing
			' Nothing here means no further control in that direction, which ends the search.
			Dim resultControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If resultControl IsNot Nothing AndAlso Not resultControl.TabStop Then
				' Skipping over controls that are not tab stops continues in the same direction as
				' isForward.
				Return Me.GetNextControl(resultControl, isForward, currentIndex, limit)
			Else
				Return resultControl
			End If
		End Function

		''' <summary>
		''' Selects the next control.
		''' </summary>
		''' <param name="currentControl">The current control.</param>
		''' <param name="isForward">if set to <c>true</c> [is forward].</param>
		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Unlike GetNextControl, this moves focus itself and wraps at the ends, keeping to tab
			' stops in nested containers.
			Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		''' <summary>
		''' Selects the first control.
		''' </summary>
		Friend Sub SelectFirstControl()
			' Passing the panel itself as the start selects its first tab stop; a NonMaskedTextBox
			' that takes focus has its selection reset.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub

		''' <summary>
		''' Selects the first filter.
		''' </summary>
		Friend Sub SelectFirstFilter()
			' Searching forward from the collapse button selects the next tab stop after it in the
			' expanded filter panel, wrapping if none follows.
			ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Fields
				' If the main form's screen dock has no content panel, neither visibility nor the
				' collapse button permission changes.
				Dim layoutPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
				If layoutPanel IsNot Nothing Then
					CType(layoutPanel, Control).Visible = isVisible
					' The collapse button is editable only while content shows and access-denied
					' otherwise.
					If isVisible Then
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
					End If
				End If
			End With
		End Sub

#End Region

	End Class
End Namespace
