' Recomputes the check-in editor's state and turns it into per-control edit permissions for the
' sales order line check-in screen. RefreshState takes one snapshot from GetState into the shared
' _currentState field, then resets every listed control's state permission. It walks a fixed set
' of rules that mark controls ReadOnly or Hidden from that snapshot's flags, then applies the
' result to each control. Any failure is recorded on _cfg as an abort-and-close, and the Finally
' block hands the configuration to the main form's critical error handler whenever that abort flag
' is set.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security

Imports GALROREN.Common
Imports GALROREN.Common.Enumerations
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_CheckIn.Editor
    Partial Public Class BusinessLogic



        ''' <summary>
        ''' Rebuilds every control's permission from scratch on each call, so calling it twice with
        ''' the same state gives the same result. It returns nothing; its effect is entirely on the
        ''' ControlPermissions objects of the fields in _cfg.Fields and on the _currentState field.
        ''' </summary>
        Public Sub RefreshState()
            Try

                ' Every control below is reached through _cfg.Fields, so the method needs _cfg and
                ' its Fields to be set before it is called.
                With _cfg.Fields

                    ' The state is read once and stored in the _currentState field before any rule
                    ' runs, so all rules below test the same snapshot and the snapshot stays on
                    ' the class after this method ends. If GetState throws, no control has been
                    ' reset yet and control passes straight to the Catch blocks.
                    _currentState = GetState()

                    ' The rules below only ever assign ReadOnly or Hidden and never a less
                    ' restrictive value, so these resets are the only way a control locked by an
                    ' earlier refresh can become editable again. The same 26 controls are reset
                    ' here and applied at the end, so a new control needs a line in both lists.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .AssetSerialNoTextBox.ControlPermissions.ResetState()
                    .AssetTypeIDComboBox.ControlPermissions.ResetState()
                    .BadgeClientIDComboBox.ControlPermissions.ResetState()
                    .CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .DuplicateTextTextBox.ControlPermissions.ResetState()
                    .LabelClientIDComboBox.ControlPermissions.ResetState()
                    .ManufacturerIDComboBox.ControlPermissions.ResetState()
                    .ManufacturerSerialNoTextBox.ControlPermissions.ResetState()
                    .ManufactureYearComboBox.ControlPermissions.ResetState()
                    .ModuleSerialNoTextBox.ControlPermissions.ResetState()
                    .NoOfCapsTextBox.ControlPermissions.ResetState()
                    .RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .ReverseRepairYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .SIMIMEINoTextBox.ControlPermissions.ResetState()
                    .SIMRecoveredYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .StockCageStockLocationNameTextBox.ControlPermissions.ResetState()
                    .StockLayerStockLocationNameTextBox.ControlPermissions.ResetState()
                    .IsDuplicateCheckInCheckBox.ControlPermissions.ResetState()
                    .LayerCountTextBox.ControlPermissions.ResetState()
                    .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ResetState()
                    .AssetModelIDComboBox.ControlPermissions.ResetState()
                    .Main_AddPhotoButton.ControlPermissions.ResetState()
                    .Main_ClearPhotoButton.ControlPermissions.ResetState()
                    .Main_ViewPhotoButton.ControlPermissions.ResetState()
                    .Main_AddStockCageButton.ControlPermissions.ResetState()


                    'SET GENERAL WRITE PROTECT RULES

                    'READ ONLY

                    If _currentState.HasNoAssetMatchTypeID Then .AssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' Each rule sets a permission only when its flag is true, so several rules on
                    ' one control act as an OR. For example, AssetModelIDComboBox is read-only if
                    ' any of the three flags here holds (no match type, no asset type, no sales
                    ' order) and stays as reset only when all three are false.
                    If _currentState.HasNoAssetTypeID Then .AssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .AssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' This rule is the reverse of most rules in the block. The asset serial number
                    ' locks once an asset match type exists, while most asset detail fields lock
                    ' while there is none. So the serial number can be edited only before
                    ' matching, and those other fields only after it.
                    If _currentState.HasAssetMatchTypeID Then .AssetSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .AssetSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' Asset type locks once an asset ID is known, in addition to the usual match
                    ' type and sales order checks.
                    If _currentState.HasAssetID Then .AssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .AssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .AssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' Gas regulator check-in mode locks asset type here, and also manufacturer and
                    ' manufacture year below, regardless of the other flags.
                    If _currentState.SalesOrderMode_IsGasRegulatorCheckIn Then .AssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .BadgeClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .BadgeClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .BadgeClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' The Is...Req flags follow one pattern: a field that is not required by the
                    ' current state is locked, even when a sales order and match type are present.
                    If _currentState.IsNotBadgeClientReq Then .BadgeClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotCleanAtCheckInReq Then .CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .DuplicateTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .DuplicateTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' The duplicate text box needs the duplicate check-in flag as well as a sales
                    ' order and match type. The IsDuplicateCheckInCheckBox rule further down
                    ' checks only the sales order, so the text box follows whatever duplicate
                    ' value GetState captured.
                    If _currentState.IsNotDuplicateCheckIn Then .DuplicateTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .LabelClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .LabelClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .LabelClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotLabelClientReq Then .LabelClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.SalesOrderMode_IsGasRegulatorCheckIn Then .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .ManufacturerSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .ManufacturerSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .ManufacturerSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotManufacturerSerialNoReq Then .ManufacturerSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .ManufactureYearComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .ManufactureYearComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .ManufactureYearComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.SalesOrderMode_IsGasRegulatorCheckIn Then .ManufactureYearComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' The module serial number has five separate lock conditions. The first
                    ' depends on the chosen asset model (AssetModelID_HasNoModuleSerialNo), so
                    ' changing the model can lock this field even when every other condition
                    ' passes.
                    If _currentState.AssetModelID_HasNoModuleSerialNo Then .ModuleSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .ModuleSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .ModuleSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .ModuleSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotModuleSerialNoReq Then .ModuleSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .NoOfCapsTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .NoOfCapsTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .NoOfCapsTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotNoOfCapsReq Then .NoOfCapsTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotRepairAtCheckInReq Then .RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .ReverseRepairYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotReverseRepair Then .ReverseRepairYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .SIMIMEINoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' The IMEI box depends on another control's answer: when SIM recovered is
                    ' answered No, the IMEI box locks even with a valid sales order.
                    If _currentState.SIMRecoveredYNAnswerID_IsNo Then .SIMIMEINoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .SIMRecoveredYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotSIMRecoveredReq Then .SIMRecoveredYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' Stock cage entry also requires the screen to be valid, stock cage and layer
                    ' to be required, and the order not to be a disposal check-in with destroy and
                    ' auto destruction approved. Any one of these failing locks it.
                    If _currentState.IsNotScreenValid Then .StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotStockCageAndLayerReq Then .StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.SalesOrderMode_IsDisposalCheckInAndDestroyAndAutoDestructionApproved Then .StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' The stock layer shares the cage rules, plus one extra: in gas regulator mode
                    ' it locks when the stock cage location is not internal.
                    If _currentState.IsGasRegulatorAndNotStockCageStockLocationName_IsInternal Then .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotScreenValid Then .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotStockCageAndLayerReq Then .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.SalesOrderMode_IsDisposalCheckInAndDestroyAndAutoDestructionApproved Then .StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .IsDuplicateCheckInCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' Layer count locks once a suggested stock cage location exists and always in
                    ' gas regulator mode. These are on top of the match type, asset type, sales
                    ' order, screen validity and requirement checks it shares with the stock cage
                    ' fields.
                    If _currentState.HasSuggestedStockCageStockLocationID Then .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsGasRegulator Then .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotScreenValid Then .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotStockCageAndLayerReq Then .LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetMatchTypeID Then .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoAssetTypeID Then .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.HasNoSalesOrderID Then .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' As with layer count, the suggested parent location locks once a suggested
                    ' stock cage is present.
                    If _currentState.HasSuggestedStockCageStockLocationID Then .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotScreenValid Then .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.IsNotStockCageAndLayerReq Then .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' The save button is locked by one rule only, a missing sales order. Its value
                    ' is set here but applied last in the apply list.
                    If _currentState.HasNoSalesOrderID Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    'HIDDEN

                    If _currentState.IsNotCheckInPhotoReq Then .Main_AddPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    ' In the hidden group, add photo and clear photo are hidden by the same flag,
                    ' so they always appear or disappear together. View photo is also hidden when
                    ' there is no FileRefID, so it can be hidden while the other two are shown.
                    If _currentState.IsNotCheckInPhotoReq Then .Main_ClearPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.HasNoFileRefID Then .Main_ViewPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.IsNotCheckInPhotoReq Then .Main_ViewPhotoButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.HasNoAssetMatchTypeID Then .Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.HasNoAssetTypeID Then .Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    ' The add stock cage button hides when a suggested cage already exists, the
                    ' same flag that locks layer count and the suggested parent location. Unlike
                    ' those fields, it has no missing sales order rule.
                    If _currentState.HasSuggestedStockCageStockLocationID Then .Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.IsNotScreenValid Then .Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If _currentState.IsNotStockCageAndLayerReq Then .Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden


                    'APPLY OVERRIDES AND PERMISSIONS

                    .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                    ' These calls run only after every rule has been evaluated, so each control is
                    ' applied once with its final combined value rather than once per rule. A rule
                    ' placed after this block would not affect the control in this refresh.
                    .AssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .BadgeClientIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .DuplicateTextTextBox.ControlPermissions.ApplyPermissionType()
                    .LabelClientIDComboBox.ControlPermissions.ApplyPermissionType()
                    .ManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .ManufacturerSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                    .ManufactureYearComboBox.ControlPermissions.ApplyPermissionType()
                    .ModuleSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                    .NoOfCapsTextBox.ControlPermissions.ApplyPermissionType()
                    .RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .ReverseRepairYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .SIMIMEINoTextBox.ControlPermissions.ApplyPermissionType()
                    .SIMRecoveredYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .StockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                    .StockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                    .IsDuplicateCheckInCheckBox.ControlPermissions.ApplyPermissionType()
                    .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
                    .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
                    .AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddPhotoButton.ControlPermissions.ApplyPermissionType()
                    .Main_ClearPhotoButton.ControlPermissions.ApplyPermissionType()
                    .Main_ViewPhotoButton.ControlPermissions.ApplyPermissionType()
                    .Main_AddStockCageButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException carries extra detail, so its message, parameter text and
                ' user error message are all passed to SetAbortAndClose. A failure in GetState, a
                ' reset or an apply call skips the remaining steps, so some controls may be left
                ' reset but not applied.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                ' Any other exception is recorded with only the exception object, which still
                ' triggers the abort handling in Finally.
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally checks the abort flag on every exit, including runs that threw nothing.
                ' So an abort already set on _cfg before or during this call also routes to the
                ' main form's critical error handler.
                If _cfg.IsAbortAndClose Then
                    ' The whole configuration is handed to the main form, which handles the
                    ' critical error for this screen.
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

    End Class
End Namespace
