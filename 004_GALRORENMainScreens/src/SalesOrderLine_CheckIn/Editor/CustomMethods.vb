' Drives an editor screen for checking in one asset against a sales order, adding screen-specific
' handling for serial entry, photo capture, stock cage choice, cancel, save and navigation to the
' next screen. Entering a serial runs a fixed chain: a pre-check-in lookup, then a match-type
' lookup that fills the type, model and manufacturer controls, then a service-contract lookup that
' sets many required-field flags, then a suggested stock cage lookup. Every step reads and writes
' the shared field set held by the configuration and hands results to the business-logic object,
' which refreshes state and permissions. Each handler returns a success, cancel or error result,
' and each step stops the chain on the first failure.
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Models
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.StockLocationLabel_StockCage.Custom
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.AssetServiceItem.Details
Imports GALROREN.Main.Screens.SalesOrderLine_WorkReq.Editor

Namespace SalesOrderLine_CheckIn.Editor
''' <summary>
''' Screen-specific handlers for the check-in editor; all state lives in the configuration's fields,
''' so these methods hold almost nothing of their own.
''' </summary>
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Gives access to the screen's fields, business logic, data binder and focus helpers; set once
    ''' in the constructor and used by every method.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Guard read by SetServiceContractID. It starts False, so the service-contract lookup does
    ''' nothing until a match lookup started from the serial or duplicate-text box has filled the
    ''' combos. It is dropped to False again while those combos are being filled, so any handler
    ''' that reaches SetServiceContractID during that fill returns at once instead of looking up a
    ''' half-set combination.
    ''' </summary>
    Private isAssetMatchTypeLookUpComplete As Boolean

    ''' <summary>
    ''' Only stores the configuration; no lookups run until the handlers are called.
    ''' </summary>
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Handles Enter by looking at the control that would get focus next from the sender. When that
    ''' control is one of the three Y/N combos and already holds a value, the clean-at-check-in
    ''' combo is set as the origin for the main form's next focus move. In every other case,
    ''' including when no next control exists and the name is Nothing, a Tab key press is simulated.
    ''' </summary>
    Friend Sub EnterKeyPressed(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' The null-conditional operator yields Nothing when there is no next control, which
            ' matches no named case and falls to Case Else.
            Select Case _cfg.GetNextControl(CType(sender, Control), True)?.Name
                Case .ReverseRepairYNAnswerIDComboBox.Name
                    If .ReverseRepairYNAnswerIDComboBox.SelectedValue.HasValue Then
                        MainForm.SelectNextControlFrom = .CleanAtCheckInYNAnswerIDComboBox
                    End If
                Case .RepairAtCheckInYNAnswerIDComboBox.Name
                    If .RepairAtCheckInYNAnswerIDComboBox.SelectedValue.HasValue Then
                        MainForm.SelectNextControlFrom = .CleanAtCheckInYNAnswerIDComboBox
                    End If
                Case .CleanAtCheckInYNAnswerIDComboBox.Name
                    If .CleanAtCheckInYNAnswerIDComboBox.SelectedValue.HasValue Then
                        MainForm.SelectNextControlFrom = .CleanAtCheckInYNAnswerIDComboBox
                    End If
                Case Else
                    MainForm.SendTabKeyPress(sender, e)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Runs the serial lookup chain once the serial box has been validated. A pending cancel skips
    ''' everything, so no database lookups run while the screen is being closed.
    ''' </summary>
    Friend Function AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            If _cfg.IsCancelButtonActive Then
                Return New CustomMethodCancel
            End If

            ' An empty serial returns success without touching any other field or refreshing
            ' state.
            If .AssetSerialNoTextBox.Value IsNot Nothing Then
                ' The pre-check-in lookup runs first and sets the return reason and work
                ' requirement flag that the service contract and stock cage lookups read. The
                ' match lookup then fills the type and model combos that the gas regulator check
                ' below reads.
                Dim result = GetAssetPreCheckIn(.AssetSerialNoTextBox, e)
                If Not result.Success Then
                    Return result
                End If

                ' Called with the serial box as sender, so the match lookup also fills the type,
                ' model, manufacturer and serial controls from the matched composite values.
                result = SetAssetMatchTypeID(.AssetSerialNoTextBox, e)
                If Not result.Success Then
                    Return result
                End If

                ' for Gas Reg check in, only allow Regulators of any type
                If .SalesOrderMode_IsGasRegulatorCheckIn Then
                    ' The type combo is checked only after the match lookup has had the chance to
                    ' fill it; an empty type passes this test and goes on to the default branch
                    ' below.
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing AndAlso
                        .AssetTypeIDComboBox.SelectedValue <> Global.GALROREN.Common.DAL.Constants.Enums.AssetType.GasRegulator Then

                        ' if an invalid Asset Type has been selected, prevent check-in
                        Dim InvalidMessage = "Only Gas Regulators can be checked in while in Gas Regulator Check In mode"
                        ' The wrong type leads to a message and a cancel of the screen, but the
                        ' method still returns success so validation does not raise a second error
                        ' on top.
                        MessageBoxHelper.ShowOK(InvalidMessage, False)
                        _cfg.BusinessLogic.CancelButton_Click(sender, e)
                        Return New CustomMethodSuccess
                    Else
                        ' Defaults are applied only when the model is empty, so a type already
                        ' chosen by the match lookup keeps its own model.
                        If .AssetModelIDComboBox.SelectedValue Is Nothing Then
                            ' default to fixed Asset Type & Model values for Gas Regulators if none was selected
                            .AssetTypeIDComboBox.SelectedValue = CInt(Global.GALROREN.Common.DAL.Constants.Enums.AssetType.GasRegulator)
                            .AssetModelIDComboBox.SelectedValue = CInt(Global.GALROREN.Common.DAL.Constants.Enums.AssetModel.DomesticRegulator)
                        End If
                    End If
                End If

                ' Refreshes state once after all lookups, so the screen reflects the final values
                ' of the chain.
                _cfg.BusinessLogic.RefreshState()
            End If
        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Chooses how much to recompute after the asset type changes. An unknown or external match
    ''' type reruns the full match lookup, which itself ends in the service-contract lookup; any
    ''' other known match type only needs the service contract refreshed; a null match type runs
    ''' neither. The reverse-repair handler is called in every case.
    ''' </summary>
    Friend Function AssetTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            If .AssetMatchTypeID = Global.GALROREN.Common.DAL.Constants.Enums.AssetMatchType.Unknown OrElse
                .AssetMatchTypeID = Global.GALROREN.Common.DAL.Constants.Enums.AssetMatchType.ExternalModuleMatch OrElse
                .AssetMatchTypeID = Global.GALROREN.Common.DAL.Constants.Enums.AssetMatchType.ExternalSIMMatch OrElse
                .AssetMatchTypeID = Global.GALROREN.Common.DAL.Constants.Enums.AssetMatchType.ExternalServiceItemMatch Then

                ' The sender here is the type combo, so the match lookup will not overwrite the
                ' combos it was called from.
                Dim result = SetAssetMatchTypeID(sender, e)
                If Not result.Success Then
                    Return result
                End If
            ElseIf .AssetMatchTypeID IsNot Nothing Then
                Dim result = SetServiceContractID(sender, e)
                If Not result.Success Then
                    Return result
                End If
            End If

            _cfg.BusinessLogic.IsReverseRepair_TextChanged(sender, e)
        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Captures a photo, uploads it and records the file reference on the screen. The three photo
    ''' buttons are set to access denied before capture and set back to write access on every exit
    ''' path, so a new exit path must also restore them or the buttons stay locked.
    ''' </summary>
    Friend Function Main_AddPhotoButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' this occurs outside of Main_AddPhotoButton_Click(),
            ' as RalnoRo throws a RalnoRo.WinForms.Controls.Base.BaseControl / Accessed Denied error otherwise
            SetPhotoButtonRuntimePermission(isAccessDenied:=True)

            ' A failed capture is reported as an error; a capture the user cancelled is reported
            ' as a cancel without an error message.
            Dim cameraCaptureResult = CameraHelper.CameraCapture(CameraHelper.CaptureType.Photo)

            If Not cameraCaptureResult.Success Then
                SetPhotoButtonRuntimePermission(isAccessDenied:=False)
                Return New CustomMethodError(cameraCaptureResult.ErrorMessage)
            End If

            If cameraCaptureResult.IsCancelled Then
                SetPhotoButtonRuntimePermission(isAccessDenied:=False)
                Return New CustomMethodCancel
            End If

            ' Only a critical upload error stops here; any other outcome goes on to store the
            ' returned file reference.
            Dim uploadResult = FileUploadHelper.UploadFile(cameraCaptureResult.FilePath, CInt(Global.GALROREN.Common.DAL.Constants.Enums.FileSubType.CheckInPhoto),
                                                                                   .ConsignmentClientID, "Manual Asset Check In Photo", Nothing, True, Nothing)
            If uploadResult.IsCriticalError Then
                SetPhotoButtonRuntimePermission(isAccessDenied:=False)
                Return New CustomMethodError("An error occurred while uploading the file, please try again.")
            End If

            .FileRefID = uploadResult.FileRefID
            ' Marking the photo as present matters beyond display: the checkbox value is one of
            ' the inputs to the suggested stock cage lookup below.
            .HasCheckInPhotoCheckBox.IsChecked = True

            SetPhotoButtonRuntimePermission(isAccessDenied:=False)

            ' The suggested cage is recomputed because the photo flag has just changed; its
            ' failure is returned before the state refresh and focus move.
            Dim setSuggestedStockLocationNameResult = SetSuggestedStockLocationName(sender, e)
            If Not setSuggestedStockLocationNameResult.Success Then
                Return setSuggestedStockLocationNameResult
            End If

            _cfg.BusinessLogic.RefreshState()
            ' Moves focus to the view button so the new photo can be checked next.
            _cfg.SelectNextControl(_cfg.Fields.Main_ViewPhotoButton, True)
        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Removes the photo reference and clears the flag, then recomputes the suggested cage, since
    ''' the photo flag is an input to that lookup, and refreshes state.
    ''' </summary>
    Friend Function Main_ClearPhotoButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            .FileRefID = Nothing
            .HasCheckInPhotoCheckBox.IsChecked = False

            Dim setSuggestedStockLocationNameResult = SetSuggestedStockLocationName(sender, e)
            If Not setSuggestedStockLocationNameResult.Success Then
                Return setSuggestedStockLocationNameResult
            End If

            _cfg.BusinessLogic.RefreshState()
        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Looks up the scanned stock cage and, for a cage that is not internal, saves straight away.
    ''' Only gas regulators reach the search; every other asset returns success at once.
    ''' </summary>
    Friend Function StockCageStockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' break early if no Stock Cage Stock Location Name is to be searched for
            If Not .IsGasRegulator = True Then
                Return New CustomMethodSuccess
            End If

            ' Both the entered cage name and the gas regulator flag must be present before the
            ' search runs.
            If .StockCageStockLocationNameTextBox.Value IsNot Nothing AndAlso
                .IsGasRegulator IsNot Nothing Then

                Dim result = APSV.DataLayer.StockLocation_StockCageSearch.Get(CStr(.StockCageStockLocationNameTextBox.Value))
                ' More than one matching row is reported as an error; no rows means the name
                ' matched nothing and the method returns success without changing anything.
                If Not result.Success Then Return New CustomMethodError(result)
                If Not result.IsEmpty AndAlso Not result.IsSingleRow Then
                    Return New CustomMethodSingleRowDataError(result)
                End If

                If Not result.IsEmpty Then
                    ' The internal flag is stored before the refresh so the refresh can use it.
                    .StockCageStockLocationName_IsInternal = result.Data.Rows(0).Field(Of Boolean)(StockLocation_StockCageSearch.Fields.IsInternal)

                    ' Check In area will 'drop through'
                    _cfg.BusinessLogic.RefreshState()

                    ' all stock cages > check in area will be internal
                    If Not .StockCageStockLocationName_IsInternal Then
                        ' For a cage that is not internal, the layer box is given the value 1 and
                        ' the save runs at once; for an internal cage the layer box is cleared and
                        ' the user continues.
                        _cfg.Fields.StockLayerStockLocationNameTextBox.Value = 1
                        _cfg.BusinessLogic.MainSaveButton_Click(sender, e)
                    Else
                        _cfg.Fields.StockLayerStockLocationNameTextBox.Value = Nothing
                    End If
                End If
            End If
        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Runs before the screen cancels. Only a screen opened for a reverse-repair child asset asks
    ''' anything; any other screen returns success and cancels normally.
    ''' </summary>
    Friend Function PreCancel() As ICustomMethodResult
        With _cfg.Fields
            If .ReverseRepairParentAssetInstanceID IsNot Nothing Then
                ' check if repair child asset - if repair child asset, present user with message if to undo the separation

                Dim result = APSV.DataLayer.AssetInstance.Get(.ReverseRepairParentAssetInstanceID)
                If Not result.Success Then Return New CustomMethodError(result)
                If Not result.IsSingleRow Then Return New CustomMethodSingleRowDataError(result)

                Dim ReverseRepairChildAssetType = result.Data.Rows(0).Field(Of String)(AssetInstance.Fields.ReverseRepairChildAssetType)
                Dim AssetTypeName = result.Data.Rows(0).Field(Of String)(AssetInstance.Fields.AssetTypeName)
                Dim AssetSerialNo = result.Data.Rows(0).Field(Of String)(AssetInstance.Fields.AssetSerialNo)

                ' must check in child asset
                If MessageBoxHelper.ShowYesNo($"Are you sure you want to cancel Check In of this child {ReverseRepairChildAssetType} Asset?") =
                    DialogResult.No Then
                    ' Answering No to the first prompt returns a cancel result, which stops the
                    ' screen's own cancel.
                    Return New CustomMethodCancel
                End If

                ' set Reverse Repair to No on the parent asset?
                If MessageBoxHelper.ShowYesNo($"Do you want to undo this {ReverseRepairChildAssetType} separation?{vbNewLine}{vbNewLine}This will set 'Reverse Repair?' to No on {AssetTypeName} {AssetSerialNo}") =
                    DialogResult.Yes Then

                    ' Only a Yes to the second prompt updates the parent; a No still lets the
                    ' cancel go ahead and leaves the parent as it is.
                    Dim updateResult = APSV.DataLayer.AssetInstance_UpdateReverseRepairYNAnswerID.Execute(.ReverseRepairParentAssetInstanceID)
                    ' A failed update is returned as an error, so the cancel does not complete.
                    If Not updateResult.Success Then
                        Return New CustomMethodError(updateResult)
                    End If
                End If
            End If
        End With

        Return New CustomMethodSuccess
    End Function

