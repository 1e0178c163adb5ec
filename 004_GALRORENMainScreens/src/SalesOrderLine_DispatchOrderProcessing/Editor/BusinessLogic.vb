' Runs the editor screen's behaviour for dispatching one sales order line: it reacts to key
' presses, text edits, validation and button clicks, and decides which fields and buttons the user
' may use. Every handler works through the shared Configuration object, which holds the field
' controls, the data binder, the custom methods, the dialog form and the abort flag. Edits mark
' the binder dirty and call Main_RefreshControlPermissions, which uses Main_IsValid to enable or
' disable Save. RefreshState builds a State snapshot with GetState and turns it into read-only or
' hidden rules for each control. Save and Cancel end the flow by refreshing the screen or closing
' the dialog.
Imports RalnoRo
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms

Namespace SalesOrderLine_DispatchOrderProcessing.Editor
	Public Class BusinessLogic
		''' <summary>
		''' Every handler reads and writes the screen through this object, so this class keeps no
		''' copies of field values.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Holds the snapshot from the most recent RefreshState call. It stays unset until
		''' RefreshState has run once.
		''' </summary>
		Private _currentState As State

		''' <summary>
		''' Other screen classes can read the last snapshot here without causing GetState to run
		''' again.
		''' </summary>
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		''' <summary>
		''' Only stores the configuration. Permissions are not worked out here, so RefreshState must
		''' be called before CurrentState means anything.
		''' </summary>
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#Region "Events"

		''' <summary>
		''' The button's work is done entirely by the custom method. Here a failure is only logged
		''' and the screen stays open, whereas the other handlers mark the screen for abort.
		''' </summary>
		Public Sub Main_AddStockLocationButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Method:				Main_AddStockLocationButton_Click
				' Parameters:		Object, EventArgs

				Try
					_cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddStockLocationButton_Click(sender, e)
					' A message from the custom method is shown even when the call did not
					' succeed.
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "Main_AddStockLocationButton_Click")
				End Try

			End With
		End Sub

		''' <summary>
		''' Maps keyboard shortcuts to focus moves and to the Save and Cancel buttons. If a key
		''' matches none of the branches, nothing happens.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			With _cfg
				Try
					If (e.KeyCode = Keys.F7) Then
						' F7 and F8 both move focus forward from whichever control is active on
						' the screen.
						.SelectNextControl(.Screen.ActiveControl, True)
					ElseIf (e.KeyCode = Keys.F8) Then
						' Shift+Enter...
						.SelectNextControl(.Screen.ActiveControl, True)
					ElseIf (e.KeyCode = Keys.F12) Then
						' F12 and F11 only highlight their buttons. They do not press them.
						.Fields.MainSaveButton.Highlight()
					ElseIf (e.Alt And e.KeyCode = Keys.S) Then
						' The permission is checked first so that Alt+S cannot save while the Save
						' button is disabled. Selecting the button moves focus, which lets the
						' edited control finish validating before the save runs.
						If (_cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType() = RalnoRo.WinForms.Security.PermissionType.Writable) Then
							_cfg.Fields.MainSaveButton.Select()
							_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf (e.KeyCode = Keys.F11) Then
						.Fields.MainCancelButton.Highlight()
					ElseIf (e.Alt And e.KeyCode = Keys.C) Then
						' Alt+C follows the same pattern, but it closes the dialog without saving.
						If (_cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType() = RalnoRo.WinForms.Security.PermissionType.Writable) Then
							_cfg.Fields.MainCancelButton.Select()
							_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If

				Catch DataEx As Common.Structures.ScreenDataException
					' Any failure, including one raised by a Save or Cancel reached through a
					' shortcut, sets the abort flag. The Finally block then reports it as a
					' critical screen error.
					_cfg.SetAbortAndClose(DataEx, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "KeyDown")
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "KeyDown")
				Finally
					If (_cfg.IsAbortAndClose) Then
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub

		''' <summary>
		''' Clearing the asset serial number clears the four values that depend on it. Typing a
		''' serial number leaves those values as they are.
		''' </summary>
		Public Sub AssetSerialNoTextBox_TextChanged(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Method:				AssetSerialNoTextBox_TextChanged
				' Parameters:		Object, EventArgs

				Try
					' Each dependent box gets its own test of the same condition, so the order of
					' the four clears does not matter.
					If .AssetSerialNoTextBox.Value Is Nothing Then
						.LayerCountTextBox.Value = Nothing
					End If
					If .AssetSerialNoTextBox.Value Is Nothing Then
						.NewLayerStockLocationNameTextBox.Value = Nothing
					End If
					If .AssetSerialNoTextBox.Value Is Nothing Then
						.NewParentStockLocationNameTextBox.Value = Nothing
					End If
					If .AssetSerialNoTextBox.Value Is Nothing Then
						.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
					End If

					' Any edit marks the data as dirty. The permission refresh that follows can
					' then enable Save and relabel Cancel.
					_cfg.DataBinder.IsDirty = True

					' Apply User Permissions...
					Main_RefreshControlPermissions(UserInteractionType.None)

				Catch DataEx As Common.Structures.ScreenDataException
					_cfg.SetAbortAndClose(DataEx, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_TextChanged")
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_TextChanged")
				Finally
					If (_cfg.IsAbortAndClose) Then
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub

		''' <summary>
		''' Marks the form dirty and re-checks whether Save is allowed. No other field changes.
		''' </summary>
		Public Sub LayerCountTextBox_TextChanged(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Method:				LayerCountTextBox_TextChanged
				' Parameters:		Object, EventArgs

				Try
					_cfg.DataBinder.IsDirty = True

					' Apply User Permissions...
					Main_RefreshControlPermissions(UserInteractionType.None)

				Catch DataEx As Common.Structures.ScreenDataException
					_cfg.SetAbortAndClose(DataEx, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "LayerCountTextBox_TextChanged")
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "LayerCountTextBox_TextChanged")
				Finally
					If (_cfg.IsAbortAndClose) Then
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub

		''' <summary>
		''' The layer name is one of the two values Main_IsValid requires, so editing it can switch
		''' Save on or off.
		''' </summary>
		Public Sub NewLayerStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Method:				NewLayerStockLocationNameTextBox_TextChanged
				' Parameters:		Object, EventArgs

				Try
					_cfg.DataBinder.IsDirty = True

					' Apply User Permissions...
					Main_RefreshControlPermissions(UserInteractionType.None)

				Catch DataEx As Common.Structures.ScreenDataException
					_cfg.SetAbortAndClose(DataEx, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "NewLayerStockLocationNameTextBox_TextChanged")
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "NewLayerStockLocationNameTextBox_TextChanged")
				Finally
					If (_cfg.IsAbortAndClose) Then
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub

  ''' <summary>
  ''' Changing the parent location name also changes the state snapshot, which is why this handler
  ''' calls RefreshState as well as the permission refresh.
  ''' </summary>
  Public Sub NewParentStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)
   With _cfg.Fields
    ' Method:    NewParentStockLocationNameTextBox_TextChanged
    ' Parameters:  Object, EventArgs

    Try

     ' The two conditions cover both cases, so the layer name is emptied on any change to the
     ' parent name. Main_IsValid then fails until a layer name is entered again.
     If .NewParentStockLocationNameTextBox.Value Is Nothing Then
      .NewLayerStockLocationNameTextBox.Value = Nothing
     End If
     If Not (.NewParentStockLocationNameTextBox.Value Is Nothing) Then
      .NewLayerStockLocationNameTextBox.Value = Nothing
     End If

     _cfg.DataBinder.IsDirty = True

     ' Apply User Permissions...
     Main_RefreshControlPermissions(UserInteractionType.None)

     ' RefreshState runs after the layer name is cleared, so the state's last flag sees the new
     ' parent value. That flag reads whether the parent box holds a value.
     RefreshState()

    Catch DataEx As Common.Structures.ScreenDataException
     _cfg.SetAbortAndClose(DataEx, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "NewParentStockLocationNameTextBox_TextChanged")
    Catch ex As Exception
     _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "NewParentStockLocationNameTextBox_TextChanged")
    Finally
     If (_cfg.IsAbortAndClose) Then
      MainForm.ScreenCriticalError(_cfg)
     End If
    End Try
   End With
  End Sub

  ''' <summary>
  ''' Marks the form dirty and refreshes the Save and Cancel permissions.
  ''' </summary>
  Public Sub SuggestedParentStockLocationFullNameTextBox_TextChanged(sender As Object, e As EventArgs)
   With _cfg.Fields
    ' Method:    SuggestedParentStockLocationFullNameTextBox_TextChanged
    ' Parameters:  Object, EventArgs

    Try

     _cfg.DataBinder.IsDirty = True

     ' Apply User Permissions...
     Main_RefreshControlPermissions(UserInteractionType.None)

    Catch DataEx As Common.Structures.ScreenDataException
     _cfg.SetAbortAndClose(DataEx, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "SuggestedParentStockLocationFullNameTextBox_TextChanged")
    Catch ex As Exception
     _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "SuggestedParentStockLocationFullNameTextBox_TextChanged")
    Finally
     If (_cfg.IsAbortAndClose) Then
      MainForm.ScreenCriticalError(_cfg)
     End If
    End Try
   End With
  End Sub

  ''' <summary>
  ''' Runs the custom validation only when the text differs from the value recorded by the last
  ''' ResetPrevText. Leaving the box again without editing it does nothing.
  ''' </summary>
  Public Sub AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs)
   With _cfg.Fields
    ' Method:    AssetSerialNoTextBox_Validated
    ' Parameters:  Object, EventArgs

    Try
     If .AssetSerialNoTextBox.HasTextChanged Then

      _cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(sender, e)
      ' An error result becomes a ScreenDataException. The Catch below receives it and passes its
      ' message and parameter text to SetAbortAndClose.
      If _cfg.CustomMethodResult.IsScreenDataException Then
       Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
      ElseIf _cfg.CustomMethodResult.HasMessage Then
       MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

      ' This runs only after the custom method has returned without an error result. After a
      ' failure, the previous text stays as it was, so a later validation would run the check
      ' again.
      .AssetSerialNoTextBox.ResetPrevText()

     End If
    Catch DataEx As Common.Structures.ScreenDataException
     _cfg.SetAbortAndClose(DataEx, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_Validated")
    Catch ex As Exception
     _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_Validated")
    Finally
     If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
     End If
    End Try
   End With

  End Sub

  ''' <summary>
  ''' Works like the serial number validation: the custom check runs only for changed text, and an
  ''' error result aborts the screen.
  ''' </summary>
  Public Sub NewParentStockLocationNameTextBox_Validated(sender As Object, e As EventArgs)
   With _cfg.Fields
    ' Method:    NewParentStockLocationNameTextBox_Validated
    ' Parameters:  Object, EventArgs

    Try
     If .NewParentStockLocationNameTextBox.HasTextChanged Then

      _cfg.CustomMethodResult = _cfg.CustomMethods.NewParentStockLocationNameTextBox_Validated(sender, e)
      If _cfg.CustomMethodResult.IsScreenDataException Then
       Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
      ElseIf _cfg.CustomMethodResult.HasMessage Then
       MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

      .NewParentStockLocationNameTextBox.ResetPrevText()

     End If
    Catch DataEx As Common.Structures.ScreenDataException
     _cfg.SetAbortAndClose(DataEx, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "NewParentStockLocationNameTextBox_Validated")
    Catch ex As Exception
     _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "NewParentStockLocationNameTextBox_Validated")
    Finally
     If _cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(_cfg)
     End If
    End Try
   End With

  End Sub

