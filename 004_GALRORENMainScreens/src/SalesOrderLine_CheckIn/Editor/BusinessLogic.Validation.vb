' Handles validation and button state for a sales-order-line check-in editor. The Validated
' handlers act only when a text box reports a change, then call ResetPrevText on it. The stock
' cage handler first runs a custom method and may show its message. Main_IsValid checks the
' required fields, and Main_RefreshControlPermissions combines that result with the data binder's
' dirty flag to set the Save and Cancel buttons. GetState packs field values into a State object.
' In each handler, errors go to _cfg.SetAbortAndClose, and the Finally block raises a critical
' screen error on the main form once the abort flag is set.
Option Explicit On
Option Infer On
Option Strict On

Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Panels
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.CacheHelpers
Imports GALROREN.Common.Cx
Imports GALROREN.Common.Cx.Silos
Imports GALROREN.Common.Cx.Silos.Interfaces
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Reporting
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Web.Api
Imports GALROREN.Common.Web.Api.Models.Enums
Imports GALROREN.Common.Web.Api.Models.Requests
Imports GALROREN.Main.Screens.My.Resources

Namespace SalesOrderLine_CheckIn.Editor

    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Holds the data binder's dirty flag as last seen by Main_RefreshControlPermissions; it is
        ''' updated only when the binder's value differs.
        ''' </summary>
        Private _isDirty As Boolean

