' Drives the stocktake asset audit import dialog: keyboard shortcuts, the permission state of the
' save and cancel buttons, and what follows when save runs the import. Controller binds the two
' button clicks to BusinessLogic. BusinessLogic reads and writes screen state through the shared
' Configuration and its Fields. A save first disables both buttons and runs CustomMethods.Import
' through Main_PreSave_Action. It then either sets the dialog result to OK or clears IsInitialised
' and re-runs Configuration.Refresh so the screen reloads.
Option Explicit On
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Namespace ExcelImport_StocktakeAssetAudit.Editor
''' <summary>
''' Immutable snapshot of the editor mode; GetState builds it so that exactly one of Add and Edit is
''' True.
''' </summary>
Public Structure State
	Sub New(
		Add As Boolean,
		Edit As Boolean)
		_Add = Add
		_Edit = Edit
	End Sub
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
End Structure
''' <summary>
''' Hooks the save and cancel clicks when constructed; Configuration.Initialise creates Fields and
''' BusinessLogic before this, because the handlers are bound to those instances.
''' </summary>
Public Class Controller
	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
		End With
	End Sub
End Class
Public Class BusinessLogic
	Private ReadOnly _cfg As Configuration
	Private _currentState As State
	Private rc As Boolean
	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property
	Public Sub New(config As Configuration)
		_cfg = config
	End Sub
	''' <summary>
	''' Maps keys to focus moves and button actions; any exception is routed to SetAbortAndClose,
	''' and the Finally block then reports the critical screen error.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)
		Try
			With _cfg
				' Select Case True takes the first matching Case, so F7 and F8 move focus back and
				' forward through tab stops, while F12 and F11 only highlight a button.
				Select Case True
					Case e.KeyCode = Keys.F7
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					Case e.KeyCode = Keys.F8
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					Case e.KeyCode = Keys.F12
						_cfg.Fields.MainSaveButton.Highlight()
					' Alt+S acts as a click only while the save button is allowed; the handler
					' does not read its sender or arguments, so Nothing is passed for both.
					Case e.Alt And e.KeyCode = Keys.S
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					Case e.KeyCode = Keys.F11
						_cfg.Fields.MainCancelButton.Highlight()
					Case e.Alt And e.KeyCode = Keys.C
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					Case Else
				End Select
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
	''' <summary>
	''' Sets modal permissions: save gets Allow when both local flags hold and AccessDenied
	''' otherwise, and cancel always gets Allow.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(
	userInteractionType As UserInteractionType,
	Optional gridName As String = Nothing)
		With _cfg.Fields
			Dim logic As Boolean = True
			Dim current As Boolean = True
			If logic <> rc Then
				rc = logic
			End If
			If logic AndAlso current Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
			End If
			.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
		End With
	End Sub
	''' <summary>
	''' A screen with no StocktakeID is in Add mode; once an ID is present it is in Edit mode.
	''' </summary>
	Protected Function GetState() As State
		With _cfg.Fields
			Return New State(.StocktakeID Is Nothing, .StocktakeID IsNot Nothing)
		End With
	End Function
	''' <summary>
	''' Configuration.Refresh calls this after the modal permissions are set, so the save button's
	''' reapplied permission reflects them.
	''' </summary>
	Public Sub RefreshState()
		Try
			With _cfg.Fields
				_currentState = GetState()
				.MainSaveButton.ControlPermissions.ResetState()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
	''' <summary>
	''' What happens after a successful import depends on IsCloseOnSave and IsResetOnSave, which
	''' default to True and False.
	''' </summary>
	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
		Dim [continue] As Boolean = True
		With _cfg.Fields
			' AndAlso keeps Main_PreSave_Action, and so the import, from running unless the save
			' button is allowed.
			If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow AndAlso _cfg.BusinessLogic.Main_PreSave_Action() Then
				Select Case True
					' Example: with the defaults True and False this case sets DialogResult to OK;
					' with False and False it reloads the same stocktake instead.
					Case [continue] AndAlso (_cfg.IsCloseOnSave OrElse Not _cfg.IsResetOnSave)
						If _cfg.IsCloseOnSave Then
							_cfg.DialogForm.DialogResult = DialogResult.OK
						Else
							If Not _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								' RefreshControls seeds StocktakeID from SpawnParameters when
								' IsInitialised is False, so copying the ID here makes the refresh
								' reload this stocktake.
								_cfg.SpawnParameters.StocktakeID = .StocktakeID
								_cfg.Refresh()
							End If
						End If
						Exit Select
					' Reached only when IsCloseOnSave is False and IsResetOnSave is True.
					Case [continue] AndAlso _cfg.IsResetOnSave
						_cfg.IsInitialised = False
						_cfg.Refresh()
						Exit Select
					Case Else
				End Select
			End If
		End With
	End Sub
	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			_cfg.DialogForm.DialogResult = DialogResult.Cancel
			_cfg.DialogForm.Close()
		End With
	End Sub
	''' <summary>
	''' Runs on a Refresh with IsInitialised False, which re-enables both buttons, including after a
	''' save left them AccessDenied.
	''' </summary>
	Friend Sub PostInitialise_Action()
		With _cfg.Fields
			.MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Allow
			.MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Allow
		End With
	End Sub
	''' <summary>
	''' Returns the import's Success flag; the hourglass is shown only around the Import call.
	''' </summary>
	Friend Function Main_PreSave_Action() As Boolean
		Dim result As Boolean = False
		With _cfg.Fields
			MousePointerHelper.ShowUIHourGlass()
			' Both buttons are denied before Import, so the user cannot save or cancel again while
			' it runs.
			.MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.AccessDenied
			.MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.AccessDenied
			.MainSaveButton.ControlPermissions.ApplyPermissionType()
			.MainCancelButton.ControlPermissions.ApplyPermissionType()
			Dim customMethodResult = _cfg.CustomMethods.Import()
			MousePointerHelper.HideUIHourGlass()
			' On failure nothing closes or refreshes the screen, so the buttons are re-enabled
			' here; on success they stay denied until PostInitialise_Action runs or the dialog is
			' closed.
			If customMethodResult.Success = False Then
				If customMethodResult.HasMessage Then
					MessageBoxHelper.ShowOK(customMethodResult.UserMessage, False)
				End If
				.MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Allow
				.MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Allow
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainCancelButton.ControlPermissions.ApplyPermissionType()
			End If
			result = customMethodResult.Success
		End With
		Return result
	End Function
End Class
End Namespace
