' Handles keyboard shortcuts and the selection-change events of the client price editor's combo
' boxes, keeping dependent selections consistent. Each combo handler clears selections that
' conflict with the new one, marks the binder dirty and recalculates button permissions. Handlers
' that can change visibility also call RefreshState. Every handler uses the same error pattern:
' exceptions go to SetAbortAndClose, and the Finally block calls MainForm.ScreenCriticalError when
' the abort flag is set. The Configuration given to the constructor supplies the fields, data
' binder, dialog and settings that all parts of this class share.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace ClientPrice.Editor
	Partial Public Class BusinessLogic
		''' <summary>
		''' Shared screen configuration, fixed at construction and used by every handler in all
		''' parts of this class.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Assigned only by RefreshState.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' F7 and F8 move focus from the active control, passing False and True respectively. F12
		''' and F11 highlight Save and Cancel. Alt+S and Alt+C select the matching button and call
		''' its click handler directly, but only when that button's current permission is Update.
		''' </summary>
		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					ElseIf e.KeyCode = Keys.F12 Then
						_cfg.Fields.MainSaveButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then .Fields.MainSaveButton.Select() : .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then .Fields.MainCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' The asset model is cleared first because the model list belongs to the previous asset
		''' type.
		''' </summary>
		Public Sub AssetTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					.AssetModelIDComboBox.SelectedValue = Nothing
					If .AssetTypeIDComboBox.SelectedValue.HasValue AndAlso True Then
						.AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Update
						' Fetches the models for the chosen asset type; the third argument is True
						' when the record is new. A failed fetch is raised as a
						' ScreenDataException, which aborts the screen.
						SCREENDATA.AssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDComboBox.SelectedValue, .ClientPriceID Is Nothing)
						If Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM)
						' The suppress flag is set only around Initialize, so loading the new list
						' is kept apart from selection-change handling.
						WFSV.IsSuppressEvents = True
						.AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
						WFSV.IsSuppressEvents = False
					Else
						.AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hide
					End If
					' With no asset type, the hazard group and smart meter group are cleared,
					' matching RefreshState, which hides them in that case.
					If Not .AssetTypeIDComboBox.SelectedValue.HasValue Then .HazardGroupIDComboBox.SelectedValue = Nothing
					If Not .AssetTypeIDComboBox.SelectedValue.HasValue Then .SmartMeterGroupIDComboBox.SelectedValue = Nothing
					If .AssetTypeIDComboBox.SelectedValue.HasValue Then
						' Read from the asset type's HASSMARTMETERGROUP field. With no asset type
						' selected, the flag is set to False instead.
						.HasSmartMeterGroup = APSV.DataLayer.AssetType.Get(.AssetTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Common.DAL.Silos.AssetType.Fields.HASSMARTMETERGROUP, True)
					Else
						.HasSmartMeterGroup = False
					End If
					' Called directly so that a type without smart meter groups clears that
					' selection and recomputes the state. RefreshState runs again below, after the
					' button permissions are refreshed.
					HasSmartMeterGroup_TextChanged(sender, e)
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
					RefreshState()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' The client affects only validity and dirtiness, so this handler skips RefreshState.
		''' </summary>
		Public Sub ClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub HazardGroupIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					' Hazard group, smart meter group and asset model exclude one another:
					' choosing any one clears the other two. Clearing a value to none leaves the
					' other two untouched.
					If .HazardGroupIDComboBox.SelectedValue.HasValue Then .AssetModelIDComboBox.SelectedValue = Nothing
					If .HazardGroupIDComboBox.SelectedValue.HasValue Then .SmartMeterGroupIDComboBox.SelectedValue = Nothing
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub InvoiceLineTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					' Each pair of lines uses opposite tests, so any change of invoice line type,
					' whether to a value or to none, clears the asset model, asset type, hazard
					' group and smart meter group.
					If Not .InvoiceLineTypeIDComboBox.SelectedValue.HasValue Then .AssetModelIDComboBox.SelectedValue = Nothing
					If .InvoiceLineTypeIDComboBox.SelectedValue.HasValue Then .AssetModelIDComboBox.SelectedValue = Nothing
					If Not .InvoiceLineTypeIDComboBox.SelectedValue.HasValue Then .AssetTypeIDComboBox.SelectedValue = Nothing
					If .InvoiceLineTypeIDComboBox.SelectedValue.HasValue Then .AssetTypeIDComboBox.SelectedValue = Nothing
					If Not .InvoiceLineTypeIDComboBox.SelectedValue.HasValue Then .HazardGroupIDComboBox.SelectedValue = Nothing
					If .InvoiceLineTypeIDComboBox.SelectedValue.HasValue Then .HazardGroupIDComboBox.SelectedValue = Nothing
					If Not .InvoiceLineTypeIDComboBox.SelectedValue.HasValue Then .SmartMeterGroupIDComboBox.SelectedValue = Nothing
					If .InvoiceLineTypeIDComboBox.SelectedValue.HasValue Then .SmartMeterGroupIDComboBox.SelectedValue = Nothing
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
					' RefreshState runs before the custom method, so visibility already reflects
					' the new line type's caps-replaced and not-priced-by-asset-type flags.
					RefreshState()
					_cfg.CustomMethodResult = _cfg.CustomMethods.InvoiceLineTypeIDComboBox_SelectedValueChanged(sender, e)
					' A screen data error from the custom hook aborts through the catch below;
					' otherwise, any user message is shown in an OK box.
					If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub SmartMeterGroupIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If .SmartMeterGroupIDComboBox.SelectedValue.HasValue Then .AssetModelIDComboBox.SelectedValue = Nothing
					If .SmartMeterGroupIDComboBox.SelectedValue.HasValue Then .HazardGroupIDComboBox.SelectedValue = Nothing
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Also called from the asset type handler. When HasSmartMeterGroup is False, the smart
		''' meter group is cleared and the recomputed state's HasNoSmartMeterGroup flag hides it.
		''' </summary>
		Public Sub HasSmartMeterGroup_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If Not .HasSmartMeterGroup Then .SmartMeterGroupIDComboBox.SelectedValue = Nothing
					RefreshState()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub AssetModelIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					' Choosing an asset model clears the hazard group and smart meter group, the
					' other side of the mutual exclusion.
					If .AssetModelIDComboBox.SelectedValue.HasValue Then .HazardGroupIDComboBox.SelectedValue = Nothing
					If .AssetModelIDComboBox.SelectedValue.HasValue Then .SmartMeterGroupIDComboBox.SelectedValue = Nothing
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
	End Class
End Namespace
