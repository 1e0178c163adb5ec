' Sets up and runs an editor dialog whose helper objects (fields, custom methods, data binder,
' business logic, controller and view) each receive this configuration and share its state.
' Initialise checks the user's permission, fixes the dialog size and title, and creates those
' helpers. ShowScreen clears cached screen data and calls Refresh, which reloads controls when
' needed, reapplies permissions, runs the custom post-refresh hook and business-logic state, then
' focuses a control. Exceptions in Initialise, Refresh and ScreenClosed become an abort-and-close
' state reported to the main form.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.Constants.DataStateConstants
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Controls
Imports GALROREN.Main.Screens.AssetServiceItem.Editor.DataBinder
Imports Telerik.WinControls.Data

Namespace AssetServiceItem.Editor

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		''' <summary>
		''' Created in Initialise only when still Nothing, so they stay the same objects if
		''' Initialise runs again.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

		Private _SpawnParameters As SpawnParameters

		''' <summary>
		''' Holds the result of the latest custom hook call (PostRefresh or ScreenClosed) so its
		''' message or error flag can be checked.
		''' </summary>
		Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

		Public Sub New()
			MyBase.New()
		End Sub

#Region " Properties "

#Region " Public Properties "

		Public Property SpawnParameters As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set(value As SpawnParameters)
				_SpawnParameters = value
			End Set
		End Property

#End Region

#Region " Friend Properties "

		Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
			Get
				Return _CustomMethodResult
			End Get
			Set(value As GALROREN.Common.Structures.ICustomMethodResult)
				_CustomMethodResult = value
			End Set
		End Property

		''' <summary>
		''' Typed as Object, so calls made through Screen such as ActiveControl and GetNextControl
		''' are late-bound at run time.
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
				Return DirectCast(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' Compares by control name, so renaming the cancel button changes this result.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		''' <summary>
		''' Defaults say the dialog closes after a save and the fields are not reset.
		''' </summary>
		Friend Property IsCloseOnSave As Boolean = True

		Friend Property IsResetOnSave As Boolean = False

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region

#End Region

		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

			' DirectCast needs the concrete SpawnParameters type, and it runs before the Try
			' below.
			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

			' Flags are reset first so an earlier run's abort state or initialised state does not
			' carry over.
			IsInitialised = False
			ClearAbortAndClose()

			DialogWidth = 620
			DialogHeight = 661
			ScreenName = "AssetServiceItem.Editor"
			ScreenTitle = "Asset Processing Step"

			' Check Permissions
			If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Processing", False) = PermissionType.AccessDenied Then
				' Returning here leaves every helper uncreated.
				Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Processing"), "You do not have permission to access to this screen")
				Return
			End If

			Try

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

				' Runs only after all helpers exist, since they were all built from this
				' configuration.
				_customMethods.Initialise()

			Catch ex As ScreenDataException

				Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				Me.SetAbortAndClose(ex)

			Finally

				' Because the abort flag was cleared at the start, only a failure from this run is
				' reported.
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If

			End Try

		End Sub

		Public Overrides Sub ApplyInitialPermissions()

			With Fields
				.AssetServiceItemStatusNameTextBox.ControlPermissions.ApplyPermissionType()
				.AssetServiceItemStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.CannibalisePartsYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.CannibalisePartsYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.CompositeFailureCodeTextBox.ControlPermissions.ApplyPermissionType()
				.CompositeFailureCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
				.NotesTextBox.ControlPermissions.ApplyPermissionType()
				.NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
				.PostTestResultTextTextBox.ControlPermissions.ApplyPermissionType()
				.PostTestResultTextTextBox_Label.ControlPermissions.ApplyPermissionType()
				.PreTestResultTextTextBox.ControlPermissions.ApplyPermissionType()
				.PreTestResultTextTextBox_Label.ControlPermissions.ApplyPermissionType()
				.RepairSuccessYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.RepairSuccessYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.ServiceItemFullNameTextBox.ControlPermissions.ApplyPermissionType()
				.ServiceItemFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.SIMIMEINoTextBox.ControlPermissions.ApplyPermissionType()
				.SIMIMEINoTextBox_Label.ControlPermissions.ApplyPermissionType()
				.SoftwareCodeTextBox.ControlPermissions.ApplyPermissionType()
				.SoftwareCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
				.Main_EditAssetServiceItem_PrevButton.ControlPermissions.ApplyPermissionType()
				.Main_EditAssetServiceItem_NextButton.ControlPermissions.ApplyPermissionType()
				.Main_ShowFailureCategoryButton.ControlPermissions.ApplyPermissionType()
				.Main_EditAssetServiceItem_FileButton.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With


		End Sub

		Public Overrides Sub ShowScreen()

			' Events are suppressed so clearing the cached combo items does not fire change
			' handlers.
			WFSV.IsSuppressEvents = True

			SCREENDATA.CacheItem = Nothing
			SCREENDATA.CannibalisePartsYNAnswerIDComboBox_CACHEITEM = Nothing
			SCREENDATA.RepairSuccessYNAnswerIDComboBox_CACHEITEM = Nothing

			WFSV.IsSuppressEvents = False

			' IsInitialised is still False here, so this Refresh always reloads the controls
			' before initial values are set.
			Refresh()

			' Pressing Enter in the dialog triggers the save button.
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DataBinder.SetControlInitialValues()

			' From here on, Refresh reloads controls only when the binder is dirty or the screen
			' data is invalid.
			IsInitialised = True

		End Sub

		Public Overrides Sub ScreenClosed()

			Try

				CustomMethodResult = _customMethods.ScreenClosed()

				If CustomMethodResult.HasMessage Then
					MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
				End If

			Catch ex As ScreenDataException

				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				SetAbortAndClose(ex)

			Finally

				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If

			End Try

		End Sub

		Public Overrides Sub Refresh()

			Try

				' Reload when first showing, when there are unsaved changes, or when the cached
				' data is no longer valid; otherwise the controls keep their values.
				If Not IsInitialised OrElse
					   _dataBinder.IsDirty OrElse
					   Not SCREENDATA.IsValid Then

					_dataBinder.RefreshControls()

				End If

				IsContentShowing = True

				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Data)

				Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

				CustomMethodResult = _customMethods.PostRefresh()

				' A custom hook can force an abort by flagging a screen data exception, which is
				' rethrown into the handler below.
				If CustomMethodResult.IsScreenDataException Then
					Throw New ScreenDataException(CustomMethodResult)
				End If

				If CustomMethodResult.HasMessage Then
					MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
				End If

				_businessLogic.RefreshState()

				SelectInitialControl()

				' Runs after state and focus are set, as the last step before the menu refresh.
				_businessLogic.ApplyTrafficLight()

				If APSV.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If


			Catch ex As ScreenDataException

				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				SetAbortAndClose(ex)

			Finally

				' Unlike Initialise and ScreenClosed, a critical error is raised only when
				' IsNotValidation also holds.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If

			End Try

		End Sub


		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()

			' Falls back to the first tab stop when no initial control is configured.
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If

		End Sub

		''' <summary>
		''' Recursively skips controls whose TabStop is False, counting lookups in currentIndex.
		''' With limit 50, the first call makes currentIndex 1; after 50 non-tab-stop controls in a
		''' row the 51st call gets 51 &gt; 50 and returns Nothing, so the walk cannot cycle forever.
		''' A Nothing from the form's own lookup is returned as is.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

			currentIndex += 1

			If currentIndex > limit Then
				Return Nothing
			End If

			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
			Else
				Return nextControl
			End If

		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' wrap is True, so moving forward past the last tab stop goes back to the first one.
			Screen.SelectNextControl(ctl:=currentControl,
									 forward:=isForward,
									 tabStopOnly:=True,
									 nested:=True,
									 wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()

			' Starting from the form itself selects its first tab stop, nested controls included.
			Screen.SelectNextControl(ctl:=Screen,
									  forward:=True,
									  tabStopOnly:=True,
									  nested:=True,
									  wrap:=True)

			' Clears the selection in the focused NonMaskedTextBox.
			If TypeOf (Screen.ActiveControl) Is NonMaskedTextBox Then
				DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
			End If

		End Sub

	End Class

End Namespace
