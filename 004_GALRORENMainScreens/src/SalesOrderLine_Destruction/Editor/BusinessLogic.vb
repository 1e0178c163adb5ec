' Drives the editor screen that records the destruction of an asset on a sales order line:
' shortcut keys, field change handlers, validity and permission rules, saving and the totals
' recalculation after saving. Edits mark the shared DataBinder dirty and call
' Main_RefreshControlPermissions, which combines dirtiness with Main_IsValid to enable Save and to
' relabel Cancel. Changes that affect SIM recovery call RefreshState, which takes a State snapshot
' from GetState and turns it into read-only permissions on the SIM controls. The handlers catch
' every exception into the configuration's abort flag and then raise a critical screen error.
' Saving runs PreSave, Save, an optional reinitialise and then PostSave, in that order.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Parameters
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Layout.Screens

Namespace SalesOrderLine_Destruction.Editor
	
	Public Class BusinessLogic
		
		''' <summary>
		''' Shared screen configuration through which fields, data binder, dialog form and custom
		''' methods are reached.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Last snapshot built by RefreshState; it keeps its previous value until RefreshState runs
		''' again.
		''' </summary>
		Private _currentState As State
		
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property
		
		Sub New(config As Configuration)
			_cfg = config
		End Sub
		
		''' <summary>
		''' The Alt shortcuts run the same click handlers as the buttons, with null sender and args,
		''' but only while the button is enabled.
		''' </summary>
		Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then .SelectNextControl(_cfg.Screen.ActiveControl, True)
					If e.KeyCode = Keys.F8 Then .SelectNextControl(_cfg.Screen.ActiveControl, True)
					If e.KeyCode = Keys.F12 Then .Fields.MainSaveButton.Highlight()
					If e.Alt And e.KeyCode = Keys.S Then
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					End If
					If e.KeyCode = Keys.F11 Then .Fields.MainCancelButton.Highlight()
					If e.Alt And e.KeyCode = Keys.C Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If
				End With
			Catch exScreenData As ScreenDataException
				_cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		
		Public Sub IsSIMRecoveryAtDestruction_TextChanged(sender As System.Object, e As System.EventArgs)
			Try
				With _cfg.Fields
					' A null IsSIMRecoveryAtDestruction falls to the Else branch. The asterisk
					' marks the answer as required, which matches the rule in Main_IsValid.
					If .IsSIMRecoveryAtDestruction Then .SIMRecoveredYNAnswerIDComboBox_Label.Caption = "SIM Recovered?: *" Else .SIMRecoveredYNAnswerIDComboBox_Label.Caption = "SIM Recovered?: "
					RefreshState()
				End With
			Catch exScreenData As ScreenDataException
				_cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		
		Public Sub AssetSerialNoTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
			Try
				With _cfg.Fields
					' Marks the record dirty so that Save can become enabled once Main_IsValid
					' also passes.
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
				End With
			Catch exScreenData As ScreenDataException
				_cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		
		Public Sub SIMIMEINoTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
				End With
			Catch exScreenData As ScreenDataException
				_cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		
		Public Sub SIMRecoveredYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
			
			Try
				With _cfg.Fields
					If Not .SIMRecoveredYNAnswerIDComboBox.SelectedValue.HasValue Then
						.SIMIMEINoTextBox.Value = Nothing
					End If
					If .SIMRecoveredYNAnswerIDComboBox.SelectedValue.HasValue Then
						.SIMIMEINoTextBox.Value = Nothing
					End If
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
					RefreshState()
				End With
			Catch exScreenData As ScreenDataException
				_cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
			
		End Sub
		
		Public Sub AssetSerialNoTextBox_Validated(sender As System.Object, e As System.EventArgs)
			Try
				With _cfg.Fields
					' The custom check runs only when the text differs from the last accepted
					' text. The reset afterwards stops a second Validated event from repeating the
					' lookup. If the result throws at the next step, the reset is skipped, so the
					' same text is checked again.
					If .AssetSerialNoTextBox.HasTextChanged Then
						
						' The result is stored on the configuration and then split three ways: a
						' screen data error aborts, a message is shown to the user, and otherwise
						' nothing happens.
						_cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(sender, e)
						If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
						If _cfg.CustomMethodResult.HasMessage Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
						End If
						
						.AssetSerialNoTextBox.ResetPrevText()
					End If
				End With
			Catch exScreenData As ScreenDataException
				_cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		
		''' <summary>
		''' Derives the permissions of the Save and Cancel buttons from the dirty flag and the
		''' validity check; its parameters are not read.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			
			Static previousIsDirty As Boolean
			
			With _cfg.Fields
				
				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True
				
				If Not Main_IsValid() Then
					isValid = False
				End If
				
				If isDirty <> previousIsDirty Then
					previousIsDirty = isDirty
				End If
				
				' Save is enabled only for a dirty and valid record. For example, a record that is
				' dirty but has no SalesOrderLineID keeps Save disabled.
				If isDirty AndAlso isValid Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
				
				' Cancel always stays enabled. Its caption changes only when there are unsaved
				' changes.
				If Not isDirty Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				
			End With
			
		End Sub
		
		''' <summary>
		''' Requires a sales order line. When SIM recovery applies, it also requires an answer to
		''' the SIM-recovered question.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If Not .SalesOrderLineID.HasValue Then Return False
				Dim _localIsSIMRecoveryAtDestruction As Boolean? = .IsSIMRecoveryAtDestruction
				' With a nullable Boolean, Nothing makes the condition false, so the answer is
				' required only when the flag is exactly True. For example, True with no selection
				' returns False.
				If _localIsSIMRecoveryAtDestruction AndAlso Not .SIMRecoveredYNAnswerIDComboBox.SelectedValue.HasValue Then Return False
			End With
			Return True
		End Function
		
		Protected Function GetState() As State
			
			With _cfg.Fields
				
				' The last argument is true when no answer is selected or the selected row's ISNO
				' column is True. OrElse makes sure SelectedDataRow is read only when a value is
				' selected.
				Return New State(Not .AssetID.HasValue, .AssetID.HasValue, GeneralHelpers.ExactMatch(.IsSIMRecoveryAtDestruction, False), (Not .SIMRecoveredYNAnswerIDComboBox.SelectedValue.HasValue) OrElse GeneralHelpers.ExactMatch(.SIMRecoveredYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer_YesNo.Fields.ISNO), True))
				
			End With
			
		End Function
		
		''' <summary>
		''' Permissions are reset first, so a ReadOnly set by an earlier state is not carried over,
		''' then ReadOnly is set from the new state, and then applied. The SIM IMEI box becomes
		''' read-only when SIM recovery does not apply or the answer is No or missing.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()
					.MainSaveButton.ControlPermissions.ResetState()
					.SIMIMEINoTextBox.ControlPermissions.ResetState()
					.SIMRecoveredYNAnswerIDComboBox.ControlPermissions.ResetState()
					If _currentState.IsNotSIMRecoveryAtDestruction Then .SIMIMEINoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.SIMRecoveredYNAnswerID_IsNo Then .SIMIMEINoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.IsNotSIMRecoveryAtDestruction Then .SIMRecoveredYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					.SIMIMEINoTextBox.ControlPermissions.ApplyPermissionType()
					.SIMRecoveredYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch exScreenData As ScreenDataException
				_cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		
		Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
			Dim saveResult As Boolean
			Dim isPostSave As Boolean = True
			Dim testPostSave As Boolean = False
			
			' AndAlso means PreSave runs only when Save is enabled, and Main_Save runs only when
			' PreSave returns True.
			If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave Then
				
				saveResult = _cfg.DataBinder.Main_Save()
				If saveResult Then testPostSave = True
				If saveResult And isPostSave Then
					' Close-on-save ends the dialog with OK. Without reset-on-save the screen
					' reinitialises before PostSave; with reset-on-save it reinitialises after
					' PostSave.
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					ElseIf Not _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If
				End If
				
				If testPostSave Then _cfg.BusinessLogic.PostSave()
				If saveResult And isPostSave Then
					If _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If
				End If
				
			End If
		End Sub
		
		''' <summary>
		''' Closes the dialog with Cancel without any dirty check or confirmation.
		''' </summary>
		Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub
		
		''' <summary>
		''' Recalculates the line totals for the current SalesOrderLineID, then the order totals.
		''' The second call runs even when the first fails, and False is returned if either fails.
		''' </summary>
		Friend Function PostSave() As Boolean
			With _cfg.Fields
				Dim procResult As Common.DAL.Framework.ProcResult
				Dim Success As Boolean = True
				
				procResult = Common.Helpers.APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderLineID)
				If Not procResult.Success Then
					Success = False
					' Validation failures only show their message to the user; other failures are
					' logged as well.
					If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
				End If
				
				procResult = Common.Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(Nothing, Nothing, Nothing, Nothing, True, Nothing)
				If Not procResult.Success Then
					Success = False
					If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
				End If
				
				Return Success
			End With
		End Function
		
	End Class
	
End Namespace
