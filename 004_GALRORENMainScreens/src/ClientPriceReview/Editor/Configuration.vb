' Runs the client price review editor dialog. Initialise checks the "Client Price Review"
' permission, then creates Fields, DataBinder, BusinessLogic, Controller and View against this
' object, each only once. Controller must come after Fields and BusinessLogic because it reads
' both to attach handlers. ShowScreen clears SCREENDATA, calls Refresh while IsInitialised is
' still False so the DataBinder does a first load, records initial values, and only then sets
' IsInitialised. Failures in Initialise and Refresh go to SetAbortAndClose and can be raised
' through MainForm.ScreenCriticalError.
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security

Namespace ClientPriceReview.Editor

	Public Class Configuration
		Inherits Base.Configuration

#Region "Declarations"
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Public Property SpawnParameters As SpawnParameters
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False
#End Region

		''' <summary>
		''' DialogForm is returned as Object, so ActiveControl, GetNextControl and SelectNextControl
		''' called through Screen are resolved at run time.
		''' </summary>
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
				Return CType(_fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' True only when the focused control's Name is exactly "CancelButton".
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

			' Cleared here so the next Refresh makes RefreshControls treat the screen as a first
			' load, blanking and defaulting every control.
			IsInitialised = False

			ClearAbortAndClose()

			DialogWidth = 420
			DialogHeight = 459

			ScreenName = "ClientPriceReview.Editor"
			ScreenTitle = "Price Review"

			' The permission is checked before any part is built, so on AccessDenied no fields,
			' handlers or layout exist.
			If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Price Review") = PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Price Review"))
				Return
			End If

			Try

				' initialize the fields
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If

				' initialize the screen data binder
				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If

				' initialize the business layer
				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If

				' initialize the event listener
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If

				' initialize the layout
				If _view Is Nothing Then
					_view = New View(Me)
				End If

			Catch ex As ScreenDataException
				SetAbortAndClose(ex)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Any caught exception has already set the abort flag, so it is always reported
				' here as a critical error.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			Dim F = Fields
			F.ClientIDComboBox.ControlPermissions.ApplyPermissionType()
			F.ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			F.NextPriceReviewDueDateDatePicker.ControlPermissions.ApplyPermissionType()
			F.NextPriceReviewDueDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
			F.NotesTextBox.ControlPermissions.ApplyPermissionType()
			F.NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
			F.PriceReviewCompletedByUIDComboBox.ControlPermissions.ApplyPermissionType()
			F.PriceReviewCompletedByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			F.PriceReviewDateDatePicker.ControlPermissions.ApplyPermissionType()
			F.PriceReviewDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
			F.MainSaveButton.ControlPermissions.ApplyPermissionType()
			F.MainDeleteButton.ControlPermissions.ApplyPermissionType()
		End Sub

		Public Overrides Sub ShowScreen()

			' The cached record and lookup lists are cleared with events suppressed so no change
			' handler runs while SCREENDATA is emptied.
			Settings.WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
			SCREENDATA.PriceReviewCompletedByUIDComboBox_CACHEITEM = Nothing
			Settings.WFSV.IsSuppressEvents = False

			Refresh()

			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

			' Runs after Refresh so the stored initial values are the loaded or defaulted ones,
			' and before IsInitialised becomes True.
			DataBinder.SetControlInitialValues()

			IsInitialised = True

		End Sub

		Public Overrides Sub Refresh()

			Try

				' Controls are reloaded only on first load, after unsaved changes, or when
				' SCREENDATA is not valid; otherwise the current values stay.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()

				IsContentShowing = True

				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

				_businessLogic.RefreshState()

				SelectInitialControl()

				If Helpers.APSV.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If

			Catch ex As ScreenDataException
				SetAbortAndClose(ex)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Unlike Initialise, a critical error is raised here only when IsNotValidation
				' also holds.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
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
		''' Follows tab order recursively, skipping controls whose TabStop is False, and counts each
		''' hop in currentIndex. For example, a control followed by two non-tab-stop labels and then
		''' a text box gives calls with index 1, 2 and 3 and returns the text box. After more than
		''' limit hops (50 by default) it returns Nothing.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			End If

			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, isForward, currentIndex, limit)
			End If

			Return nextControl

		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself with wrap on selects the first tab stop. If that
			' control is a NonMaskedTextBox, its selection is then reset.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If

		End Sub

		Public Sub New()

		End Sub

	End Class

End Namespace
