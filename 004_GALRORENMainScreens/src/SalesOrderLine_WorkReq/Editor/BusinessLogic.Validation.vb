' Decides what the editor lets the user do, based on the current field values.
' Main_RefreshControlPermissions uses the binder's dirty flag and Main_IsValid to set the modal
' permissions of the Save and Cancel buttons. GetState takes a snapshot of flags, and RefreshState
' turns that snapshot into read-only or hidden state permissions on the editable controls.
' MainSaveButton_Click runs the binder's pre-save and save, then PostSave for navigation, and then
' closes or reloads the dialog as the configuration asks. ApplyTrafficLight colours the two status
' boxes from their traffic light IDs.
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_WorkReq.Editor
Partial Public Class BusinessLogic

  ''' <summary>
  ''' Holds the dirty flag seen on the latest Main_RefreshControlPermissions call.
  ''' </summary>
  Private isPreviousDirtyState As Boolean

  ''' <summary>
  ''' Runs after every edit. Save is offered only when the form is dirty and every required field is
  ''' filled; for example, a dirty form with no layer name gets Hidden.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

    With _cfg.Fields
      Dim isCurrentDirtyState As Boolean = _cfg.DataBinder.IsDirty
      Dim isValid As Boolean = True

      If Not Main_IsValid() Then
        isValid = False
      End If

      If isCurrentDirtyState <> isPreviousDirtyState Then
        isPreviousDirtyState = isCurrentDirtyState
      End If

      ' The Main Save Button may be in Modal mode, so we need to check the dirty state and update
      ' its permissions to reflect the current state.
      If isCurrentDirtyState AndAlso isValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
      Else
        ' Catch all, just in case.
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
      End If

      ' The Main Cancel Button may be in Modal mode, so we need to check the dirty state and update
      ' its permissions to reflect the current state.
      If Not isCurrentDirtyState Then
        ' A clean form gets the button's own caption back, and a dirty form shows Cancel instead.
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      ' Cancel stays editable in every case, so the dialog can always be left.
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

    End With
  End Sub

  ''' <summary>
  ''' Returns True only when both location names are set and every answer whose requirement flag is
  ''' True has a value. For example, IsNoOfCapsReq True with an empty caps box returns False, but
  ''' the same empty box with IsNoOfCapsReq False passes.
  ''' </summary>
  Public Function Main_IsValid() As Boolean

    With _cfg.Fields
      ' The cage and layer names are required whatever the requirement flags say.
      If .StockCageStockLocationNameTextBox.Value Is Nothing Then
        Return False
      End If
      If .StockLayerStockLocationNameTextBox.Value Is Nothing Then
        Return False
      End If
      If .IsCleanAtCheckInReq = True _
      AndAlso .CleanAtCheckInYNAnswerIDComboBox.SelectedValue Is Nothing Then
        Return False
      End If
      If .IsNoOfCapsReq = True _
      AndAlso .NoOfCapsTextBox.Value Is Nothing Then
        Return False
      End If
      If .IsRepairAtCheckInReq = True _
      AndAlso .RepairAtCheckInYNAnswerIDComboBox.SelectedValue Is Nothing Then
        Return False
      End If
      If .IsReverseRepairReq = True _
      AndAlso .ReverseRepairYNAnswerIDComboBox.SelectedValue Is Nothing Then
        Return False
      End If
      Return True
    End With

  End Function

  ''' <summary>
  ''' Builds the snapshot that RefreshState reads. The line-ID flags are plain null checks, so
  ''' presence and absence come through as separate arguments. The gas-regulator combination also
  ''' needs a cage name and the cage's internal flag to match False.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      ' Not binds looser than IsNot, so this first argument is True exactly when SalesOrderLineID
      ' is Nothing.
      Return New State(Not .SalesOrderLineID IsNot Nothing,
                        .SalesOrderLineID IsNot Nothing,
                        .SalesOrderLineID Is Nothing,
                        .PrevNoOfCaps IsNot Nothing,
                        .SalesOrderLineID IsNot Nothing,
                        .SuggestedStockCageStockLocationID IsNot Nothing,
                        GeneralHelpers.ExactMatch(.IsGasRegulator, True),
                        GeneralHelpers.ExactMatch(.IsGasRegulator, True) _
                          AndAlso .StockCageStockLocationNameTextBox.Value IsNot Nothing _
                          AndAlso GeneralHelpers.ExactMatch(.StockCageStockLocationName_IsInternal, False),
                        GeneralHelpers.ExactMatch(.IsCleanAtCheckInReq, False),
                        GeneralHelpers.ExactMatch(.IsNoOfCapsReq, False),
                        GeneralHelpers.ExactMatch(.IsRepairAtCheckInReq, False),
                        GeneralHelpers.ExactMatch(.IsReverseRepairReq, False))
    End With
  End Function

  ''' <summary>
  ''' Must run again whenever the line ID, the requirement flags, the gas-regulator flag or the cage
  ''' name change, because GetState reads all of them.
  ''' </summary>
  Public Sub RefreshState()

    Try

      With _cfg.Fields

        _currentState = GetState()
        ' Every state permission is reset first, so a restriction from an earlier call is dropped
        ' once its condition clears.
        .MainSaveButton.ControlPermissions.ResetState()
        .AssetSerialNoTextBox.ControlPermissions.ResetState()
        .LayerCountTextBox.ControlPermissions.ResetState()
        .StockCageStockLocationNameTextBox.ControlPermissions.ResetState()
        .StockLayerStockLocationNameTextBox.ControlPermissions.ResetState()
        .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ResetState()
        .CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.ResetState()
        .NoOfCapsTextBox.ControlPermissions.ResetState()
        .RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.ResetState()
        .ReverseRepairYNAnswerIDComboBox.ControlPermissions.ResetState()
        .Main_AddStockCageButton.ControlPermissions.ResetState()

        ' Each rule only tightens a control, to ReadOnly or Hidden, and none loosens one. So the
        ' order of the checks doesn't matter and any one match is enough; for example, the caps
        ' box is read-only with no line ID, with a previous caps count, or when caps aren't
        ' required.
        If _currentState.HasSalesOrderLineID Then
          .AssetSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsNotCleanAtCheckInReq Then
          .CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasNoSalesOrderLineID Then
          .NoOfCapsTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasPrevNoOfCaps Then
          .NoOfCapsTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsNotNoOfCapsReq Then
          .NoOfCapsTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsNotRepairAtCheckInReq Then
          .RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsNotReverseRepairReq Then
          .ReverseRepairYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasNoSalesOrderLineID Then
          .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasSuggestedStockCageStockLocationID Then
          .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsGasRegulator Then
          .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasNoSalesOrderLineID Then
          .StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasNoSalesOrderLineID Then
          .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsGasRegulatorAndNotStockCageStockLocationName_IsInternal Then
          .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasNoSalesOrderLineID Then
          .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasSuggestedStockCageStockLocationID Then
          .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasNoSalesOrderLineID Then
          ' The add-cage button is hidden, not made read-only, when there is no line or a
          ' suggested cage already exists.
          .Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
        End If
        If _currentState.HasSuggestedStockCageStockLocationID Then
          .Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
        End If

        ' The state permissions reach the controls only here, so these calls must come after every
        ' rule above.
        .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
        .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
        .StockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
        .CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .NoOfCapsTextBox.ControlPermissions.ApplyPermissionType()
        .RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .ReverseRepairYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .Main_AddStockCageButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex As Common.Structures.ScreenDataException
      ' A screen data exception passes its message, parameter text and user message on to the
      ' abort; any other exception passes only itself.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "RefreshState")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "RefreshState")

    Finally
      ' The abort flag is checked even after a clean run, so an abort set earlier still triggers
      ' the critical error handling.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Does nothing unless Save's permission is Edit and the pre-save passes. After a successful save
  ''' the steps run in this order: close or reload, then PostSave, then any reset-on-save refresh.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

    Dim proceed As Boolean = True
    Dim updateCabasDone As Boolean = False

    With _cfg.Fields

      If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso _cfg.DataBinder.Main_PreSave() Then
        Dim result As Boolean = _cfg.DataBinder.Main_Save()

        If result Then
          updateCabasDone = True
        End If

        If result And proceed Then
          ' Close-on-save takes priority. Otherwise a form that isn't reset on save reloads with
          ' the saved SalesOrderLineID copied into the spawn parameters.
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = DialogResult.OK
          Else
            If _cfg.IsResetOnSave Then
            Else
              _cfg.IsInitialised = False
              _cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID
              _cfg.Refresh()
            End If
          End If
        End If

        ' PostSave runs only after a successful save, and before any reset-on-save refresh.
        If updateCabasDone Then
          _cfg.BusinessLogic.PostSave()
        End If

        If result And proceed Then
          ' This refresh runs even when close-on-save has just set OK, and unlike the reload above
          ' it doesn't copy SalesOrderLineID into the spawn parameters.
          If _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If

      End If

    End With

  End Sub

  Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)

    With _cfg.Fields
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()

    End With

  End Sub

  ''' <summary>
  ''' For each status box, the colours are reset to defaults first, so a line without a traffic
  ''' light ID doesn't keep the colours of the previous line. The permission type is then applied
  ''' again after the colours change.
  ''' </summary>
  Friend Sub ApplyTrafficLight()

    With _cfg.Fields
      .AssetStatusNameTextBox.ForeColor = Nothing
      .AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
      If .TrafficLightID.HasValue Then
        .AssetStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
        .AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
      End If
      .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
      .WorkFlowTypeNameTextBox.ForeColor = Nothing
      .WorkFlowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
      If .WorkflowTypeTrafficLightID.HasValue Then
        .WorkFlowTypeNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.WorkflowTypeTrafficLightID.Value)
        .WorkFlowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.WorkflowTypeTrafficLightID.Value)
      End If
      .WorkFlowTypeNameTextBox.ControlPermissions.ApplyPermissionType()

    End With
  End Sub


  ''' <summary>
  ''' Returns False when next-screen navigation fails, showing its user message if there is one, and
  ''' True otherwise.
  ''' </summary>
  Friend Function PostSave() As Boolean
    Dim result As Boolean = True

    With _cfg.Fields
      Dim customResult As Common.Structures.ICustomMethodResult

      customResult = _cfg.CustomMethods.NextScreenNavigation(Nothing, Nothing)
      If Not customResult.Success Then
        result = False
        If customResult.HasMessage Then
          MessageBoxHelper.ShowOK(customResult.UserMessage, False)
        End If
      End If
    End With

    Return result
  End Function

End Class
End Namespace
