' Owns the notes editor screen: it builds the Fields, DataBinder, BusinessLogic, Controller and
' View objects, each given this instance, and exposes them to one another. Initialise must run
' before ShowScreen, because ShowScreen and Refresh use the objects Initialise creates. ShowScreen
' drops the cached record and calls Refresh, so the DataBinder reloads the record from the data
' layer. Errors in Initialise and Refresh are recorded with SetAbortAndClose and lead to the
' critical-error screen. Key presses and the tab-order helpers work against the dialog form
' returned by Screen.
Imports RalnoRo
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace AssetServiceItem_Notes.Editor
	Public Class Configuration
		Inherits WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Private _SpawnParameters As SpawnParameters

		Public Property SpawnParameters As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set(value As SpawnParameters)
				_SpawnParameters = value
			End Set
		End Property

		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False

		Friend ReadOnly Property Screen
			Get
				Return Me.DialogForm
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

		''' <summary>
		''' Shadows the base Fields so callers get this screen's typed Fields. It returns the
		''' inherited _fields that Initialise fills.
		''' </summary>
		Friend Shadows ReadOnly Property Fields As Fields
			Get
				Return _fields
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' CancelButton is the Name that Fields gives to MainCancelButton, so this is True
				' exactly when the close button has focus.
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Public Overrides Sub Initialise(spawnParameters As WinForms.Interfaces.ISpawnParameters)

			'Tell the world that this is the Screen being Spawned
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

			Me.IsInitialised = False
			Me.ClearAbortAndClose()

			Me.DialogWidth = 620
			Me.DialogHeight = 342

			Me.ScreenName = "AssetServiceItem_Notes.Editor"
			Me.ScreenTitle = "Processing Notes"

			' The Assets permission check runs before any object is built, so a denied user never
			' gets Fields or a View.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Assets", False) = WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied($"User has Access Denied permission for {"Assets"} Security Group", "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If

			' Creation order matters. Controller wires the close button's Click to
			' BusinessLogic.CancelButton_Click, so Fields and BusinessLogic must exist before it.
			' Each object is built only if missing, so calling Initialise again keeps the existing
			' instances.
			Try
				If _fields Is Nothing Then
					_fields = New Fields(Me)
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
			Catch de As Common.Structures.ScreenDataException
				Me.SetAbortAndClose(de, de.Message, de.ParameterText, de.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetServiceItem_Notes\AssetServiceItem_Notes.Editor\Configuration.vb", "Initialise")
			Catch ex As Exception
				Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetServiceItem_Notes\AssetServiceItem_Notes.Editor\Configuration.vb", "Initialise")
			Finally
				If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields
				.NotesTextBox.ControlPermissions.ApplyPermissionType()
				.NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
			End With
		End Sub


		Public Overrides Sub ShowScreen()
			WFSV.IsSuppressEvents = True
			' With the cache item cleared, SCREENDATA.IsValid returns False, so the Refresh below
			' reloads the record through RefreshControls.
			SCREENDATA.CacheItem = Nothing 'Force a Cold Reload of the Cache Items
			WFSV.IsSuppressEvents = False
			Refresh()
			DataBinder.SetControlInitialValues()
			' IsInitialised becomes True only after the first refresh. This lets RefreshControls
			' clear the fields and read the spawn ID on that first pass.
			Me.IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Controls reload when the screen is not yet initialised, when the binder is
				' dirty, or when the cached record is missing or expired. IsValid also discards an
				' expired cache item as a side effect.
				If Me.IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse SCREENDATA.IsValid = False Then
					_dataBinder.RefreshControls()
				End If
				Me.IsContentShowing = True
				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
				SelectInitialControl()
				If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
			Catch se As Common.Structures.ScreenDataException
				Me.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetServiceItem_Notes\AssetServiceItem_Notes.Editor\Configuration.vb", "Refresh")
			Catch ex As Exception
				Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetServiceItem_Notes\AssetServiceItem_Notes.Editor\Configuration.vb", "Refresh")
			Finally
				' Unlike Initialise, this raises the critical-error screen only when
				' IsNotValidation is also true.
				If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub


		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			End If
		End Sub

		''' <summary>
		''' Walks the tab order from currentControl, recursing past controls whose TabStop is off.
		''' Each call adds one to currentIndex, so with the default limit of 50 the 51st call
		''' returns Nothing. A Nothing from the form also ends the walk.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then Return Nothing
			currentControl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If currentControl IsNot Nothing AndAlso Not currentControl.TabStop Then
				Return GetNextControl(currentControl, isForward, currentIndex, limit)
			End If
			Return currentControl
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Wraps around the form and includes nested containers, stopping only on tab-stop
			' controls.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

	End Class
End Namespace