#Region " Validated Events "
        ''' <summary>
        ''' Does nothing unless HasTextChanged reports a change; ResetPrevText then runs, so a later
        ''' Validated without a fresh edit takes no action.
        ''' </summary>
        Public Sub ModuleSerialNoTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If .ModuleSerialNoTextBox.HasTextChanged Then
                        .ModuleSerialNoTextBox.ResetPrevText()
                    End If
                End With
            Catch sdEx As ScreenDataException
                ' ScreenDataException is caught before the general Exception so its parameter text
                ' and user error message reach SetAbortAndClose; reversing the two Catch blocks
                ' would send every error through the general branch.
                _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs whether or not an exception occurred, but it escalates only when
                ' SetAbortAndClose, or earlier code, has set the abort flag.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                ' Do NOT use 'ErrorHandler.CatchError(_cfg, ex)', because if criticalError = false then 'MainForm.ScreenNonCriticalError(_cfg)' is executed on the Main Form
            End Try
        End Sub
        ''' <summary>
        ''' Same pattern as ModuleSerialNoTextBox_Validated, for the number-of-caps box.
        ''' </summary>
        Public Sub NoOfCapsTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If .NoOfCapsTextBox.HasTextChanged Then
                        .NoOfCapsTextBox.ResetPrevText()
                    End If
                End With
            Catch sdEx As ScreenDataException
                _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                ' Do NOT use 'ErrorHandler.CatchError(_cfg, ex)', because if criticalError = false then 'MainForm.ScreenNonCriticalError(_cfg)' is executed on the Main Form
            End Try
        End Sub
        ''' <summary>
        ''' Unlike the other handlers, a changed stock cage name first goes to a custom method; its
        ''' result can abort the screen, show a message, or pass silently.
        ''' </summary>
        Public Sub StockCageStockLocationNameTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If .StockCageStockLocationNameTextBox.HasTextChanged Then
                        ' The result is stored on the shared _cfg, so it stays readable after this
                        ' handler returns until the next custom method call replaces it.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.StockCageStockLocationNameTextBox_Validated(sender, e)
                        ' Turning a failed result into a thrown ScreenDataException sends it to
                        ' the Catch below, which aborts the screen; ResetPrevText is then skipped.
                        If _cfg.CustomMethodResult.IsScreenDataException Then _
                            Throw New ScreenDataException(_cfg.CustomMethodResult)
                        ' The jump only skips the message box; with or without a message,
                        ' execution reaches ResetPrevText.
                        If Not _cfg.CustomMethodResult.HasMessage Then GoTo ContinueOK
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
ContinueOK:
                        .StockCageStockLocationNameTextBox.ResetPrevText()
                    End If
                End With
            Catch sdEx As ScreenDataException
                _cfg.SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                ' Do NOT use 'ErrorHandler.CatchError(_cfg, ex)', because if criticalError = false then 'MainForm.ScreenNonCriticalError(_cfg)' is executed on the Main Form
            End Try
        End Sub
#End Region ' Validated Events

#Region " Methods "
        ''' <summary>
        ''' Asset serial number and asset type are always required; every other field is checked
        ''' only when its requirement flag is True. A flag that is Nothing makes "= True" yield
        ''' Nothing, which the If treats as False, so an unknown requirement counts as not required.
        ''' Example: IsBadgeClientReq Nothing with no badge client chosen still passes.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            Dim f = _cfg.Fields
            ' The one stock cage and layer flag requires both location names. For the check-in
            ' photo, only an undetermined check box fails here (and never when the order mode waives
            ' photos); unchecked counts as answered. A
            ' ticked duplicate check-in always needs its text.
            If f.AssetSerialNoTextBox.Value Is Nothing OrElse Not f.AssetTypeIDComboBox.SelectedValue.HasValue _
                OrElse (f.IsBadgeClientReq = True AndAlso Not f.BadgeClientIDComboBox.SelectedValue.HasValue) _
                OrElse (f.IsCleanAtCheckInReq = True AndAlso Not f.CleanAtCheckInYNAnswerIDComboBox.SelectedValue.HasValue) _
                OrElse (f.IsDuplicateCheckInCheckBox.IsChecked = True AndAlso f.DuplicateTextTextBox.Value Is Nothing) _
                OrElse (f.IsLabelClientReq = True AndAlso Not f.LabelClientIDComboBox.SelectedValue.HasValue) _
                OrElse (f.IsManufacturerReq = True AndAlso Not f.ManufacturerIDComboBox.SelectedValue.HasValue) _
                OrElse (f.IsManufacturerSerialNoReq = True AndAlso f.ManufacturerSerialNoTextBox.Value Is Nothing) _
                OrElse (f.IsManufactureYearReq = True AndAlso Not f.ManufactureYearComboBox.SelectedValue.HasValue) _
                OrElse (f.IsModuleSerialNoReq = True AndAlso f.ModuleSerialNoTextBox.Value Is Nothing) _
                OrElse (f.IsNoOfCapsReq = True AndAlso f.NoOfCapsTextBox.Value Is Nothing) _
                OrElse (f.IsRepairAtCheckInReq = True AndAlso Not f.RepairAtCheckInYNAnswerIDComboBox.SelectedValue.HasValue) _
                OrElse (f.IsReverseRepair = True AndAlso Not f.ReverseRepairYNAnswerIDComboBox.SelectedValue.HasValue) _
                OrElse (f.IsSIMRecoveredReq = True AndAlso Not f.SIMRecoveredYNAnswerIDComboBox.SelectedValue.HasValue) _
                OrElse (f.IsStockCageAndLayerReq = True AndAlso f.StockCageStockLocationNameTextBox.Value Is Nothing) _
                OrElse (f.IsStockCageAndLayerReq = True AndAlso f.StockLayerStockLocationNameTextBox.Value Is Nothing) _
                OrElse (f.IsCheckInPhotoReq = True AndAlso f.SalesOrderMode_IsNotCheckInPhotoReq <> True AndAlso Not f.HasCheckInPhotoCheckBox.IsChecked.HasValue) _
                OrElse (f.IsAssetModelReq = True AndAlso Not f.AssetModelIDComboBox.SelectedValue.HasValue) Then _
                Return False
            ' Reached only when no clause above fired, meaning every required value is present.
            Return True
        End Function
        ''' <summary>
        ''' Recomputes the Save and Cancel button states from scratch on each call. The parameters
        ''' are not read in this body, so every caller gets the same result for the same form state.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim f = _cfg.Fields
            Dim dcIsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim doSaveButtonEnabledState As Boolean = True
            ' Validity feeds only the Save button; an invalid form still leaves Cancel usable.
            If Not Main_IsValid() Then
                doSaveButtonEnabledState = False
            End If
            ' Updates the cached copy only when the binder's flag has changed.
            If dcIsDirty <> _isDirty Then
                _isDirty = dcIsDirty
            End If
            ' Save needs both conditions. Example: the form is dirty but has no asset type, so
            ' Main_IsValid returns False and Save becomes ReadOnly; a clean, valid form is also
            ' ReadOnly.
            If dcIsDirty AndAlso doSaveButtonEnabledState = True Then
                f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Amend
            Else
                f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            End If
            ' A clean form goes back to the button's default caption.
            If Not dcIsDirty Then
                f.MainCancelButton.ResetCaption()
            Else
                f.MainCancelButton.Caption = "&Cancel" ' Wording changes depending on whether form has changed or not.
            End If
            ' Cancel is set to Amend on every path, so the user can always leave the editor.
            f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Amend
        End Sub
#End Region ' Methods

        ''' <summary>
        ''' Builds a State snapshot from the current field values. Two arguments combine several
        ''' conditions. The gas regulator argument is True only for a gas regulator whose stock cage
        ''' location is not internal and whose cage name is filled. For the serial-number and caps
        ''' arguments, the requirement flag must be exactly False and the box must also be empty.
        ''' </summary>
        Protected Function GetState() As State
            ' In the final argument, OrElse short-circuits, so SelectedDataRow is read only when a
            ' SIM answer is selected. The auto-destruction argument needs both the
            ' disposal-and-destroy order mode and approval on check-in.
            With _cfg.Fields
                ' The arguments are positional and mostly Boolean. Their order must match the
                ' State constructor, because swapping two of them still compiles but changes
                ' behaviour. The long OrElse argument is True when any required detail is missing.
                ' Unlike Main_IsValid, it also counts a required photo whose box is unchecked, unless
                ' the order mode waives photos (Check In Photo: OFF). The
                ' last argument is True when no SIM answer is chosen or the chosen answer is No.
                Return New State(
                    Not .SalesOrderLineID.HasValue,
                    ExactMatch(.AssetModelIDComboBox.SelectedValue, 0),
                    .SalesOrderLineID.HasValue,
                    .AssetID.HasValue,
                    .AssetMatchTypeID.HasValue,
                    Not .AssetMatchTypeID.HasValue,
                    Not .AssetTypeIDComboBox.SelectedValue.HasValue,
                    Not .FileRefID.HasValue,
                    Not .SalesOrderID.HasValue,
                    .SuggestedStockCageStockLocationID.HasValue,
                    ExactMatch(.IsGasRegulator, True),
                    ExactMatch(.IsGasRegulator, True) AndAlso
                        ExactMatch(.StockCageStockLocationName_IsInternal, False) AndAlso
                        .StockCageStockLocationNameTextBox.Value IsNot Nothing,
                    ExactMatch(.IsBadgeClientReq, False),
                    ExactMatch(.IsCheckInPhotoReq, False),
                    ExactMatch(.IsCleanAtCheckInReq, False),
                    ExactMatch(.IsDuplicateCheckInCheckBox.IsChecked, False),
                    ExactMatch(.IsLabelClientReq, False),
                    ExactMatch(.IsManufacturerSerialNoReq, False) AndAlso .ManufacturerSerialNoTextBox.Value Is Nothing,
                    ExactMatch(.IsModuleSerialNoReq, False) AndAlso .ModuleSerialNoTextBox.Value Is Nothing,
                    ExactMatch(.IsNoOfCapsReq, False) AndAlso .NoOfCapsTextBox.Value Is Nothing,
                    ExactMatch(.IsRepairAtCheckInReq, False),
                    ExactMatch(.IsReverseRepair, False),
                        (ExactMatch(.IsModuleSerialNoReq, True) AndAlso .ModuleSerialNoTextBox.Value Is Nothing) OrElse
                        (ExactMatch(.IsAssetModelReq, True) AndAlso Not .AssetModelIDComboBox.SelectedValue.HasValue) OrElse
                        (ExactMatch(.IsBadgeClientReq, True) AndAlso Not .BadgeClientIDComboBox.SelectedValue.HasValue) OrElse
                        (ExactMatch(.IsLabelClientReq, True) AndAlso Not .LabelClientIDComboBox.SelectedValue.HasValue) OrElse
                        (ExactMatch(.IsManufactureYearReq, True) AndAlso Not .ManufactureYearComboBox.SelectedValue.HasValue) OrElse
                        (ExactMatch(.IsManufacturerReq, True) AndAlso Not .ManufacturerIDComboBox.SelectedValue.HasValue) OrElse
                        (ExactMatch(.IsNoOfCapsReq, True) AndAlso .NoOfCapsTextBox.Value Is Nothing) OrElse
                        (ExactMatch(.IsManufacturerSerialNoReq, True) AndAlso .ManufacturerSerialNoTextBox.Value Is Nothing) OrElse
                        If(ExactMatch(.IsCheckInPhotoReq, True) AndAlso Not ExactMatch(.SalesOrderMode_IsNotCheckInPhotoReq, True), ExactMatch(.HasCheckInPhotoCheckBox.IsChecked, False), False),
                    ExactMatch(.IsSIMRecoveredReq, False),
                    ExactMatch(.IsStockCageAndLayerReq, False),
                        ExactMatch(.SalesOrderMode_IsDisposalCheckInAndDestroy, True) AndAlso
                        ExactMatch(.IsAutoDestructionApprovedOnCheckIn, True),
                    ExactMatch(.SalesOrderMode_IsGasRegulatorCheckIn, True),
                    Not .SIMRecoveredYNAnswerIDComboBox.SelectedValue.HasValue OrElse ExactMatch(.SIMRecoveredYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer_YesNo.Fields.ISNO), True))
            End With
        End Function
    End Class

End Namespace