#End Region

		''' <summary>
		''' Works out the modal permissions for Save and Cancel from the dirty flag and
		''' Main_IsValid. The interaction type and grid name arguments do not affect the result.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
			With _cfg.Fields
				' This Static local keeps its value between calls to the method.
				Static lastIsDirty As Boolean
				Dim displayDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True

				If Not Main_IsValid() Then
					isValid = False
				End If

				If (displayDirty <> lastIsDirty) Then
					lastIsDirty = displayDirty
				End If

				' Save is writable only when there are unsaved edits and both required names are
				' set. For example, if the form is dirty but the layer name is empty, Main_IsValid
				' returns False and Save becomes NotAvailable.
				If (displayDirty AndAlso isValid) Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Writable
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.NotAvailable
				End If

				' A clean form shows the default Cancel caption. A dirty one shows "&Cancel",
				' which makes Alt+C its mnemonic.
				If (Not displayDirty) Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If

				' Cancel is always writable, so the user can leave the screen even when Save is
				' blocked.
				.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Writable

			End With
		End Sub

		''' <summary>
		''' Returns False if either the new layer name or the new parent location name is empty, and
		''' True only when both hold a value.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If .NewLayerStockLocationNameTextBox.Value Is Nothing Then
					Return False
				ElseIf .NewParentStockLocationNameTextBox.Value Is Nothing Then
					Return False
				End If

				Return True
			End With
		End Function


