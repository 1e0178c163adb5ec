' Runs a delivery pallet list screen. Initialise checks the user's permission, then creates the
' fields, custom methods, data binder, business logic, controller and view, each given this
' object. ShowScreen clears cached filter items and the grid with events suppressed, then calls
' Refresh and marks the screen initialised. Refresh decides from filter validity, spawn parameters
' and IsFilterButtonClicked whether the content panel shows, and reloads the grid only when it
' does. Any exception in Initialise or Refresh is passed to SetAbortAndClose and can end in
' MainForm.ScreenCriticalError.
Option Explicit On

Imports System.Linq
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.DataStructures.Tabs
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures
Imports WinForms = RalnoRo.WinForms
Imports CSItems = RalnoRo.WinForms.Controls.ContextSensitive

Namespace StockLocation_DeliveryPallet.List
	Public Class Configuration
		Inherits WinForms.Base.Configuration

#Region " Variables "

		Private _view As View 
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

#End Region


#Region " Properties "

#Region "IsFilterButtonClicked"

		''' <summary>
		''' Refresh copies this into IsContentShowing when the filters are valid, so content stays
		''' hidden until this is set or the spawn parameters carry a visible filter value.
		''' </summary>
		Public Property IsFilterButtonClicked As Boolean = False 
		
#End Region

#Region "SpawnParameters"

		Public Property SpawnParameters As SpawnParameters 
		
#End Region

#Region "CustomMethodResult"

		Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult 
		
#End Region

#Region "Screen"

		''' <summary>
		''' Declared without a type, so callers such as IsCancelButtonActive and GetNextControl use
		''' the returned content panel through late binding.
		''' </summary>
		Friend ReadOnly Property Screen
			Get
				Return ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL)
			End Get
		End Property

#End Region

#Region "BusinessLogic"

		Friend ReadOnly Property BusinessLogic As BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property

#End Region

#Region "DataBinder"

		Friend ReadOnly Property DataBinder As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

#End Region

#Region "Fields"

		Friend ReadOnly Property Fields As Fields
			Get
				Return DirectCast(_fields, Fields)
			End Get
		End Property

#End Region

#Region "IsCancelButtonActive"

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' True only when the focused control's name is exactly "CancelButton".
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

#End Region

#Region "CustomMethods"

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region

#End Region


