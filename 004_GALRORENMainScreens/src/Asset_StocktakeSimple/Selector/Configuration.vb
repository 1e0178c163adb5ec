Namespace Asset_StocktakeSimple.Selector
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Public Property MainTab_IsInitialised As Boolean = Nothing
		Public Property IsDisplayOnLoad As Boolean = False
		Public Property SpawnParameters As SpawnParameters
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Friend ReadOnly Property Screen As Object
			Get
				Return DialogForm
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
				Return CType(MyBase.Fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property View As View
			Get
				Return _view
			End Get
		End Property

		''' <summary>
		''' Initialise the configuration for the screen.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			' The cast requires this screen's own SpawnParameters. It runs outside the Try, so a
			' wrong type throws to the caller.
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			' Resetting the flags makes the next Refresh reload the controls from the spawn
			' parameters.
			IsInitialised = False
			MainTab_IsInitialised = False
			ClearAbortAndClose()
			DialogWidth = 920
			DialogHeight = 476
			ScreenName = "Asset_StocktakeSimple.Selector"
			ScreenTitle = "Select Asset to Stocktake"

			Try
				' Fields and BusinessLogic must exist before Controller, whose constructor wires
				' their events. The null checks keep handlers from being added twice when this
				' instance is reused.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' Sets the initial permissions of controls based on their assigned
		''' permission type before the application of any rule based permissions.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.SearchTextBox.ControlPermissions.ApplyPermissionType()
				.MainCancelButton.ControlPermissions.ApplyPermissionType()
				.MainClearButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			' Clearing the cache and grid keeps results from an earlier use from showing before
			' the new query.
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()
			Refresh()
			' This is set only after Refresh, so Refresh_Grid still treats that pass as the first
			' load and preselects the spawned asset.
			IsInitialised = True
			' Esc now clicks the cancel button.
			DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
		End Sub

		''' <summary>
		''' Refresh the screen objects and associated cache objects
		''' when the screen content has already been shown.
		'''</summary>		  
		Public Overrides Sub Refresh()
			Try
				IsContentShowing = True
				If Not IsInitialised Then
					_dataBinder.RefreshControls()
				End If
				If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()
				' The grid reloads on first show, when it is marked dirty, or when its cached data
				' is no longer valid.
				If Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
					If IsContentShowing Then _dataBinder.Refresh_Grid()
				End If
				SelectInitialControl()

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' Return the screen view for this configuration
		''' </summary>
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		''' <summary>
		''' Keydown event of the screen to handle shortcut keys for this screen.
		''' </summary>
		''' <param name="key">KeyEventArgs includes the KeyData for the key pressed.</param>
		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()
			SelectFirstControl()
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself with wrap on moves focus to the first tab stop.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

	End Class
End Namespace