#Region "State Changes"

		''' <summary>
		''' Creates the State from the current field values. The eight arguments are positional, so
		''' their order must match State's constructor.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				' The first and fourth arguments are the same test, and so are the third-from-last
				' pair's opposites. Several State properties are therefore built from the same
				' underlying check on the ID fields.
				Return New State(Not .SalesOrderLineID.HasValue _
								 , .SalesOrderLineID.HasValue _
								 , .AssetID.HasValue _
								 , Not .SalesOrderLineID.HasValue _
								 , Not .SuggestedStockLocationID.HasValue _
								 , .SuggestedStockLocationID.HasValue _
								 , Common.Helpers.GeneralHelpers.ExactMatch(.IsGasRegulator, True) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(.IsAssetDispatchOrderAvailableToProcess, False) _
								 , Common.Helpers.GeneralHelpers.ExactMatch(.IsGasRegulator, True) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(.NewParentStockLocationName_IsInternal, False) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(.IsAssetDispatchOrderAvailableToProcess, False) AndAlso .NewParentStockLocationNameTextBox.Value IsNot Nothing _
								 )
			End With
		End Function

		''' <summary>
		''' Turns the current State into per-control state permissions. The order is fixed: reset
		''' all controls, apply the rules, then push the results onto the controls.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					' These are the same seven controls that are applied at the end. Each refresh
					' therefore starts them from the same base instead of building on the previous
					' state.
					.MainSaveButton.ControlPermissions.ResetState()
					.AssetSerialNoTextBox.ControlPermissions.ResetState()
					.LayerCountTextBox.ControlPermissions.ResetState()
					.NewLayerStockLocationNameTextBox.ControlPermissions.ResetState()
					.NewParentStockLocationNameTextBox.ControlPermissions.ResetState()
					.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ResetState()
					.Main_AddStockLocationButton.ControlPermissions.ResetState()

					' Several rules can target the same control, and the same value wins whichever
					' of them matches. For example, the layer count becomes read-only when there
					' is no sales order line, when a suggested location exists, or under the gas
					' regulator condition.
					If (_currentState.HasAssetID) Then
						.AssetSerialNoTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					If (_currentState.HasNoSalesOrderLineID) Then
						.LayerCountTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					If (_currentState.HasSuggestedStockLocationID) Then
						.LayerCountTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					If (_currentState.IsGasRegulatorAndNotIsAssetDispatchOrderAvailableToProcess) Then
						.LayerCountTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					If (_currentState.HasNoSalesOrderLineID) Then
						.NewLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					If (_currentState.HasNoSuggestedStockLocationID) Then
						.NewLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					If (_currentState.IsGasRegulatorAndNotNewParentStockLocationName_IsInternal) Then
						.NewLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					If (_currentState.HasNoSalesOrderLineID) Then
						.NewParentStockLocationNameTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					If (_currentState.HasNoSuggestedStockLocationID) Then
						.NewParentStockLocationNameTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					If (_currentState.HasNoSalesOrderLineID) Then
						.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					If (_currentState.HasSuggestedStockLocationID) Then
						.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					End If

					' Without a sales order line, or once a suggested location exists, the
					' add-location button is hidden, not just made read-only.
					If (_currentState.HasNoSalesOrderLineID) Then
						.Main_AddStockLocationButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotAvailable
					End If

					If (_currentState.HasSuggestedStockLocationID) Then
						.Main_AddStockLocationButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotAvailable
					End If

					' The results appear on screen only after these Apply calls. Save is applied
					' last, which picks up any modal permission set earlier.
					.AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
					.LayerCountTextBox.ControlPermissions.ApplyPermissionType()
					.NewLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
					.NewParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
					.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
					.Main_AddStockLocationButton.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch DataEx As Common.Structures.ScreenDataException
				' Any failure while building the state sets the abort flag, and the screen then
				' closes through the critical-error path.
				_cfg.SetAbortAndClose(DataEx, DataEx.Message, DataEx.ParameterText, DataEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "RefreshState")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "RefreshState")
			Finally
				If (_cfg.IsAbortAndClose) Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

