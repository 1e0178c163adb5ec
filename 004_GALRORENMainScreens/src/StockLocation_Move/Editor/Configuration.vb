' Sets up and runs the dialog for moving a stock item. Initialise checks the user's permission for
' the "Stock Location Move" group, then builds the fields, custom methods, data binder, business
' logic, controller and view, handing each this configuration so they can reach one another
' through its properties. ShowScreen clears the cached screen data and calls Refresh before
' setting IsInitialised, so the first Refresh takes the first-load path. Refresh reloads controls
' when needed, runs the post-initialise custom checks once, then reapplies permissions and state
' and sets focus. Failures go through SetAbortAndClose and are reported to the main form as
' critical screen errors.
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Panels
Namespace StockLocation_Move.Editor
Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

		Public Property SpawnParameters As SpawnParameters

		Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False
		''' <summary>
		''' Returns the base class's dialog form, which is used for focus, active-control and
		''' tab-order queries.
		''' </summary>
		Friend ReadOnly Property Screen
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
				Return _fields
			End Get
		End Property
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' Compares only the focused control's name, so any control named "CancelButton"
				' counts.
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property
		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property
		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
			' Resetting the flag makes the next Refresh clear the controls and run PostInitialise
			' again.
			IsInitialised = False
			ClearAbortAndClose()

			DialogWidth = 470
			DialogHeight = 371

			ScreenName = "StockLocation_Move.Editor"
			ScreenTitle = "Move Stock Item"

			' A denied user gets the access-denied message, and no screen components are built.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Stock Location Move") = RalnoRo.WinForms.Security.PermissionType.Denied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stock Location Move"), "You do not have permission to access to this screen")
				Exit Sub
			End If

			Try
				' Each component is created only when its field is still Nothing, so a repeated
				' Initialise keeps the existing instances.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				' The controller's constructor attaches Fields events to BusinessLogic handlers,
				' so both must exist before it is created.
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
				_customMethods.Initialise()
			Catch ex As GALROREN.Common.Structures.ScreenDataException
				SetAbortAndClose(ex)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Any exception caught above sets the abort flag, and the main form is then told
				' of the critical error.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.ParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.ParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.StockLocationTypeNameTextBox.ControlPermissions.ApplyPermissionType()
				.StockLocationTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.CurrentHandlingUnitStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.CurrentHandlingUnitStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.CurrentLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.CurrentLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.CurrentStockLocationStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.CurrentStockLocationStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub
		Public Overrides Sub ShowScreen()
			' Events are suppressed around clearing the cache so that handlers checking
			' IsSuppressEvents ignore the change.
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			WFSV.IsSuppressEvents = False

			Refresh()

			' Pressing Enter on the dialog clicks the save button.
			Screen.AcceptButton = Fields.MainSaveButton.ButtonControl

			DataBinder.SetControlInitialValues()


			IsInitialised = True
		End Sub
		Public Overrides Sub Refresh()
				Try
					' Controls reload on first load, when the binder has unsaved changes, or when
					' the cached screen data is not valid; otherwise the displayed values stay as
					' they are.
					If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
						_dataBinder.RefreshControls()
					End If

					IsContentShowing = True

					If Not IsInitialised Then
						' Runs only on first load. A validation message is shown and the screen
						' closes, while any other message becomes a ScreenDataException that the
						' Catch below turns into an abort.
						CustomMethodResult = _customMethods.PostInitialise()
						If CustomMethodResult.HasMessage Then
							If CustomMethodResult.IsValidation Then
								MessageBoxHelper.ShowOK(CustomMethodResult.Message)
								ValidateAndClose()
								Exit Sub
							Else
								Throw New Common.Structures.ScreenDataException(CustomMethodResult)
							End If
						End If
					End If

					_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Screen)
					_businessLogic.RefreshState()

					SelectInitialControl()
					If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				Catch ex As GALROREN.Common.Structures.ScreenDataException
					SetAbortAndClose(ex)
				Catch ex As Exception
					SetAbortAndClose(ex)
				Finally
					' An abort caused by validation is not reported as a critical error.
					If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
				End Try
		End Sub
		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen
		End Function
		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub
		''' <summary>
		''' Walks the tab order recursively, skipping controls whose TabStop is False. It returns
		''' Nothing at the end of the order, or after limit lookups: with the default 50, the 51st
		''' nested call returns Nothing, which stops endless cycles.
		''' </summary>
		Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Int32 = 0, Optional limit As Int32 = 50) As System.Windows.Forms.Control
			currentIndex += 1
			If currentIndex > limit Then Return Nothing
			Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
				Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
			End If

			Return nextControl
		End Function
		Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
			' Wraps around and skips non-tab-stop controls, so unlike GetNextControl it always
			' ends on a selectable control when one exists.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub
		Friend Sub SelectFirstControl()
			' Starting from the form itself selects its first tab stop, and a NonMaskedTextBox
			' landed on has its text selection reset.
			Screen.SelectNextControl(Screen, True, True, True, True)
			If TypeOf Screen.ActiveControl Is TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub
	End Class
End Namespace