#Region "InternalFunctions"

    ''' <summary>
    ''' Sub-Title used when the screen's window is maximized
    ''' </summary>
    Friend Function GetScreenSubTitle() As String
        ' For example, a pallet named P12 and a client named Acme give "P12 - Acme"; an empty
        ' value leaves its side of the dash blank.
        With _cfg.Fields
            Return $"{.DeliveryPalletStockLocationName} - {.ConsignmentClientName}"
        End With
    End Function

    ''' <summary>
    ''' Loads pre-check-in data for the serial, consignment client and reverse-repair parent. It
    ''' must run before the match and service-contract lookups, because it sets the return reason
    ''' that the suggested cage lookup uses and the work-requirement flag that controls the default
    ''' Y/N answers.
    ''' </summary>
    Private Function GetAssetPreCheckIn(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            Dim result = APSV.DataLayer.AssetPreCheckInItem_Search.Get(CStr(.AssetSerialNoTextBox.Value),
                .ConsignmentClientID, .ReverseRepairParentAssetInstanceID)

            If Not result.Success Then
                Return New CustomMethodError(result)
            End If

            ' Values are taken only from exactly one row; no rows and several rows are both
            ' treated as no pre-check-in record and reset the fields, without raising an error.
            If GeneralHelpers.IsSingleRow(result.Data) Then
                .ReturnReasonID = result.Data.Rows(0).Field(Of Integer?)(AssetPreCheckInItem_Search.Fields.ReturnReasonID)
                .ReturnReasonNameTextBox.Value = result.Data.Rows(0).Field(Of String)(AssetPreCheckInItem_Search.Fields.ReturnReasonName)
                .WorkReqAtCheckInYNAnswerID_IsYes = result.Data.Rows(0).Field(Of Boolean)(AssetPreCheckInItem_Search.Fields.WorkReqAtCheckInYNAnswerIsYes)
            Else
                .ReturnReasonID = Nothing
                .ReturnReasonNameTextBox.Value = Nothing
                .WorkReqAtCheckInYNAnswerID_IsYes = False
            End If

            Return New CustomMethodSuccess
        End With
    End Function

    ''' <summary>
    ''' Finds how the entered serial matches the sales order and loads the matched asset's ids and
    ''' composite values into the fields. A missing sales order id is an error, because the lookup
    ''' needs it. The method always ends by calling SetServiceContractID, which does its own work
    ''' only once the guard flag is set.
    ''' </summary>
    Friend Function SetAssetMatchTypeID(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            If .SalesOrderID Is Nothing Then
                Return New CustomMethodError("SalesOrderID is NULL")
            End If

            Dim result = APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.Get(CStr(.AssetSerialNoTextBox.Value),
                                                                      .AssetTypeIDComboBox.SelectedValue,
                                                                      .BadgeClientIDComboBox.SelectedValue,
                                                                      .LabelClientIDComboBox.SelectedValue,
                                                                      .SalesOrderID,
                                                                      .DuplicateTextTextBox.Value,
                                                                      Nothing)

            If Not result.Success Then
                Return New CustomMethodError(result)
            End If

            ' More than one row is an error; an empty result sets nothing, so the fields keep the
            ' values of the previous lookup, and the method still goes on to the service-contract
            ' step.
            If Not result.IsEmpty AndAlso Not result.IsSingleRow Then
                Return New CustomMethodSingleRowDataError(result)
            End If

            If result.IsSingleRow Then
                .AssetMatchTypeID = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.AssetMatchTypeID)
                .AssetMatchTypeNameTextBox.Value = result.Data.Rows(0).Field(Of String)(SalesOrderLine_AssetMatchTypeID.Fields.AssetMatchTypeName)
                .AssetMatchTypeTrafficLightID = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.TrafficLightID)
                ' Called right after the traffic light id is set, so the traffic light reflects
                ' the new match.
                _cfg.BusinessLogic.ApplyTrafficLight()

                .AssetID = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.AssetID)
                .SalesOrderLineID = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.SalesOrderLineID)
                .CompositeConsignmentClientID = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.CompositeConsignmentClientID)
                .CompositeSalesOrderID = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.CompositeSalesOrderID)
                .SuggestedOwnerClientID = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.SuggestedOwnerClientID)

                ' if called from the Asset Serial No or Duplicate Text, pre-populate the Combobox controls with the composite values
                If sender.name = .AssetSerialNoTextBox.Name OrElse
                    sender.name = .DuplicateTextTextBox.Name Then

                    ' Holds the service-contract lookup off while the combos change one by one, so
                    ' it cannot run against a mix of old and new values.
                    isAssetMatchTypeLookUpComplete = False

                    .AssetTypeIDComboBox.SelectedValue = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.CompositeAssetTypeID)
                    .AssetModelIDComboBox.SelectedValue = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.CompositeAssetModelID)
                    .ManufacturerIDComboBox.SelectedValue = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.CompositeManufacturerID)
                    .ManufactureYearComboBox.SelectedValue = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_AssetMatchTypeID.Fields.CompositeManufactureYear)
                    .ManufacturerSerialNoTextBox.Value = result.Data.Rows(0).Field(Of String)(SalesOrderLine_AssetMatchTypeID.Fields.AssetID_ManufacturerSerialNo)
                    .ModuleSerialNoTextBox.Value = result.Data.Rows(0).Field(Of String)(SalesOrderLine_AssetMatchTypeID.Fields.AssetID_ModuleSerialNo)

                    ' From here on, SetServiceContractID will run; this also covers the first
                    ' lookup, when the flag was still at its initial False.
                    isAssetMatchTypeLookUpComplete = True
                End If

                ' for Reverse Repair parent child asset, place " *CHILD*" at the end of the Match Type Name
                If .ReverseRepairParentAssetInstanceID IsNot Nothing Then
                    ' The name was just set from the row, so the tag is added once per lookup: a
                    ' match name "Exact" is shown as "Exact *CHILD*".
                    .AssetMatchTypeNameTextBox.Value += " *CHILD*"
                End If
            End If

            Dim additionalResult = SetServiceContractID(sender, e)
            If Not additionalResult.Success Then
                Return additionalResult
            End If
        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Function called from CustomMethods.AssetTypeIDComboBox_SelectedValueChanged()
    ''' </summary>
    Friend Function SetServiceContractID(sender As Object, e As EventArgs) As ICustomMethodResult
        ' Loads the service contract for the current type, model, manufacturer, year and match,
        ' then sets every required-field flag from it and passes each flag to its business-logic
        ' handler. It also fixes the owner client, fills default Y/N answers, may start photo
        ' capture, and ends with the suggested cage lookup. It is skipped until a match lookup has
        ' filled the combos, and a null match type at that point is an error.
        With _cfg.Fields
            If Not isAssetMatchTypeLookUpComplete Then
                Return New CustomMethodSuccess
            End If

            If .AssetMatchTypeID Is Nothing Then
                Return New CustomMethodError("AssetMatchTypeID is NULL")
            End If

            Dim result = APSV.DataLayer.SalesOrderLine_ServiceContractID.Get(.AssetModelIDComboBox.SelectedValue,
                                                                             .AssetSerialNoTextBox.Value,
                                                                             .AssetTypeIDComboBox.SelectedValue,
                                                                             .ManufacturerIDComboBox.SelectedValue,
                                                                             .SalesOrderLineID,
                                                                             .ManufactureYearComboBox.SelectedValue,
                                                                             .CompositeSalesOrderID,
                                                                             .AssetMatchTypeID,
                                                                             .SuggestedOwnerClientID,
                                                                             Nothing)
            If Not result.Success Then
                Return New CustomMethodError(result)
            End If

            ' More than one row is an error; the values below are read from the first row of the
            ' result.
            If Not result.IsEmpty AndAlso Not result.IsSingleRow Then
                Return New CustomMethodSingleRowDataError(result)
            End If

            .ServiceContractID = result.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_ServiceContractID.Fields.ServiceContractID)
            .ModelGroupNameTextBox.Value = result.Data.Rows(0).Field(Of String)(SalesOrderLine_ServiceContractID.Fields.ModelGroupName)

            .IsAssetModelReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsAssetModelReq)
            .IsManufacturerReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsManufacturerReq)
            .IsManufactureYearReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsManufactureYearReq)
            .IsManufacturerSerialNoReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsManufacturerSerialNoReq)
            .IsModuleSerialNoReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsModuleSerialNoReq)
            .IsNoOfCapsReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsNoOfCapsReq)
            .IsCleanAtCheckInReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsCleanAtCheckInReq)
            .IsRepairAtCheckInReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsRepairAtCheckInReq)
            .IsCheckInPhotoReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsCheckInPhotoReq)
            .IsAutoDestructionApprovedOnCheckIn = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsAutoDestructionApprovedOnCheckIn)
            .IsSIMRecoveryAtDestruction = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsSIMRecoveryAtDestruction)
            .IsTriageRefurbishment = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsTriageRefurbishment)
            .IsBadgeClientReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsBadgeClientReq)
            .IsLabelClientReq = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsLabelClientReq)
            .IsServiceContractLookupComplete = result.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_ServiceContractID.Fields.IsServiceContractLookupComplete)

            ' Is Asset Stock Cage Stock Location & Scan & Sort Stock Layer Stock Location Req?
            If .SalesOrderMode_IsDisposalCheckInAndDestroy IsNot Nothing AndAlso
                .SalesOrderMode_IsDisposalCheckInAndDestroy = True AndAlso
                .IsAutoDestructionApprovedOnCheckIn = True Then
                .IsStockCageAndLayerReq = False

                If .IsSIMRecoveryAtDestruction Then
                    .IsSIMRecoveredReq = True
                Else
                    .IsSIMRecoveredReq = False
                End If
            ElseIf .SalesOrderMode_IsTriageCheckInAndProcess IsNot Nothing AndAlso
                .SalesOrderMode_IsTriageCheckInAndProcess = True AndAlso
                .IsTriageRefurbishment = True Then
                .IsStockCageAndLayerReq = False
                .IsSIMRecoveredReq = False
            Else
                .IsStockCageAndLayerReq = True
                .IsSIMRecoveredReq = False
            End If

            ' The flags were set in code rather than by the user, so each handler is called
            ' explicitly to bring dependent controls in line; the cage and SIM handlers run first,
            ' before the contract and field flags.
            _cfg.BusinessLogic.IsStockCageAndLayerReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsSIMRecoveredReq_TextChanged(sender, e)

            _cfg.BusinessLogic.ServiceContractID_TextChanged(sender, e)
            _cfg.BusinessLogic.IsAssetModelReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsManufacturerReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsManufactureYearReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsManufacturerSerialNoReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsModuleSerialNoReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsNoOfCapsReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsCleanAtCheckInReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsRepairAtCheckInReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsCheckInPhotoReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsBadgeClientReq_TextChanged(sender, e)
            _cfg.BusinessLogic.IsLabelClientReq_TextChanged(sender, e)

            ' implement asset type & model Control Permissions
            _cfg.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            ' When the contract says a photo is not needed (flag False), any captured photo is
            ' dropped.
            If .IsCheckInPhotoReq <> True Then
                .FileRefID = Nothing
                .HasCheckInPhotoCheckBox.IsChecked = False
            End If

            ' Owner is set only once the contract lookup reports itself complete. A known match
            ' that is not a repatriation takes the consignment client; a repatriation takes the
            ' suggested owner; otherwise an owner already set is cleared. Every change is passed
            ' to the owner handler.
            If .IsServiceContractLookupComplete = True Then
                If .AssetMatchTypeID <> Global.GALROREN.Common.DAL.Constants.Enums.AssetMatchType.Unknown AndAlso
                    .IsRepatriation <> True Then

                    .CompositeOwnerClientID = .CompositeConsignmentClientID
                    _cfg.BusinessLogic.CompositeOwnerClientID_TextChanged(sender, e)
                ElseIf .IsRepatriation Then
                    .CompositeOwnerClientID = .SuggestedOwnerClientID
                    _cfg.BusinessLogic.CompositeOwnerClientID_TextChanged(sender, e)
                ElseIf .CompositeOwnerClientID IsNot Nothing Then
                    .CompositeOwnerClientID = Nothing
                    _cfg.BusinessLogic.CompositeOwnerClientID_TextChanged(sender, e)
                End If
            End If

            ' Default answers are filled only when the pre-check-in record did not ask for work at
            ' check-in. Each of the three Y/N combos that is required (its flag True) and still
            ' empty is set to No; an answer already given is kept.
            If .WorkReqAtCheckInYNAnswerID_IsYes <> True Then
                If .IsReverseRepair <> False AndAlso .ReverseRepairYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .ReverseRepairYNAnswerIDComboBox.SelectedValue = Global.GALROREN.Common.DAL.Constants.Enums.YNAnswer.No
                End If

                If .IsRepairAtCheckInReq <> False AndAlso .RepairAtCheckInYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .RepairAtCheckInYNAnswerIDComboBox.SelectedValue = Global.GALROREN.Common.DAL.Constants.Enums.YNAnswer.No
                End If

                If .IsCleanAtCheckInReq <> False AndAlso .CleanAtCheckInYNAnswerIDComboBox.SelectedValue Is Nothing Then
                    .CleanAtCheckInYNAnswerIDComboBox.SelectedValue = Global.GALROREN.Common.DAL.Constants.Enums.YNAnswer.No
                End If
            End If

            ' A required photo that is still missing either moves focus on, when the sales order
            ' mode excuses the photo, or opens the camera through the business logic at once.
            If .IsCheckInPhotoReq <> False AndAlso
                .FileRefID Is Nothing Then

                If .SalesOrderMode_IsNotCheckInPhotoReq Then
                    _cfg.SelectNextControl(.CompositeOwnerClientNameTextBox, True)
                Else
                    _cfg.BusinessLogic.Main_AddPhotoButton_Click(sender, e)
                End If
            End If

            ' Runs last so the suggested cage lookup sees the final owner, contract and photo
            ' values.
            Dim suggestedStockLocationResult = SetSuggestedStockLocationName(sender, e)
            If Not suggestedStockLocationResult.Success Then
                Return suggestedStockLocationResult
            End If

        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Fills the suggested stock cage, its parent location and layer count, or clears them when no
    ''' cage is needed. It is called again after the photo, the contract or a new cage changes its
    ''' inputs, and it refreshes state each time.
    ''' </summary>
    Private Function SetSuggestedStockLocationName(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' prevent additional Stock Cages from being generated
            ' set reset values to Nothing if not Stock Cage is required
            If .IsStockCageAndLayerReq <> True Then
                .SuggestedStockCageStockLocationID = Nothing
                .SuggestedStockLocationNameTextBox.Value = Nothing
                .SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                .LayerCountTextBox.Value = Nothing
            Else
                Dim result = APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.Get(.AssetMatchTypeID,
                    .AssetModelIDComboBox.SelectedValue, .AssetTypeIDComboBox.SelectedValue,
                    .CompositeConsignmentClientID, .HasCheckInPhotoCheckBox.IsChecked, .DeliveryPalletLocationID,
                    .CompositeSalesOrderID, .ServiceContractID, .CompositeOwnerClientID, .ReturnReasonID, Nothing)

                If Not result.Success Then
                    Return New CustomMethodError(result)
                End If

                ' More than one suggestion is an error. A single row is used only when an asset
                ' type is selected; otherwise the branches below apply.
                If Not result.IsEmpty AndAlso
                    Not result.IsSingleRow Then

                    Return New CustomMethodSingleRowDataError(result)
                End If

                If Not result.IsEmpty AndAlso
                    .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .SuggestedStockCageStockLocationID = result.Data.Rows(0).Field(Of Integer?)(StockLocation_SuggestedStockCageCheckIn.Fields.StockCageStockLocationID)
                    .SuggestedStockLocationNameTextBox.Value = result.Data.Rows(0).Field(Of String)(StockLocation_SuggestedStockCageCheckIn.Fields.StockCageStockLocationName)
                    .SuggestedParentStockLocationFullNameTextBox.Value = result.Data.Rows(0).Field(Of String)(StockLocation_SuggestedStockCageCheckIn.Fields.ParentStockLocationFullName)
                    .LayerCountTextBox.Value = result.Data.Rows(0).Field(Of Integer?)(StockLocation_SuggestedStockCageCheckIn.Fields.LayerCount)
                ' With no usable suggestion, gas regulator check-in mode clears the suggested
                ' cage, sets the layer count to 1 and picks the default parent location by
                ' application instance.
                ElseIf .SalesOrderMode_IsGasRegulatorCheckIn = True Then
                    ' for Gas Regs, there is no need for a Suggested Stock Cage Stock Location, so default the target Stock Location to the necessary Check In area
                    .SuggestedStockCageStockLocationID = Nothing
                    .SuggestedStockLocationNameTextBox.Value = Nothing
                    .LayerCountTextBox.Value = 1
                    If APSV.AppInstance = Global.GALROREN.Common.DAL.Constants.Enums.DBAppInstance.UKLive Then
                        ' Link to Check In area by default
                        .SuggestedParentStockLocationFullNameTextBox.Value = "Check In Area"
                    Else
                        ' Link to Scan & Sort by default
                        .SuggestedParentStockLocationFullNameTextBox.Value = "Scan & Sort"
                    End If
                Else
                    ' For other check-ins without a suggestion, the fields are cleared for the
                    ' user to fill; a gas regulator asset still gets the single-layer default.
                    .SuggestedStockCageStockLocationID = Nothing
                    .SuggestedStockLocationNameTextBox.Value = Nothing
                    .SuggestedParentStockLocationFullNameTextBox.Value = Nothing

                    ' For Gas Regulators with no suggested Stock Cage, default the Number of Layers to 1.
                    If .IsGasRegulator Then
                        .LayerCountTextBox.Value = CInt(Global.GALROREN.Common.DAL.Constants.Enums.StockLayer.Layers1)
                    Else
                        .LayerCountTextBox.Value = Nothing
                    End If
                End If
            End If

            _cfg.BusinessLogic.RefreshState()
        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Creates a new stock cage when none was suggested and prints its label. When a suggestion
    ''' already exists the button does nothing and returns success.
    ''' </summary>
    Friend Function Main_AddStockCageButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            Dim errorMessage As String = Nothing

            If .SuggestedStockCageStockLocationID Is Nothing Then
                ' Missing fields are gathered into one message. For example, with both the parent
                ' location and the layer count empty, the user sees two bullet lines under the
                ' heading and the method returns a cancel.
                If .SuggestedParentStockLocationFullNameTextBox.Value Is Nothing Then
                    errorMessage = $"* 'Stock Location/Handling Unit'{vbNewLine}"
                End If

                If .LayerCountTextBox.Value Is Nothing Then
                    errorMessage += $"* 'No of Layers'"
                End If

                If errorMessage IsNot Nothing Then
                    errorMessage = $"Please enter the following information for the new Stock Cage:{vbNewLine}" & errorMessage
                    MessageBoxHelper.ShowOK(errorMessage, False)
                    Return New CustomMethodCancel
                End If

                ' The generate call runs first; its result is checked only after the suggestion
                ' has been reloaded.
                Dim result = APSV.DataLayer.StockLocation_GenerateStockCage.Execute(Nothing, .AssetMatchTypeID, .AssetModelIDComboBox.SelectedValue,
               .AssetTypeIDComboBox.SelectedValue, .CompositeConsignmentClientID, .HasCheckInPhotoCheckBox.IsChecked,
               .LayerCountTextBox.Value, .DeliveryPalletLocationID, .SuggestedParentStockLocationFullNameTextBox.Value,
               .CompositeSalesOrderID, .ServiceContractID, .CompositeOwnerClientID, .ReturnReasonID, Nothing)

                ' Reloading the suggestion before checking the result lets the error branch tell
                ' whether a matching cage now exists, and gives the new cage's id for the label on
                ' success.
                Dim suggestedStockLocationResult = SetSuggestedStockLocationName(sender, e)
                If Not suggestedStockLocationResult.Success Then
                    Return suggestedStockLocationResult
                End If

                If Not result.Success Then
                    ' A duplicate-key error means a cage with the same key was already present: if
                    ' the reload still finds no suggestion the user is asked to try again,
                    ' otherwise the user is pointed to the now suggested cage.
                    If result.ErrorMessage.Contains("Cannot insert duplicate key row in object 'dbo.StockLocation' with unique index 'IX_StockLocation'") Then
                        If .SuggestedStockCageStockLocationID Is Nothing Then
                            errorMessage = "An error occurred while creating a new Stock Cage. Please try again"
                            Return New CustomMethodError(errorMessage)
                        Else
                            errorMessage = "An existing Stock Cage was found which matches your requirements. Please use this Suggested Stock Cage instead"
                            Return New CustomMethodError(errorMessage)
                        End If
                    Else
                        Return New CustomMethodError(result)
                    End If
                End If

                ' The label is printed for the cage found by the reload, which after a successful
                ' generate is the cage just created.
                If .SuggestedStockCageStockLocationID IsNot Nothing Then
                    ' print the Stock Cage Label
                    PrintHelper.PrintReport(New Global.GALROREN.Common.Reports.StockLocationLabel_StockCage.Custom.Report(.SuggestedStockCageStockLocationID))
                End If
            End If
        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Clicks the save button only when the data binder reports unsaved changes, so a save key
    ''' press on an unchanged screen does nothing.
    ''' </summary>
    Friend Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
        With _cfg.Fields
            If _cfg.DataBinder.IsDirty Then
                .MainSaveButton.ButtonControl.PerformClick()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sets the add, clear and view photo buttons to the same runtime permission: access denied
    ''' when True, write access otherwise.
    ''' </summary>
    Private Sub SetPhotoButtonRuntimePermission(Optional isAccessDenied As Boolean = False)
        With _cfg.Fields
            Dim runtimePermission = If(isAccessDenied = True, PermissionType.AccessDenied, PermissionType.WriteAccess)
            .Main_AddPhotoButton.ControlPermissions.RuntimePermissionType = runtimePermission
            .Main_ClearPhotoButton.ControlPermissions.RuntimePermissionType = runtimePermission
            .Main_ViewPhotoButton.ControlPermissions.RuntimePermissionType = runtimePermission
        End With
    End Sub

    ''' <summary>
    ''' Picks the screen to open after a save, from the saved line and its delivery pallet. A triage
    ''' refurbishment goes straight to servicing; a reverse repair reopens this screen for the
    ''' separated child; otherwise a line from a work requirement opens the work requirement editor,
    ''' and a screen not set to close on save opens a new check-in. When none apply, no next screen
    ''' is set.
    ''' </summary>
    Friend Function NextScreenNavigation(sender As Object, e As KeyEventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' we need to determine if the check in asset is a triage check in & process asset, in which case, allow the Manual Asset Check In process to be
            ' short-circuited straight into the Asset servicing process.
            Dim checkInAssetResult = APSV.DataLayer.SalesOrderLine_CheckInEditor.Get(.SalesOrderLineID)
            If Not checkInAssetResult.Success Then
                Return New CustomMethodError(checkInAssetResult)
            End If

            ' Both the line and the pallet must each return exactly one row; any other count stops
            ' navigation with an error.
            If Not checkInAssetResult.IsSingleRow Then
                Return New CustomMethodSingleRowDataError(checkInAssetResult)
            End If

            ' get Delivery Pallet details in order to ascertain if the Traige is to be checked in & processed
            Dim checkInlocationResult = APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.Get(.DeliveryPalletStockLocationID)
            If Not checkInlocationResult.Success Then
                Return New CustomMethodError(checkInlocationResult)
            End If

            If Not checkInlocationResult.IsSingleRow Then
                Return New CustomMethodSingleRowDataError(checkInlocationResult)
            End If

            ' The saved line's asset instance becomes the reverse-repair parent of the next screen
            ' and gates the work-requirement branch.
            Dim assetInstanceID = checkInAssetResult.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_CheckInEditor.Fields.AssetInstanceID)

            Dim isTriageRefurbishment = checkInAssetResult.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_CheckInEditor.Fields.IsTriageRefurbishment)
            Dim isAutoDestructionApprovedOnCheckIn = checkInAssetResult.Data.Rows(0).Field(Of Boolean)(SalesOrderLine_CheckInEditor.Fields.IsAutoDestructionApprovedOnCheckIn)

            Dim isTriageCheckInAndProcess = checkInlocationResult.Data.Rows(0).Field(Of Boolean)(StockLocation_DeliveryPalletCheckIn.Fields.IsTriageCheckInAndProcess)

            ' Comparing a Boolean with Nothing compares it with False, so this branch needs both
            ' the refurbishment flag and the pallet's triage flag to be True.
            If isTriageRefurbishment AndAlso isTriageCheckInAndProcess <> Nothing Then
                ' Short-circuit into Triage Refurbishment, ergo, avoid prompting for Reverse Repair questions, repatriation etc.
                MainForm.NextScreenNavigation = New NavigationItem() With {
                    .ConfigurationType = GetType(AssetServiceItem.Details.Configuration),
                    .SpawnParameters = New AssetServiceItem.Details.SpawnParameters() With {
                        .SalesOrderLineID = _cfg.Fields.SalesOrderLineID
                    }
                }
            ' The child screen is opened as a dialog with the same sales order modes and this
            ' asset instance as its parent, which makes the new screen ask about the child on show
            ' and on cancel.
            ElseIf .ReverseRepairYNAnswerIDComboBox.SelectedValue = Global.GALROREN.Common.DAL.Constants.Enums.YNAnswer.Yes Then
                MainForm.NextScreenNavigation = New NavigationItem() With {
                    .ConfigurationType = GetType(Configuration),
                    .SpawnParameters = New SpawnParameters() With {
                        .DeliveryPalletStockLocationID = _cfg.Fields.DeliveryPalletStockLocationID,
                        .SalesOrderMode_IsDisposalCheckInAndDestroy = _cfg.Fields.SalesOrderMode_IsDisposalCheckInAndDestroy,
                        .SalesOrderMode_IsNotCheckInPhotoReq = _cfg.Fields.SalesOrderMode_IsNotCheckInPhotoReq,
                        .SalesOrderMode_IsTriageCheckInAndProcess = _cfg.Fields.SalesOrderMode_IsTriageCheckInAndProcess,
                        .SalesOrderMode_IsGasRegulatorCheckIn = _cfg.Fields.SalesOrderMode_IsGasRegulatorCheckIn,
                        .ReverseRepairParentAssetInstanceID = assetInstanceID
                    },
                    .IsDialog = True
                    }
            Else
                ' 'Close on Save?' is Not checked
                'If not Reverse Repair is the asset enabled, but not required, we want to force a subsequent screen.
                'So, if a user has checked in a subsequent asset which is a 'Commercial Cooker with a broken cooker top,
                'the user can then Reverse Repair this asset by selecting 'Yes' for 'Do you want to reverse repair current Cooker?'
                If assetInstanceID IsNot Nothing AndAlso .IsFromWorkReq = True Then
                    ' Opened with default spawn parameters as a dialog.
                    MainForm.NextScreenNavigation = New NavigationItem() With {
                                        .ConfigurationType = GetType(Screens.SalesOrderLine_WorkReq.Editor.Configuration),
                                        .SpawnParameters = New Screens.SalesOrderLine_WorkReq.Editor.SpawnParameters(),
                                        .IsDialog = True
                                    }
                ElseIf .IsCloseOnSave <> True Then
                    ' Opens a fresh check-in dialog for the same pallet and modes so the next
                    ' asset can be scanned; no reverse-repair parent is passed.
                    MainForm.NextScreenNavigation = New NavigationItem() With {
                        .ConfigurationType = GetType(Configuration),
                        .SpawnParameters = New SpawnParameters() With {
                            .DeliveryPalletStockLocationID = _cfg.Fields.DeliveryPalletStockLocationID,
                            .SalesOrderMode_IsDisposalCheckInAndDestroy = _cfg.Fields.SalesOrderMode_IsDisposalCheckInAndDestroy,
                            .SalesOrderMode_IsNotCheckInPhotoReq = _cfg.Fields.SalesOrderMode_IsNotCheckInPhotoReq,
                            .SalesOrderMode_IsTriageCheckInAndProcess = _cfg.Fields.SalesOrderMode_IsTriageCheckInAndProcess,
                            .SalesOrderMode_IsGasRegulatorCheckIn = _cfg.Fields.SalesOrderMode_IsGasRegulatorCheckIn
                        },
                        .IsDialog = True
                    }
                End If
            End If
        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' After the screen appears for a reverse-repair child, loads the parent asset and tells the
    ''' user which child type to check in and from which parent it was separated; any other screen
    ''' shows nothing.
    ''' </summary>
    Friend Function PostShowScreen() As ICustomMethodResult
        With _cfg.Fields
            If .ReverseRepairParentAssetInstanceID IsNot Nothing Then
                Dim result = APSV.DataLayer.AssetInstance.Get(.ReverseRepairParentAssetInstanceID)
                If Not result.Success Then Return New CustomMethodError(result)
                ' A parent lookup that does not return exactly one row is an error, and no message
                ' is shown.
                If Not result.IsSingleRow Then Return New CustomMethodSingleRowDataError(result)

                Dim ReverseRepairChildAssetType = result.Data.Rows(0).Field(Of String)(AssetInstance.Fields.ReverseRepairChildAssetType)
                Dim AssetTypeName = result.Data.Rows(0).Field(Of String)(AssetInstance.Fields.AssetTypeName)
                Dim AssetSerialNo = result.Data.Rows(0).Field(Of String)(AssetInstance.Fields.AssetSerialNo)
                MessageBoxHelper.ShowOK($"Please now check in the {ReverseRepairChildAssetType} separated from {AssetTypeName} {AssetSerialNo}")
            End If
        End With

        Return New CustomMethodSuccess
    End Function

#End Region

End Class
End Namespace