#End Region

#Region "Main Buttons"

  ''' <summary>
  ''' Saves only when the Save button is writable and the binder's pre-save step succeeds. After
  ''' that, the close and reset settings decide whether the dialog closes, the screen reloads, or
  ''' both happen.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
   With _cfg.Fields
    Dim result As Boolean = True
    Dim isValid As Boolean = True

    If (.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Writable) Then
     If (_cfg.DataBinder.Main_PreSave()) Then

      Try

       ' The actual save is done by the custom method. Its Success value decides everything that
       ' follows.
       _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
       If (_cfg.CustomMethodResult.HasMessage) Then
        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
       End If

       result = _cfg.CustomMethodResult.Success

      Catch ex As Exception
       ' When the save throws, the exception is logged and the method returns at once. The screen
       ' is not refreshed or closed, and the user's edits stay in the form.
       MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_DispatchOrderProcessing\SalesOrderLine_DispatchOrderProcessing.Editor\BusinessLogic.vb", "MainSaveButton_Click")
       Exit Sub
      End Try

      If (result And isValid) Then

       ' Setting DialogResult on a modal dialog starts the form closing. If close-on-save is off
       ' and reset-on-save is off too, the screen clears its initialised flag and reloads instead.
       If (_cfg.IsCloseOnSave) Then
        _cfg.DialogForm.DialogResult = DialogResult.OK ' Simulate Form Closing during a Save which will trigger the FORM CLOSING event

       ElseIf (Not _cfg.IsResetOnSave) Then
        _cfg.IsInitialised = False
        _cfg.Refresh()

       End If
      End If

      ' This block runs separately from the one above. When close-on-save and reset-on-save are
      ' both set, the DialogResult is set first and the screen still reloads here.
      If result And isValid Then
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
		''' Cancel does not check the dirty flag or ask for confirmation. It sets the Cancel result
		''' and closes the dialog straight away, so any unsaved edits are dropped.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = DialogResult.Cancel

				_cfg.DialogForm.Close()
			End With
		End Sub

#End Region

		' Other Methods...

		Friend Sub ApplyTrafficLight()
			' Colours the asset status box and the workflow type box from their traffic light IDs.
			With _cfg.Fields
				' The colours are first reset to an empty Color and the helper's fixed default
				' background. A box without a traffic light ID then keeps no colour from an
				' earlier call.
				.AssetStatusNameTextBox.ForeColor = New Color()
				.AssetStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)
				If .TrafficLightID.HasValue Then
					.AssetStatusNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
					.AssetStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
				End If
				' Applying the permission type again makes the read-only background that was just
				' set take effect on the control.
				.AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
				.WorkflowTypeNameTextBox.ForeColor = New Color()
				.WorkflowTypeNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)
				' The workflow type box follows the same pattern but uses its own traffic light
				' ID, so the two boxes can show different colours.
				If .WorkflowTypeTrafficlightID.HasValue Then
					.WorkflowTypeNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.WorkflowTypeTrafficlightID.Value)
					.WorkflowTypeNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.WorkflowTypeTrafficlightID.Value)
				End If
				.WorkflowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub
	End Class
End Namespace
