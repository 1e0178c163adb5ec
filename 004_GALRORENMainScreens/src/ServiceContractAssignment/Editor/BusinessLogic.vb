Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace ServiceContractAssignment.Editor

	''' <summary>
	''' Screen logic for the service contract assignment editor. It fills the dependent lists, keeps
	''' Save, Cancel and Delete in step with the data, and runs save and delete. Any exception in a
	''' handler aborts and closes the screen.
	''' </summary>
	Public Class BusinessLogic

#Region "Fields"

		Private ReadOnly _cfg As Configuration
		Private _currentState As State

#End Region

#Region "Properties"
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property
#End Region

#Region "Screen Wrappers"
		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' F7 and F8 move focus back and forward, and F11 and F12 only highlight a button. Alt+S
		''' and Alt+C click only while that button is enabled. The click handlers ignore sender and
		''' e, so passing Nothing is enough.
		''' </summary>
		Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

					ElseIf e.KeyCode = Keys.F12 Then
						_cfg.Fields.MainSaveButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							' Focus moves to Save first so the control being edited can leave
							' before the save runs.
							_cfg.Fields.MainSaveButton.Select()
							_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If

					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							_cfg.Fields.MainCancelButton.Select()
							_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

					End If
				End With
			Catch ex As ScreenDataException
				' A ScreenDataException carries a user message and parameter text; any other
				' exception is passed on bare.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) 'At this point there is too much specific data that cannot be logged in a generic way.
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex) 'At this point there is too much specific data that cannot be logged in a generic way.
			Finally
				' Runs on every path, so a flag set by any catch above shows the critical error
				' and closes the screen.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Changing the contract clears both target lists and reloads them for that contract. With
		''' no contract they become read-only, and the contract name is cleared.
		''' </summary>
		Public Sub ServiceContractID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					.AssetModelIDComboBox.SelectedValue = Nothing
					If .ServiceContractID.HasValue Then
						.AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
						SCREENDATA.AssetModelIDComboBox_CACHEITEM = DataLayer.AssetModel_ByServiceContract.Get(.ServiceContractID)
						If SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success = False Then
							Throw New ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM)
						End If
						' Events are suppressed while the list is filled, so filling it does not
						' run the selection handlers.
						WFSV.IsSuppressEvents = True
						.AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, Silos.AssetModel_ByServiceContract.Fields.ASSETMODELID, Silos.AssetModel_ByServiceContract.Fields.ASSETMODELNAME)
						WFSV.IsSuppressEvents = False
					Else
						.AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If
					.ModelGroupIDComboBox.SelectedValue = Nothing
					If .ServiceContractID.HasValue Then
						.ModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
						' The last argument is True only for a new assignment, one that has no
						' ServiceContractAssignmentID yet.
						SCREENDATA.ModelGroupIDComboBox_CACHEITEM = DataLayer.ModelGroup.Get(Nothing, .ServiceContractID, Nothing, Nothing, False, True, False, Not .ServiceContractAssignmentID.HasValue)
						If SCREENDATA.ModelGroupIDComboBox_CACHEITEM.Success = False Then
							Throw New ScreenDataException(SCREENDATA.ModelGroupIDComboBox_CACHEITEM)
						End If
						WFSV.IsSuppressEvents = True
						.ModelGroupIDComboBox.Initialize(SCREENDATA.ModelGroupIDComboBox_CACHEITEM.Data, Silos.ModelGroup.Fields.MODELGROUPID, Silos.ModelGroup.Fields.MODELGROUPNAME)
						WFSV.IsSuppressEvents = False
					Else
						.ModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If
					If .ServiceContractID.HasValue Then
						.ServiceContractNameTextBox.Value = DataLayer.ServiceContract.Get(.ServiceContractID).GetSingleValue(Of String)(Silos.ServiceContract.Fields.SERVICECONTRACTNAME, True)
					Else
						.ServiceContractNameTextBox.Value = Nothing
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) 'At this point there is too much specific data that cannot be logged in a generic way.
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex) 'At this point there is too much specific data that cannot be logged in a generic way.
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' The year and unknown-year controls only mark the record dirty and refresh the buttons.
		''' They do not touch the lists.
		''' </summary>
		Public Sub IsInclUnknownManufactureYearCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Neutral)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) 'At this point there is too much specific data that cannot be logged in a generic way.
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex) 'At this point there is too much specific data that cannot be logged in a generic way.
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub ManufactureYearFromComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Neutral)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) 'At this point there is too much specific data that cannot be logged in a generic way.
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex) 'At this point there is too much specific data that cannot be logged in a generic way.
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub ManufactureYearToComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Neutral)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) 'At this point there is too much specific data that cannot be logged in a generic way.
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex) 'At this point there is too much specific data that cannot be logged in a generic way.
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' The manufacturer list is reloaded from both current selections before the model group is
		''' cleared.
		''' </summary>
		Public Sub AssetModelIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					.ManufacturerIDComboBox.SelectedValue = Nothing
					.ManufacturerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
					SCREENDATA.ManufacturerIDComboBox_CACHEITEM = DataLayer.Manufacturer_ByModelGroupOrAssetModel.Get(.AssetModelIDComboBox.SelectedValue, .ModelGroupIDComboBox.SelectedValue)
					If SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Success = False Then
						Throw New ScreenDataException(SCREENDATA.ManufacturerIDComboBox_CACHEITEM)
					End If
					WFSV.IsSuppressEvents = True
					.ManufacturerIDComboBox.Initialize(SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer_ByModelGroupOrAssetModel.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer_ByModelGroupOrAssetModel.Fields.MANUFACTURERNAME)
					WFSV.IsSuppressEvents = False
					' An asset model and a model group are exclusive: picking one clears the
					' other. Clearing to Nothing leaves the other as it is.
					If .AssetModelIDComboBox.SelectedValue.HasValue Then
						.ModelGroupIDComboBox.SelectedValue = Nothing
					End If
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Neutral)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) 'At this point there is too much specific data that cannot be logged in a generic way.
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex) 'At this point there is too much specific data that cannot be logged in a generic way.
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Mirrors the asset model handler, with the two lists swapped.
		''' </summary>
		Public Sub ModelGroupIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					.ManufacturerIDComboBox.SelectedValue = Nothing
					.ManufacturerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
					SCREENDATA.ManufacturerIDComboBox_CACHEITEM = DataLayer.Manufacturer_ByModelGroupOrAssetModel.Get(.AssetModelIDComboBox.SelectedValue, .ModelGroupIDComboBox.SelectedValue)
					If SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Success = False Then
						Throw New ScreenDataException(SCREENDATA.ManufacturerIDComboBox_CACHEITEM)
					End If
					WFSV.IsSuppressEvents = True
					.ManufacturerIDComboBox.Initialize(SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer_ByModelGroupOrAssetModel.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer_ByModelGroupOrAssetModel.Fields.MANUFACTURERNAME)
					WFSV.IsSuppressEvents = False
					If .ModelGroupIDComboBox.SelectedValue.HasValue Then
						.AssetModelIDComboBox.SelectedValue = Nothing
					End If
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Neutral)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) 'At this point there is too much specific data that cannot be logged in a generic way.
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex) 'At this point there is too much specific data that cannot be logged in a generic way.
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub ManufacturerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Neutral)
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) 'At this point there is too much specific data that cannot be logged in a generic way.
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex) 'At this point there is too much specific data that cannot be logged in a generic way.
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region

#Region "Events And Methods"
		''' <summary>
		''' Rebuilds the button state from IsDirty and Main_IsValid. Call it after any edit, or Save
		''' stays in its old state.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			Dim f As Fields = _cfg.Fields

			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim isValid As Boolean = True

			If Not Main_IsValid() Then isValid = False

			Static previousIsDirty As Boolean
			If isDirty <> previousIsDirty Then
				previousIsDirty = isDirty
			End If

			' Not binds looser than =, so this reads as isDirty AndAlso isValid. Save is enabled
			' only for a dirty, valid record.
			If isDirty AndAlso Not isValid = False Then
				f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
			End If

			If isDirty = False Then
				f.MainCancelButton.ResetCaption()
			Else
				' The & makes C the access key, matching the Alt+C shortcut in KeyDown.
				f.MainCancelButton.Caption = "&Cancel"
			End If

			f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

			' Delete needs a stored record, which is one that has a ServiceContractAssignmentID.
			If f.ServiceContractAssignmentID.HasValue Then
				f.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				f.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
			End If

		End Sub

		''' <summary>
		''' A service contract is the only required value. Asset model, model group, manufacturer
		''' and years may all be empty.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			If _cfg.Fields.ServiceContractID.HasValue = False Then Return False
			Return True
		End Function

		Protected Function GetState() As State
			Dim f As Fields = _cfg.Fields
			' Exactly one flag is True: the first for a new record, the second for an existing
			' one.
			Return New State(Not f.ServiceContractAssignmentID.HasValue, f.ServiceContractAssignmentID.HasValue)
		End Function

		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					' State permissions are reset first, so a read-only lock from an earlier Edit
					' state does not carry over to a new record.
					.MainSaveButton.ControlPermissions.ResetState()
					.MainDeleteButton.ControlPermissions.ResetState()
					.AssetModelIDComboBox.ControlPermissions.ResetState()
					.ModelGroupIDComboBox.ControlPermissions.ResetState()
					.ManufacturerIDComboBox.ControlPermissions.ResetState()

					' An existing assignment cannot change its target: asset model, model group
					' and manufacturer are locked.
					If _currentState.Edit Then
						.AssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.Edit Then
						.ManufacturerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.Edit Then
						.ModelGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' Permissions take effect only when applied, after every state value is set.
					.AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
					.ModelGroupIDComboBox.ControlPermissions.ApplyPermissionType()
					.ManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainDeleteButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage) 'At this point there is too much specific data that cannot be logged in a generic way.
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex) 'At this point there is too much specific data that cannot be logged in a generic way.
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim isProcessingAllowed As Boolean = True
			With _cfg.Fields

				' The enabled check guards every caller, including Alt+S. Main_PreSave must pass
				' before Main_Save runs.
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
					_cfg.DataBinder.Main_PreSave = True Then

					Dim returnVal As Boolean = _cfg.DataBinder.Main_Save()

					If returnVal And isProcessingAllowed Then
						If _cfg.IsCloseOnSave Then
							_cfg.DialogForm.DialogResult = DialogResult.OK
						ElseIf Not _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.SpawnParameters.ServiceContractAssignmentID = .ServiceContractAssignmentID
							_cfg.Refresh()
						End If
					End If

					' Reset-on-save refreshes without setting the ID from this record.
					If returnVal And isProcessingAllowed AndAlso _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If

				End If

			End With
		End Sub

		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub

		Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim myDialogResult As System.Windows.Forms.DialogResult
			With _cfg.Fields

				myDialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?")

				' DialogResult is set to OK only when the delete succeeds. On failure or No, the
				' form stays open.
				If myDialogResult = DialogResult.Yes Then
					If _cfg.DataBinder.Delete = True Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					End If
				End If
			End With
		End Sub
#End Region

	End Class

End Namespace
