' Runs the editor screen for one sales order line, reacting to shortcut keys, control changes and
' the save and cancel buttons. Picking an asset type reloads the model list, picking a model
' reloads the manufacturer list, and either change (or a sales order change) reloads the service
' contract list, which is filtered by sales order, type and model. Most field changes mark
' _cfg.DataBinder dirty and call Main_RefreshControlPermissions to set the save and cancel
' buttons. Changes that feed GetState also call RefreshState to recompute which fields are
' view-only. Every event handler except the two button clicks records failures through
' SetAbortAndClose and then hands control to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine.Editor

	''' <summary>
	''' Each instance serves one Configuration. Apart from the last State snapshot, every value it
	''' reads or writes lives on _cfg.Fields, _cfg.DataBinder or the dialog form.
	''' </summary>
	Public Class BusinessLogic

#Region "BusinessLogic"
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Stays Nothing until RefreshState first runs. CurrentState returns it without
		''' recomputing.
		''' </summary>
		Private _currentState As State

		Sub New(config As Configuration)
			_cfg = config
		End Sub
#End Region

#Region "Form Events"

		''' <summary>
		''' F7 and F8 move focus, and F12 and F11 only highlight their buttons. Alt+S and Alt+C also
		''' run the save or cancel click, but only while that button's current permission is Edit.
		''' Because this is an ElseIf chain, at most one action runs per key press.
		''' </summary>
		Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then		' Level down
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					ElseIf e.KeyCode = Keys.F8 Then	   ' Level up
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					ElseIf e.KeyCode = Keys.F12 Then		 ' Save via ALT+S
						_cfg.Fields.MainSaveButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						' The button is selected before the click runs, so focus leaves the
						' control being edited and that control's focus-change events fire before
						' saving.
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
							.Fields.MainSaveButton.Select()
							' Both arguments are Nothing; the click handlers never read sender or
							' e.
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf e.KeyCode = Keys.F11 Then		' Cancel via ALT+C
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If
				End With
			Catch ex As Common.Structures.ScreenDataException
				' A ScreenDataException carries its parameter text and user-facing message, and
				' both are passed on. Any other exception passes only the exception itself.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Finally runs whether or not this call threw, so an abort flag already set on
				' _cfg also reaches ScreenCriticalError here.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region

#Region "Control Events"

		''' <summary>
		''' A sales order change always clears the contract selection first, because the contract
		''' list is filtered by sales order. Without a sales order, no list is loaded and the combo
		''' falls back to View.
		''' </summary>
		Public Sub SalesOrderID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					.OriginalServiceContractIDComboBox.SelectedValue = Nothing
					If .SalesOrderID IsNot Nothing Then

						.OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
						' The lookup result is kept in SCREENDATA. A result with Success False is
						' rethrown as ScreenDataException so the Catch below aborts the screen
						' with the lookup's own message.
						SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.Get(.OriginalAssetTypeIDComboBox.SelectedValue, .SalesOrderID, .OriginalAssetModelIDComboBox.SelectedValue)
						If Not SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Success Then
							Throw New Common.Structures.ScreenDataException(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM)
						End If
						' Suppression, Initialize and release appear as one group in every cascade
						' in this class; keep the three lines together when editing any of them.
						WFSV.IsSuppressEvents = True
						.OriginalServiceContractIDComboBox.Initialize(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_BySalesOrderID.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_BySalesOrderID.Fields.SERVICECONTRACTNAME)
						WFSV.IsSuppressEvents = False

					Else
						.OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View

					End If
				End With

			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub AssetSerialNoTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .AssetSerialNoTextBox.Value Is Nothing Then .OriginalAssetTypeIDComboBox.SelectedValue = Nothing
					If .AssetSerialNoTextBox.Value IsNot Nothing Then .OriginalAssetTypeIDComboBox.SelectedValue = Nothing
					' The dirty flag must be set before the permission refresh, which reads
					' IsDirty to decide whether save can be enabled.
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
					' RefreshState runs here because the asset type selection, one of GetState's
					' inputs, may have just changed.
					RefreshState()
				End With
			Catch ex As Common.Structures.ScreenDataException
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
		''' The pallet reference is not a GetState input, so only the button permissions are
		''' refreshed, not the field state.
		''' </summary>
		Public Sub ClientPalletRefTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
				End With
			Catch ex As Common.Structures.ScreenDataException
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
		''' Top of the cascade. The model list is rebuilt for the new type, and the contract list is
		''' rebuilt because type is one of its filters. Then, if the type is now empty, every field
		''' that depends on it is cleared.
		''' </summary>
		Public Sub OriginalAssetTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					.OriginalAssetModelIDComboBox.SelectedValue = Nothing
					.OriginalAssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
					' The first filter is Nothing, and the third argument is True only when
					' SalesOrderLineID is Nothing, that is, when the line has not been saved yet.
					SCREENDATA.OriginalAssetModelIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .OriginalAssetTypeIDComboBox.SelectedValue, .SalesOrderLineID Is Nothing)
					If Not SCREENDATA.OriginalAssetModelIDComboBox_CACHEITEM.Success Then
						Throw New Common.Structures.ScreenDataException(SCREENDATA.OriginalAssetModelIDComboBox_CACHEITEM)
					End If
					WFSV.IsSuppressEvents = True
					.OriginalAssetModelIDComboBox.Initialize(SCREENDATA.OriginalAssetModelIDComboBox_CACHEITEM.Data, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
					WFSV.IsSuppressEvents = False
					.OriginalServiceContractIDComboBox.SelectedValue = Nothing
					If .SalesOrderID IsNot Nothing Then
						.OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
						' Uses the model selection as it stands after the cleared model list was
						' reinitialised.
						SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.Get(.OriginalAssetTypeIDComboBox.SelectedValue, .SalesOrderID, .OriginalAssetModelIDComboBox.SelectedValue)
						If Not SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Success Then
							Throw New Common.Structures.ScreenDataException(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM)
						End If
						WFSV.IsSuppressEvents = True
						.OriginalServiceContractIDComboBox.Initialize(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_BySalesOrderID.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_BySalesOrderID.Fields.SERVICECONTRACTNAME)
						WFSV.IsSuppressEvents = False
					Else
						.OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
					End If
					' Example: clearing the asset type leaves model, manufacturer, manufacture
					' year and suggested owner all Nothing, so nothing stale survives into a save.
					If .OriginalAssetTypeIDComboBox.SelectedValue Is Nothing Then .OriginalAssetModelIDComboBox.SelectedValue = Nothing
					If .OriginalAssetTypeIDComboBox.SelectedValue Is Nothing Then .OriginalManufacturerIDComboBox.SelectedValue = Nothing
					If .OriginalAssetTypeIDComboBox.SelectedValue Is Nothing Then .OriginalManufactureYearComboBox.SelectedValue = Nothing
					If .OriginalAssetTypeIDComboBox.SelectedValue Is Nothing Then .SuggestedOwnerClientIDComboBox.SelectedValue = Nothing
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
					' With no type, HasNoOriginalAssetTypeID becomes True and RefreshState makes
					' model, manufacturer and manufacture year view-only.
					RefreshState()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub OriginalManufactureYearComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
				End With
			Catch ex As Common.Structures.ScreenDataException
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
		''' Selecting a suggested owner only marks the record dirty; whether this combo is editable
		''' is decided in RefreshState by the asset and repatriation flags.
		''' </summary>
		Public Sub SuggestedOwnerClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
				End With
			Catch ex As Common.Structures.ScreenDataException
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
		''' Second level of the cascade: the manufacturer list is rebuilt for the chosen model, and
		''' the contract list is rebuilt because model is one of its filters.
		''' </summary>
		Public Sub OriginalAssetModelIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					.OriginalManufacturerIDComboBox.SelectedValue = Nothing
					.OriginalManufacturerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
					SCREENDATA.OriginalManufacturerIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.Manufacturer_ByAssetModel.Get(.OriginalAssetModelIDComboBox.SelectedValue)
					If Not SCREENDATA.OriginalManufacturerIDComboBox_CACHEITEM.Success Then
						Throw New Common.Structures.ScreenDataException(SCREENDATA.OriginalManufacturerIDComboBox_CACHEITEM)
					End If
					WFSV.IsSuppressEvents = True
					.OriginalManufacturerIDComboBox.Initialize(SCREENDATA.OriginalManufacturerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Manufacturer_ByAssetModel.Fields.MANUFACTURERID, Common.DAL.Silos.Manufacturer_ByAssetModel.Fields.MANUFACTURERNAME)
					WFSV.IsSuppressEvents = False
					.OriginalServiceContractIDComboBox.SelectedValue = Nothing
					If .SalesOrderID IsNot Nothing Then
						.OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
						SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.Get(.OriginalAssetTypeIDComboBox.SelectedValue, .SalesOrderID, .OriginalAssetModelIDComboBox.SelectedValue)
						If Not SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Success Then
							Throw New Common.Structures.ScreenDataException(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM)
						End If
						WFSV.IsSuppressEvents = True
						.OriginalServiceContractIDComboBox.Initialize(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_BySalesOrderID.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_BySalesOrderID.Fields.SERVICECONTRACTNAME)
						WFSV.IsSuppressEvents = False
					Else
						.OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
					End If
					If .OriginalAssetModelIDComboBox.SelectedValue IsNot Nothing Then .OriginalManufacturerIDComboBox.SelectedValue = Nothing
					If .OriginalAssetModelIDComboBox.SelectedValue IsNot Nothing Then .OriginalServiceContractIDComboBox.SelectedValue = Nothing
					_cfg.DataBinder.IsDirty = True
					' The model is not a GetState input, so RefreshState is not called here.
					Main_RefreshControlPermissions(Nothing)
				End With
			Catch ex As Common.Structures.ScreenDataException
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
		''' Manufacturer is a leaf of the cascade, so only the dirty flag and the button permissions
		''' change.
		''' </summary>
		Public Sub OriginalManufacturerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
				End With
			Catch ex As Common.Structures.ScreenDataException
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
		''' IsRepatriation is read from the chosen contract's ISREPATRIATION value, and is False
		''' when no contract is selected. RefreshState then uses it to decide whether the suggested
		''' owner can be edited.
		''' </summary>
		Public Sub OriginalServiceContractIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .OriginalServiceContractIDComboBox.SelectedValue.HasValue Then
						.IsRepatriation = Common.Helpers.APSV.DataLayer.ServiceContract.Get(.OriginalServiceContractIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Common.DAL.Silos.ServiceContract.Fields.ISREPATRIATION)
					Else
						.IsRepatriation = False
					End If
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
					' Example: a contract whose flag is True makes IsNotRepatriation False, so the
					' suggested owner keeps its reset permission unless the line has an asset.
					RefreshState()
				End With
			Catch ex As Common.Structures.ScreenDataException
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
		''' Once the serial number box passes validation, its remembered previous text is reset, but
		''' only when HasTextChanged reports a change.
		''' </summary>
		Public Sub AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .AssetSerialNoTextBox.HasTextChanged Then .AssetSerialNoTextBox.ResetPrevText()
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region

#Region "Control Permissions"

		''' <summary>
		''' Save becomes Edit only when the record is dirty and Main_IsValid passes; otherwise it is
		''' DisabledView. Example: a dirty new line with a sales order but no serial number leaves
		''' save disabled. Cancel is always Edit, and only its caption follows the dirty flag.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
			Dim MainPenPreIsDirty As Boolean
			Static MemPreIsDirty As Boolean
			Dim MainPenPreIsValid As Boolean

			With _cfg.Fields
				MainPenPreIsDirty = _cfg.DataBinder.IsDirty
				MainPenPreIsValid = True
				If Not Main_IsValid() Then MainPenPreIsValid = False
				If MainPenPreIsDirty <> MemPreIsDirty Then MemPreIsDirty = MainPenPreIsDirty
				If MainPenPreIsDirty AndAlso (MainPenPreIsValid <> False) Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledView
				End If
				If Not MainPenPreIsDirty Then
					.MainCancelButton.ResetCaption()
				Else
					' The ampersand marks C as the caption's access key, matching the Alt+C
					' shortcut in KeyDown.
					.MainCancelButton.Caption = "&Cancel"
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
			End With
		End Sub

		''' <summary>
		''' Only two fields are required: a sales order and a serial number. Every other field may
		''' be empty when saving.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If .SalesOrderID Is Nothing Then Return False
				If .AssetSerialNoTextBox.Value Is Nothing Then Return False
				Return True
			End With
		End Function
