' Holds the asset selector dialog's state and builds its layers. Initialise creates Fields,
' DataBinder, BusinessLogic, Controller and View in that order. The order matters because the
' Controller constructor attaches BusinessLogic handlers to Fields controls, so both must already
' exist. ShowScreen clears old grid data and calls Refresh, which loads controls from the spawn
' parameters on first show and reloads the grid when needed. Errors in Initialise or Refresh set
' the abort flag and raise a critical screen error.
Imports RalnoRo

Namespace Asset.Selector
Public Class Configuration
	Inherits WinForms.Base.Configuration

	' Screen Layers
	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

	' Caching
	Public Property MainTab_IsInitialised As Boolean = False

	' Spawn Properties
	Public Property IsDisplayOnLoad As Boolean = False
	Public Property SpawnParameters As SpawnParameters

	''' <summary>
	''' Exposed as Object, so the SelectNextControl call in SelectFirstControl is late-bound.
	''' </summary>
	Friend ReadOnly Property Screen As Object
		Get
			Return MyBase.DialogForm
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
	Friend Shadows ReadOnly Property Fields As Fields
		Get
			Return MyBase.Fields
		End Get
	End Property
	Friend ReadOnly Property View As View
		Get
			Return _view
		End Get
	End Property

	Public Overrides Sub Initialise(spawnParameters As WinForms.Interfaces.ISpawnParameters)
		Me.SpawnParameters = spawnParameters
		' GET INPUT PARAMETERS (ASSIGN TO CONFIG PROPERTIES)
		MyBase.IsInitialised = False
		Me.MainTab_IsInitialised = False

		MyBase.ClearAbortAndClose()
		MyBase.DialogWidth = 920
		MyBase.DialogHeight = 476
		MyBase.ScreenName = "Asset.Selector"
		MyBase.ScreenTitle = "Select Asset"

		Try
			' Assign component layers
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			If _controller Is Nothing Then _controller = New Controller(Me)
			If _view Is Nothing Then _view = New View(Me)

		Catch ex As Common.Structures.ScreenDataException
			MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			MyBase.SetAbortAndClose(ex)

		Finally
			If MyBase.IsAbortAndClose Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
	End Sub

	Public Overrides Sub ApplyInitialPermissions()
		With Me.Fields
			' Main.Tab
			.SearchTextBox.ControlPermissions.ApplyPermissionType()
			.MainCancelButton.ControlPermissions.ApplyPermissionType()
			.MainClearButton.ControlPermissions.ApplyPermissionType()
		End With
	End Sub

	Public Overrides Sub ShowScreen()
		' ENSURE PREVIOUS GRID CACHE IS CLEARED
		Grid_DATA.CacheItem = Nothing
		Me.Fields.Grid.Clear()
		Refresh()
		MyBase.IsInitialised = True

		' assignments
		MyBase.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
	End Sub

	Public Overrides Sub Refresh()
		Try
			' IsContentShowing is set here, so the check before Refresh_Grid below passes on this
			' path.
			MyBase.IsContentShowing = True
			If Not MyBase.IsInitialised Then _dataBinder.RefreshControls()

			If Not Me.Fields.Grid.IsInitialised Then Me.Fields.Grid.Initialise()
			' The grid reloads on first show, when the grid is marked dirty, or when the cached
			' data is not valid.
			If Not MyBase.IsInitialised OrElse Me.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
				If MyBase.IsContentShowing Then _dataBinder.Refresh_Grid()
			End If

			Me.SelectInitialControl()

		Catch ex As Common.Structures.ScreenDataException
			MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			MyBase.SetAbortAndClose(ex)

		Finally
			If MyBase.IsAbortAndClose Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
	End Sub

	Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
		Return _view.CreateScreen()
	End Function

	Public Overrides Sub KeyDown(key As KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub

	Public Overrides Sub SelectInitialControl()
		Me.SelectFirstControl()
	End Sub

	Friend Sub SelectFirstControl()
		' Starting from the form itself and moving forward with wrap on, this selects the first
		' tab-stop control, including controls inside containers.
		Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

End Class
End Namespace
