' Drives the import editor's buttons and keys. Shortcut keys move focus or fire the save and
' cancel handlers, and the permission methods decide whether those buttons accept input. The save
' handler runs the import through the configuration's custom methods and then closes, reloads or
' resets the screen. All shared state lives in the configuration, whose Refresh calls
' Main_RefreshControlPermissions and then RefreshState on each pass. Exceptions in the key and
' state handlers set the configuration's abort flag and are reported as a critical screen error.
Imports System.Reflection
Imports CSISDL = RalnoRo.Intf.ServiceLocator
Imports CSWFMHP = RalnoRo.WinForms.Helpers.MousePointerHelper
Imports CSWFSV = RalnoRo.WinForms.Settings.WFSV
Imports LOV = GALROREN.Lookups.BORM.BusinessOutcomeResourceModifierAssociation
Imports DRGA = GALROREN.Common.Helpers.APSV
Imports DRGWFSV = GALROREN.Common.Settings.WFSV

Namespace ExcelImport_ServiceContractItem.Editor
	Public Class BusinessLogic
		Private ReadOnly _cfg As Configuration
		Private _currentState As State
		Private _CanSave As Boolean

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' F7 and F8 move focus backward and forward through tab stops, and F12 and F11 only
		''' highlight the save and cancel buttons. Alt+S and Alt+C select and fire those buttons'
		''' handlers, but only when the button has Write permission, so keys do nothing while the
		''' buttons are locked during an import.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					ElseIf e.KeyCode = Keys.F12 Then
						_cfg.Fields.MainSaveButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
							_cfg.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
							_cfg.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If
				End With
			Catch sdex As Common.Structures.ScreenDataException
				' A ScreenDataException passes on its own parameter text and user message; any
				' other exception is recorded with default details.
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ExcelImport_ServiceContractItem\ExcelImport_ServiceContractItem.Editor\BusinessLogic.vb", MethodInfo.GetCurrentMethod().Name)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ExcelImport_ServiceContractItem\ExcelImport_ServiceContractItem.Editor\BusinessLogic.vb", MethodInfo.GetCurrentMethod().Name)
			Finally
				' This check is in Finally, so an abort flagged by either catch, or by code the
				' handlers call, is reported as a critical screen error.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Save becomes Write only when both local flags are true and ReadOnly otherwise, while
		''' cancel is always Write. With both flags set to True here, save ends up Write.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
			With _cfg.Fields
				Dim bCanSave As Boolean = True
				Dim b_IsRemoveDetailOK As Boolean = True

				If bCanSave <> _CanSave Then
					_CanSave = bCanSave
				End If

				If bCanSave Then
					If b_IsRemoveDetailOK Then
						.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write
					Else
						.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
					End If

				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write
			End With

		End Sub

		''' <summary>
		''' Recomputed on every RefreshState from whether a contract ID is set.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(Not .ServiceContractID.HasValue, .ServiceContractID.HasValue)
			End With
		End Function

		''' <summary>
		''' After replacing the state, the save button's permissions are reset and reapplied so the
		''' button follows the permission types set earlier in the same refresh.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					Me._currentState = GetState()
					.MainSaveButton.ControlPermissions.ResetState()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()


				End With
			Catch sdex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ExcelImport_ServiceContractItem\ExcelImport_ServiceContractItem.Editor\BusinessLogic.vb", MethodInfo.GetCurrentMethod().Name)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ExcelImport_ServiceContractItem\ExcelImport_ServiceContractItem.Editor\BusinessLogic.vb", MethodInfo.GetCurrentMethod().Name)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Runs only when save has Write permission and the pre-save import succeeds. CInt(True) is
		''' -1 in VB, so 1 And -1 gives 1 and both blocks always run. With IsCloseOnSave the result
		''' is set to OK. Otherwise, unless IsResetOnSave, the screen reloads the same contract.
		''' With IsResetOnSave it is reinitialised and refreshed.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim bCloseEventBehaviour As Boolean = True
			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
					If _cfg.BusinessLogic.Main_PreSave_Action() Then
						Dim behaviours As Integer = 1
						If (1 And CInt(bCloseEventBehaviour)) <> 0 Then
							If _cfg.IsCloseOnSave Then
								_cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
							ElseIf Not _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								' RefreshControls takes the ID from the spawn parameters when
								' IsInitialised is False, so the current ID is copied back into
								' them first.
								_cfg.SpawnParameters.ServiceContractID = .ServiceContractID
								_cfg.Refresh()
							End If
						End If
						If (behaviours And CInt(bCloseEventBehaviour)) <> 0 Then
							If _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								_cfg.Refresh()
							End If
						End If
					End If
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
		''' Configuration.Refresh calls this only while IsInitialised is False, so both buttons
		''' start with Write runtime permission.
		''' </summary>
		Friend Sub PostInitialise_Action()
			With _cfg.Fields
				.MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Write
				.MainCancelButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Write
			End With
		End Sub

		''' <summary>
		''' The buttons are locked and the hourglass is shown while CustomMethods.Import runs. On
		''' failure, the result's user message is shown if it has one, and Write is restored on both
		''' buttons so the user can retry. On success the buttons stay ReadOnly while the caller
		''' closes or refreshes the screen.
		''' </summary>
		Friend Function Main_PreSave_Action() As Boolean
			With _cfg.Fields
				'Classic VB code for block mouse click.
				CSWFMHP.ShowUIHourGlass()

				' Start order processing so disable main button
				' to prevent double clicking & show icon
				.MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.ReadOnly
				.MainCancelButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.ReadOnly
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainCancelButton.ControlPermissions.ApplyPermissionType()

				' Validate input file
				Dim cmr As GALROREN.Common.Structures.ICustomMethodResult = _cfg.CustomMethods.Import
				CSWFMHP.HideUIHourGlass()
				If cmr.Success = False Then
					If cmr.HasMessage Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(cmr.UserMessage, False)
					End If

					.MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Write
					.MainCancelButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Write
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainCancelButton.ControlPermissions.ApplyPermissionType()
				End If

				Return cmr.Success

			End With

		End Function
	End Class
End Namespace