#End Region

#Region "State Management"
		''' <summary>
		''' This is a snapshot from the last RefreshState call and does not follow field changes
		''' until RefreshState runs again.
		''' </summary>
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		''' <summary>
		''' The arguments go in positionally, in this order: no line id, has line id, has asset id,
		''' no asset type, repatriation exactly False. The order must match the State constructor.
		''' ExactMatch is used so that only a value equal to False counts as not repatriation.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(Not .SalesOrderLineID.HasValue, .SalesOrderLineID.HasValue, .AssetID.HasValue,
				Not .OriginalAssetTypeIDComboBox.SelectedValue.HasValue, Common.Helpers.GeneralHelpers.ExactMatch(.IsRepatriation, False))
			End With
		End Function

		''' <summary>
		''' Works in three phases: reset every control's state permission, apply the rules, then
		''' apply the result. Each rule can only set View, so the rules can be reordered freely, and
		''' a control with no matching rule keeps its reset permission. Example: an existing line
		''' with an asset makes every listed field and the save button view-only.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					' Without the reset, a View set by an earlier state would persist, for example
					' after an asset type is chosen again.
					.MainSaveButton.ControlPermissions.ResetState()
					.AssetSerialNoTextBox.ControlPermissions.ResetState()
					.ClientPalletRefTextBox.ControlPermissions.ResetState()
					.OriginalAssetTypeIDComboBox.ControlPermissions.ResetState()
					.OriginalManufactureYearComboBox.ControlPermissions.ResetState()
					.SuggestedOwnerClientIDComboBox.ControlPermissions.ResetState()
					.OriginalAssetModelIDComboBox.ControlPermissions.ResetState()
					.OriginalManufacturerIDComboBox.ControlPermissions.ResetState()
					.OriginalServiceContractIDComboBox.ControlPermissions.ResetState()

					If _currentState.Edit Then .AssetSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasAssetID Then .AssetSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasAssetID Then .ClientPalletRefTextBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasAssetID Then .OriginalAssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasNoOriginalAssetTypeID Then .OriginalAssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasAssetID Then .OriginalAssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasAssetID Then .OriginalManufacturerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasNoOriginalAssetTypeID Then .OriginalManufacturerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasAssetID Then .OriginalManufactureYearComboBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasNoOriginalAssetTypeID Then .OriginalManufactureYearComboBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasAssetID Then .OriginalServiceContractIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasAssetID Then .SuggestedOwnerClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.IsNotRepatriation Then .SuggestedOwnerClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
					If _currentState.HasAssetID Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.View

					' The result is applied only after all rules have run, so each control gets
					' its combined permission in one step.
					.AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
					.ClientPalletRefTextBox.ControlPermissions.ApplyPermissionType()
					.OriginalAssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
					.OriginalManufactureYearComboBox.ControlPermissions.ApplyPermissionType()
					.SuggestedOwnerClientIDComboBox.ControlPermissions.ApplyPermissionType()
					.OriginalAssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
					.OriginalManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
					.OriginalServiceContractIDComboBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()

				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region

#Region "Toolbar Menu Click"

		''' <summary>
		''' Nothing happens unless save is Edit and Main_PreSave returns True. After a successful
		''' Main_Save, IsCloseOnSave sets DialogResult OK. Otherwise, when IsResetOnSave is False,
		''' the screen is refreshed with the current line id in SpawnParameters. When IsResetOnSave
		''' is True, the screen is refreshed without that id. If both flags are True, the OK result
		''' is set and the reset refresh also runs.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim AsyncThread As Boolean = True
			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
					If _cfg.DataBinder.Main_PreSave Then
						Dim result As Boolean = _cfg.DataBinder.Main_Save
						If result And AsyncThread Then
							If _cfg.IsCloseOnSave Then
								_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
							ElseIf Not _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								' Copies the current line id into the spawn parameters so the
								' refresh starts with this line.
								_cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID
								_cfg.Refresh()
							End If
						End If
						If result And AsyncThread Then
							If _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								_cfg.Refresh()
							End If
						End If
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' Sets the Cancel result and closes without checking the dirty flag, so unsaved edits are
		''' dropped with no prompt.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub
#End Region

	End Class
End Namespace
