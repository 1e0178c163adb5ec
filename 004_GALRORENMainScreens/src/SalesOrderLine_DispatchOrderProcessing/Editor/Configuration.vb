' Configures and runs the Dispatch Order Pick editor dialog on top of the RalnoRo WinForms base
' configuration. Initialise checks the user's permission, then creates the screen's collaborators,
' each built with this object. ShowScreen clears the cached item, runs Refresh while IsInitialised
' is still False, and only then marks the screen initialised. Refresh reloads controls, runs the
' post-initialise custom method on the first pass, and recomputes permissions, state and focus.
' Failures in Initialise, Refresh and ScreenClosed go through SetAbortAndClose, and the screen is
' then reported to MainForm as a critical error.
Namespace SalesOrderLine_DispatchOrderProcessing.Editor
	Public Class Configuration
	  Inherits RalnoRo.WinForms.Base.Configuration
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods
		Public Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
		''' <summary>
		''' Default False, and ShowScreen sets it back to False each time the screen is shown.
		''' </summary>
		Friend Property IsCloseOnSave As Boolean = False
		Friend Property IsResetOnSave As Boolean = True

		''' <summary>
		''' Declared without a type, so it returns Object, and callers such as IsCancelButtonActive
		''' reach members like ActiveControl through late binding.
		''' </summary>
		Friend ReadOnly Property Screen()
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

		Friend ReadOnly Property IsCancelButtonActive() As Boolean
			Get
				'Certain scenarios (e.g. Attach event to parent Button) can cause Controller.Cancel_Click to also be fired (AFTER BusinessLogic.Cancel_Click)
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

		''' <summary>
		''' Exits after AccessDenied before any collaborator is created when the user has NoAccess
		''' to the "Dispatch Order Picking" group.
		''' </summary>
		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			IsInitialised = False

			ClearAbortAndClose()
			DialogWidth = 1020
			DialogHeight = 603
			ScreenName = "SalesOrderLine_DispatchOrderProcessing.Editor"
			ScreenTitle = "Dispatch Order Pick"

			If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Order Picking", False) = RalnoRo.WinForms.Security.PermissionType.NoAccess Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Order Picking"), "You do not have permission to access to this screen")
				Exit Sub
			End If

			' The Is Nothing guards reuse existing instances on a second Initialise, so Controller
			' is not rebuilt and its event handlers are not attached twice.
			Try
			  If _fields Is Nothing Then
				Dim x = Me
				_fields = New Fields(x)
			  End If

				If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				' Controller's constructor reads Fields and BusinessLogic to attach handlers, so
				' both must be created before this line.
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
				_customMethods.Initialise()
			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			' Each text box and its label have their own ControlPermissions, so both are applied.
			With Fields
				.AssetModelNameTextBox.ControlPermissions.ApplyPermissionType()
				.AssetModelNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
				.AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
				.AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
				.AssetStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.AssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
				.AssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
				.ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.CriticalFailureCategoryNameTextBox.ControlPermissions.ApplyPermissionType()
				.CriticalFailureCategoryNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.DispatchOrderNoTextTextBox.ControlPermissions.ApplyPermissionType()
				.DispatchOrderNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ModelGroupNameTextBox.ControlPermissions.ApplyPermissionType()
				.ModelGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.OwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
				.OwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
				.ParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ReturnReasonNameTextBox.ControlPermissions.ApplyPermissionType()
				.ReturnReasonNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.ServiceContractFullNameTextBox.ControlPermissions.ApplyPermissionType()
				.ServiceContractFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.StockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
				.StockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.CurrentStockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.CurrentStockCageStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.LayerCountTextBox.ControlPermissions.ApplyPermissionType()
				.LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
				.NewLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.NewLayerStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.NewParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.NewParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
				.SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.SuggestedStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.SuggestedStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.WorkflowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
				.WorkflowTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.Main_AddStockLocationButton.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			' Events are suppressed only while the cached item is cleared, so handlers tied to
			' that change do not run.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			' IsInitialised is still False here, so Refresh rebinds all controls and runs
			' PostInitialise. Setting it True before this call would skip both.
			Refresh()
			' Makes Enter in the dialog act as a click on the save button.
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DataBinder.SetControlInitialValues()
			IsCloseOnSave = False
			IsInitialised = True
		End Sub

		''' <summary>
		''' Shows the custom method's user message, if it has one, before the screen goes.
		''' </summary>
		Public Overrides Sub ScreenClosed()
			Try
				Me.CustomMethodResult = _customMethods.ScreenClosed()
				If CustomMethodResult.HasMessage Then
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
				End If
			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Controls are reloaded on the first pass, when the binder is dirty, or when the
				' screen data is invalid. Otherwise the displayed values stay as they are.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
				IsContentShowing = True

				If Not IsInitialised Then
					CustomMethodResult = _customMethods.PostInitialise()
					If CustomMethodResult.HasMessage Then
						If CustomMethodResult.IsValidation Then
							'result of a validation (would otherwise have by done during Initialise, but performed afterwards)
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
							' Exit Sub still runs the Finally block. There, the critical-error
							' report is also gated on IsNotValidation.
							ValidateAndClose()
							Exit Sub
						Else
							'some other reason to close the screen
							Throw New Common.Structures.ScreenDataException(CustomMethodResult)
						End If
					End If
			  End If

			  ' Permissions, state and the traffic light are recomputed on every refresh, not only
			  ' the first.
			  _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Disabled, Nothing)
			  _businessLogic.RefreshState()
			  SelectInitialControl()
				_businessLogic.ApplyTrafficLight()
				If Common.Helpers.APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Finally
				If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		''' <summary>
		''' Uses InitialControl when one is set, and falls back to the first tab stop otherwise.
		''' </summary>
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

		''' <summary>
		''' Recursively steps past controls whose TabStop is False. currentIndex counts the steps
		''' and limit bounds the recursion. Starting from 0, the 50th call still looks ahead, and
		''' the 51st returns Nothing. It also returns Nothing when the form's own GetNextControl
		''' finds no next control.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control 'function used in lieu of Me.Screen.GetNextControl so as to ensure ALL other controls on form are included in loop
			currentIndex += 1 'i.e. first call will increment to 1
			If currentIndex > limit Then Return Nothing

			Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, isForward, currentIndex, limit)
			Else
				Return nextControl
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Moves only between tab stops, includes nested children, and wraps from the last
			' control back to the first.
			Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself selects its first tab stop. Any NonMaskedTextBox that
			' receives focus then has ResetSelection called on it.
			Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub
	End Class
End Namespace
