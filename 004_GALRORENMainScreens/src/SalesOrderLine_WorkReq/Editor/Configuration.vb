' Builds and drives a dialog editor that records work on an asset and moves it between stock
' locations. Initialise creates the screen's helpers (fields, custom methods, data binder,
' business logic, controller and view), each receiving this configuration, and stops early if the
' user is denied the "Assets" group. ShowScreen clears the cached screen data, then calls Refresh,
' which rebinds controls, runs the one-time post-initialise step, and reapplies permissions,
' state, focus and the traffic light. Any error in Initialise or Refresh is recorded with
' SetAbortAndClose and then reported to the main form as a critical screen error.
Namespace SalesOrderLine_WorkReq.Editor

Partial Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

	#Region "Fields"

	''' <summary>
	''' Each helper is created once in Initialise, and an existing instance is reused if Initialise
	''' runs again.
	''' </summary>
	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
	Private _customMethods As CustomMethods

	Private _SpawnParameters As SpawnParameters
	Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

	''' <summary>
	''' Both flags start True and can be changed only through the Friend properties below.
	''' </summary>
	Private _IsCloseOnSave As Boolean = True
	Private _IsResetOnSave As Boolean = True

	#End Region

	#Region "Properties"

	Public Property SpawnParameters As SpawnParameters
		Get
			Return _SpawnParameters
		End Get
		Set(ByVal Value As SpawnParameters)
			_SpawnParameters = Value
		End Set
	End Property

	Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
		Get
			Return _CustomMethodResult
		End Get
		Set(ByVal value As GALROREN.Common.Structures.ICustomMethodResult)
			_CustomMethodResult = value
		End Set
	End Property

	Friend Property IsCloseOnSave As Boolean
		Get
			Return _IsCloseOnSave
		End Get
		Set(ByVal value As Boolean)
			_IsCloseOnSave = value
		End Set
	End Property

	Friend Property IsResetOnSave As Boolean
		Get
			Return _IsResetOnSave
		End Get
		Set(ByVal value As Boolean)
			_IsResetOnSave = value
		End Set
	End Property

	''' <summary>
	''' The dialog form is returned as Object, so calls made through Screen below are late-bound and
	''' resolved at run time.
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
			Return _fields
		End Get
	End Property

	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			' True only when the focused control's Name is exactly "CancelButton".
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property

	Friend ReadOnly Property CustomMethods As CustomMethods
		Get
			Return _customMethods
		End Get
	End Property

	#End Region

	#Region "Overrides"

	Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
		Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

		' Clearing the abort state left by an earlier run means the Finally block below reacts
		' only to failures raised in this call.
		IsInitialised = False
		ClearAbortAndClose()

		' ------------------------------------------------------------------
		' Determine the default size of the dialog that this screen will
		' appear within
		' ------------------------------------------------------------------

		DialogWidth = 1020
		DialogHeight = 516

		ScreenName = "SalesOrderLine_WorkReq.Editor"
		ScreenTitle = "Record Work and Move Asset"

		' The permission check comes before any helper is created, so a denied user leaves every
		' helper unset.
		If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Assets") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
			AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Assets"), "You do not have permission to access to this screen")
			Exit Sub
		End If

		Try
			' Creation order matters: the Controller constructor attaches handlers from Fields to
			' methods on BusinessLogic, so both must exist before it runs.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)


			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			If _controller Is Nothing Then _controller = New Controller(Me)
			If _view Is Nothing Then _view = New View(Me)

			' Runs only after every helper exists, so custom initialisation can reach all of them
			' through this configuration.
			_customMethods.Initialise()

		Catch eScreenData As Common.Structures.ScreenDataException
			SetAbortAndClose(eScreenData, eScreenData.Message, eScreenData.ParameterText, eScreenData.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ex)
		Finally
			' Set by either Catch above. The main form is told of the failure only after the Try
			' block has ended.
			If IsAbortAndClose Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
	End Sub

	Public Overrides Sub ApplyInitialPermissions()
		With Fields
			.AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
			.AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
			.LayerCountTextBox.ControlPermissions.ApplyPermissionType()
			.LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
			.StockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
			.StockCageStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.StockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
			.StockLayerStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
			.SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.SuggestedStockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
			.SuggestedStockCageStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.AssetModelNameTextBox.ControlPermissions.ApplyPermissionType()
			.AssetModelNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
			.AssetStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.AssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
			.AssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.CleanAtCheckInYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.CompositeOwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
			.CompositeOwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
			.ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.CriticalFailureCategoryNameTextBox.ControlPermissions.ApplyPermissionType()
			.CriticalFailureCategoryNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.ModelGroupNameTextBox.ControlPermissions.ApplyPermissionType()
			.ModelGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.NoOfCapsTextBox.ControlPermissions.ApplyPermissionType()
			.NoOfCapsTextBox_Label.ControlPermissions.ApplyPermissionType()
			.ParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
			.ParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.RepairAtCheckInYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.ReturnReasonNameTextBox.ControlPermissions.ApplyPermissionType()
			.ReturnReasonNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.ReverseRepairYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.ReverseRepairYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.ServiceContractFullNameTextBox.ControlPermissions.ApplyPermissionType()
			.ServiceContractFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.StockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
			.StockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.WorkFlowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
			.WorkFlowTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
			.Main_AddStockCageButton.ControlPermissions.ApplyPermissionType()
			.MainSaveButton.ControlPermissions.ApplyPermissionType()
		End With
	End Sub

	Public Overrides Sub ShowScreen()
		' The shared suppress-events flag is raised only while the cached items are reset, and it
		' is lowered again before Refresh binds the controls.
		RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
		SCREENDATA.CacheItem = Nothing
		SCREENDATA.CleanAtCheckInYNAnswerIDComboBox_CACHEITEM = Nothing
		SCREENDATA.RepairAtCheckInYNAnswerIDComboBox_CACHEITEM = Nothing
		SCREENDATA.ReverseRepairYNAnswerIDComboBox_CACHEITEM = Nothing
		RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

		' IsInitialised is still False at this point, so this Refresh always rebinds the controls
		' and runs PostInitialise once.
		Refresh()

		' Pressing Enter in the dialog clicks the save button.
		DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

		DataBinder.SetControlInitialValues()
		IsInitialised = True
	End Sub

	Public Overrides Sub Refresh()
		Try
			' Controls are rebound on the first refresh, when the binder reports unsaved changes,
			' or when the screen data fails validation. Otherwise the bound values are left as
			' they are.
			If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
				_dataBinder.RefreshControls()
			End If

			IsContentShowing = True

			If Not IsInitialised Then
				' Runs only before the screen is marked initialised. A result with a validation
				' message shows that message and closes the screen. A result with any other
				' message becomes a ScreenDataException, which the Catch below turns into an
				' abort.
				CustomMethodResult = _customMethods.PostInitialise()
				If CustomMethodResult.HasMessage Then
					If CustomMethodResult.IsValidation Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message)
						ValidateAndClose()

						Exit Sub
					Else
						Throw New GALROREN.Common.Structures.ScreenDataException(CustomMethodResult)
					End If
				End If
			End If

			' Permissions and state are reapplied on every refresh, before focus is placed and the
			' traffic light is updated.
			_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
			_businessLogic.RefreshState()
			SelectInitialControl()
			_businessLogic.ApplyTrafficLight()

			If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
				MainForm.RefreshMenuItems()
			End If


		Catch eScreenData As Common.Structures.ScreenDataException
			SetAbortAndClose(eScreenData, eScreenData.Message, eScreenData.ParameterText, eScreenData.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ex)
		Finally
			' A validation close does not count as a critical error. Only aborts where
			' IsNotValidation holds are reported to the main form.
			If IsAbortAndClose AndAlso IsNotValidation Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
	End Sub

	Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
		Return _view.CreateScreen()
	End Function

	Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub

	Public Overrides Sub SelectInitialControl()
		If Not InitialControl Is Nothing Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			SelectFirstControl()
		End If
	End Sub

	#End Region

	#Region "Methods"

	Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
		' Steps along the tab order and skips controls whose TabStop is False, recursing with a
		' running count. With the defaults, the first call raises the count to 1. If 50 controls
		' in a row have no tab stop, the 51st call returns Nothing instead of looping forever.
		' Nothing is also returned when the form has no next control.
		currentIndex += 1

		If currentIndex > limit Then
			Return Nothing
		Else
			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, isForward, currentIndex, limit)
			Else
				Return nextControl
			End If
		End If
	End Function

	Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
		' Unlike GetNextControl, this changes focus. With wrap set, moving past the last tab stop
		' returns to the first.
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	Friend Sub SelectFirstControl()
		' Passing the form itself as the starting control selects its first tab-stop control,
		' including controls nested in containers.
		Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
			DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
		End If
	End Sub

	#End Region

End Class

End Namespace
