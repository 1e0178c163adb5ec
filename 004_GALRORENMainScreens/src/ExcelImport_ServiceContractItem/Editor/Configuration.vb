' Owns the editor's components and runs its lifecycle. Initialise checks the user's access to the
' Service Contracts group, then creates the fields, custom methods, data binder, business logic,
' controller and view once each and passes itself to them. ShowScreen clears the cached contract
' and runs a first Refresh while IsInitialised is still False. It then sets the button captions
' and the Enter key target, and only after that marks the screen initialised. Each Refresh reloads
' controls when needed and reapplies permissions, subtitle, state and focus.
Imports System.Reflection

Namespace ExcelImport_ServiceContractItem.Editor
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

		Private _SpawnParameters As SpawnParameters
		Private _CustomMethodResult As Common.Structures.ICustomMethodResult
		Private _IsCloseOnSave As Boolean
		Private _IsResetOnSave As Boolean

		''' <summary>
		''' With these defaults, a successful import closes the dialog with OK rather than reloading
		''' it.
		''' </summary>
		Public Sub New()
			IsCloseOnSave = True
			IsResetOnSave = False
		End Sub

#Region "*** Components ***"

		Public Property SpawnParameters As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set(value As SpawnParameters)
				_SpawnParameters = value
			End Set
		End Property

		Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
			Get
				Return _CustomMethodResult
			End Get
			Set(ByVal value As Common.Structures.ICustomMethodResult)
				_CustomMethodResult = value
			End Set
		End Property

		Friend Property IsCloseOnSave() As Boolean
			Get
				Return _IsCloseOnSave
			End Get
			Set(value As Boolean)
				_IsCloseOnSave = value
			End Set
		End Property

		Friend Property IsResetOnSave() As Boolean
			Get
				Return _IsResetOnSave
			End Get
			Set(value As Boolean)
				_IsResetOnSave = value
			End Set
		End Property
#End Region

#Region "Components"

		''' <summary>
		''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl on it are
		''' resolved late, at run time, against the dialog form.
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

		Friend Shadows ReadOnly Property Fields As Fields
			Get
				Return DirectCast(_fields, Fields)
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


		Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			' TryCast leaves SpawnParameters as Nothing when a different parameter type is passed.
			Me.SpawnParameters = TryCast(spawnParameters, SpawnParameters)
			IsInitialised = False
			ClearAbortAndClose()


			'Window properties
			DialogWidth = 320
			DialogHeight = 226

			'Designed for screen-specific settings
			ScreenName = "ExcelImport_ServiceContractItem.Editor"
			ScreenTitle = "Import Quarantine Assets File"


			' When the user's permission for the Service Contracts group is AccessDenied, the
			' screen is denied and no components are built.
			If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Service Contracts", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Service Contracts"), "You do not have permission to access to this screen")
			Else
				Try


					' Each component is created only when missing, so repeated Initialise calls
					' reuse them. The order matters: the Controller constructor wires button
					' clicks to BusinessLogic handlers through Fields, so both must already exist.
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

					_customMethods.Initialise()

				Catch sdex As Common.Structures.ScreenDataException
					SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ExcelImport_ServiceContractItem\ExcelImport_ServiceContractItem.Editor\Configuration.vb", MethodInfo.GetCurrentMethod().Name)
				Catch ex As Exception
					SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ExcelImport_ServiceContractItem\ExcelImport_ServiceContractItem.Editor\Configuration.vb", MethodInfo.GetCurrentMethod().Name)
				Finally
					If IsAbortAndClose Then
						MainForm.ScreenCriticalError(Me)
					End If
				End Try

			End If
		End Sub


		Public Overrides Sub ApplyInitialPermissions()


			With Fields
				.ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()


			End With
		End Sub

		Public Overrides Sub ShowScreen()

			' The cache is cleared with events suppressed so no handlers fire. The following
			' Refresh still sees IsInitialised as False and does a full first load.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
			Refresh()


			' Pressing Enter on the dialog triggers the save button, which starts the file import.
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			Fields.MainSaveButton.Caption = "Select File"
			Fields.MainCancelButton.Caption = "Close"

			DataBinder.SetControlInitialValues()
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()

			Try
				' Controls reload on first load, when the binder is dirty, or when the cached
				' screen data is no longer valid; otherwise the current values are kept.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
					_dataBinder.RefreshControls()
				End If

				IsContentShowing = True
				If Not IsInitialised Then
					_businessLogic.PostInitialise_Action()
				End If

				' Runtime permissions from PostInitialise_Action and the modal ones set here must
				' be in place before RefreshState reapplies the save button's permissions.
				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)


				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

				_businessLogic.RefreshState()

				SelectInitialControl()

				If Common.Helpers.APSV.IsRefreshMenuCount Then
					My.Forms.MainForm.RefreshMenuItems()
				End If
			Catch sdex As Common.Structures.ScreenDataException
				SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ExcelImport_ServiceContractItem\ExcelImport_ServiceContractItem.Editor\Configuration.vb", MethodInfo.GetCurrentMethod().Name)
			Catch ex As Exception
				SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ExcelImport_ServiceContractItem\ExcelImport_ServiceContractItem.Editor\Configuration.vb", MethodInfo.GetCurrentMethod().Name)
			Finally
				' Unlike the business logic handlers, the critical error is raised here only when
				' IsNotValidation is also true.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.[Select]()
			Else
				'If there's no asigned InitialControl, select first control
				SelectFirstControl()
			End If
		End Sub

		''' <summary>
		''' Recursively skips controls without TabStop, counting steps in currentIndex. The first
		''' call makes it 1, and once it passes limit (50 by default) the search stops and returns
		''' Nothing. Nothing is also returned when the form has no next control.
		''' </summary>
		Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
			Dim nextControl As Control = Nothing
			currentIndex += 1
			If currentIndex > limit Then
				nextControl = Nothing
			Else
				Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
				If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
					nextControl = GetNextControl(ctl, isForward, currentIndex, limit)
				Else
					nextControl = ctl
				End If
			End If

			Return nextControl
		End Function

		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			' Because wrap is set, F7 and F8 cycle from the last tab stop back to the first and
			' the other way round.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the form itself picks its first tab stop; if a NonMaskedTextBox lands
			' there, its selection is reset.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub

	End Class
End Namespace