#Region " General Methods "

		Public Overrides Sub Initialise(ByVal spawnParams As ISpawnParameters) 
			
			' DirectCast sits outside the Try, so spawn parameters of any other type throw
			' InvalidCastException straight to the caller.
			SpawnParameters = DirectCast(spawnParams, GALROREN.Main.Screens.StockLocation_DeliveryPallet.List.SpawnParameters)
			
			' Initialisation and abort state are reset before the permission check, so a denied
			' user leaves IsInitialised False.
			IsInitialised = False
			ClearAbortAndClose

			ScreenName = "StockLocation_DeliveryPallet.List"
			
			ScreenTitle = "Delivery Pallets" 
			
			If WFSV.CurrentUser.SecurityContext.GetPermissionType(ScreenTitle, False) = RalnoRo.WinForms.Security.PermissionType.Denied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", ScreenTitle), "You do not have permission to access to this screen","Initialise")
				Exit Sub
			End If
			
			Try
				' Each collaborator is created only when absent, so a repeated Initialise reuses
				' the existing instances.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
				
				_customMethods.Initialise
				Me.Fields.Tabs.SelectDefaultTab()
				_view.Initialise()
	
				
			Catch scdex As ScreenDataException
				SetAbortAndClose(scdex, scdex.Message, scdex.ParameterText, scdex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Finally also runs after success, but the critical error is raised only when a
				' catch set the abort flag.
				If IsAbortAndClose
					MainForm.ScreenCriticalError(Me)
				End If
			End Try


		End Sub

		Public Overrides Sub ApplyInitialPermissions() 
			
			With Me.Fields
				
				.GridTab.ControlPermissions.ApplyPermissionType
			
				.SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType
				.LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType
				.ParentStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType
				.StockLocationStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType
				
			End With
			
		End Sub
		
		Public Overrides Sub ShowScreen()
			
			Me.Fields.Tabs.SuspendDrawing

			' Events are suppressed while cached filter items and grid rows are cleared, then
			' restored before Refresh so its changes raise events normally.
			WFSV.IsSuppressEvents = True
			
			FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM = Nothing
			FILTER_PANEL_DATA.StockLocationStatusID_CACHEITEM = Nothing
			
			Grid_DATA.CacheItem = Nothing
			Me.Fields.Grid.Clear()

			WFSV.IsSuppressEvents = False
			
			Refresh
			
			Me.DataBinder.SetControlInitialValues

			IsInitialised = True
			
		End Sub
		
		Public Overrides Sub Refresh 
			
			Try
				
				Me.Fields.Tabs.SuspendDrawing
				
				' Not binds tighter than Or, so controls are rebound on the first refresh or
				' whenever the binder is dirty.
				If Not IsInitialised Or _dataBinder.IsDirty Then
					_dataBinder.RefreshControls
				End If

				If Not IsInitialised Or _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
					_dataBinder.RefreshMainFilters
				End If

				' On the first refresh without a spawn call value, IsInitialised is still False,
				' so the content panel is hidden and the default tab chosen even if the filters
				' are valid.
				If Not _dataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
					IsContentShowing = False
					Me.Fields.Tabs.SelectDefaultTab(false)
				Else					
					If SpawnParameters.HasVisibleFilterSpawnCallValue Then 
						IsFilterButtonClicked = True
					End If				 
					' With valid filters, content shows only when the filter button was clicked,
					' e.g. a visible filter spawn value sets the flag and the grid appears at
					' once.
					IsContentShowing = IsFilterButtonClicked
				End If
				SetContentPanelVisibility(IsContentShowing)

				Select Case Me.Fields.Tabs.SelectedTab
				
					Case "Grid"
						
						If IsContentShowing Then
							' The grid is queried only when content is visible, which avoids
							' loading data behind a hidden panel.
							_businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						End If
						
						' Leaving here still runs Finally, which resumes drawing and reports the
						' error.
						If IsAbortAndClose Then Exit Sub 
						
				End Select					
				
				Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
				ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
				SelectInitialControl()
				If APSV.IsRefreshMenuCount	
					MainForm.RefreshMenuItems()
				End If
				
				' The filter panel collapses only when content is showing and auto-collapse is on;
				' in every other case it is expanded.
				If isContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
					WinForms.Base.App.MainForm.CollapseFilterPanel(isContentShowing)
				Else
					WinForms.Base.App.MainForm.ExpandFilterPanel(isContentShowing)
				End If
				
			Catch scdex As ScreenDataException
				SetAbortAndClose(scdex, scdex.Message, scdex.ParameterText, scdex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				Me.Fields.Tabs.ResumeDrawing
				' Unlike Initialise, a critical error here also needs IsNotValidation.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
			
		End Sub

		Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function
		
		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs) 
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectNext()
			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
				Me.Fields.Tabs.SelectNext()
			End If
		End Sub
		
		Public Overrides Sub SelectPrevious()
			If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
				Me.Fields.Tabs.SelectPrevious()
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
		''' Walks the tab order recursively, skipping controls whose TabStop is False; currentIndex
		''' counts steps from 1 and, at the default limit of 50, the 51st step returns Nothing, so a
		''' panel with no tab stops cannot recurse forever.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then Return Nothing

			' Nothing returned here ends the walk, since the check below passes Nothing straight
			' through.
			Dim ctl = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

			If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
				Return GetNextControl(ctl, isForward, currentIndex, limit)
			End If
			
			Return ctl
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Wraps around and searches nested containers, stopping only on tab-stop controls.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstFilter()
			Dim filterPanel As Control = CType(ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control)
			' Starting from the collapse button selects the first tab-stop control after it in the
			' expanded filter panel, wrapping if needed.
			filterPanel.SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
		End Sub

		Friend Sub SetContentPanelVisibility(isVisible As Boolean)
			With Me.Fields
				' If the content layout panel is not found, neither its visibility nor the
				' collapse button permission changes.
				Dim layoutPanel = WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)
				If layoutPanel IsNot Nothing Then
					DirectCast(layoutPanel, Control).Visible = isVisible
					If isVisible Then
						' The collapse button's modal permission follows content visibility: full
						' access when content shows, denied when it is hidden.
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
					Else
						.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
					End If
				End If
			End With
		End Sub
		
#End Region

	End Class
End Namespace
