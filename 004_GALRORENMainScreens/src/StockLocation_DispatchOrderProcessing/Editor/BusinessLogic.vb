' Drives the dispatch pallet editor screen by reacting to key presses, text changes and button
' clicks. It keeps the save, cancel and add buttons' permissions in step with the bound data.
' Choosing a stock cage pulls that cage's location, traffic light and display names from the data
' layer. Any edit marks the data binder dirty and re-evaluates save and cancel through
' Main_RefreshControlPermissions. RefreshState turns the presence of the stock location ID and the
' suggested pallet ID into a State, which locks the entry fields and the add button. Saving runs
' pre-save and save on the binder, recalculates the dispatch order totals, then closes or
' reinitialises the screen depending on the configuration.
Imports GALROREN.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Controls.Base
Imports GALROREN.Common.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Controls.Scanners
Imports GALROREN.Common.DAL.Enums
Imports SortOrderDirection = RalnoRo.WinForms.Constants.SortOrderDirection
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Helpers
Namespace StockLocation_DispatchOrderProcessing.Editor
''' <summary>
''' Keeps no screen data of its own beyond the configuration and the last computed State; every
''' handler reaches its controls and the data binder through _cfg.
''' </summary>
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Written only by RefreshState, so CurrentState holds the default value until RefreshState has
    ''' run once.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' All the logic lives in the custom method. A message is relayed whenever the result carries
    ''' one, whether or not it succeeded. Exceptions here are only logged, so unlike the other
    ''' handlers this one never aborts and closes the screen.
    ''' </summary>
    Public Sub Main_AddStockLocationButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Try
                'Run Customisation Method
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddStockLocationButton_Click(sender, e)

                'Relay any custom method message
                If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

            Catch ex As Exception
                'Log any critical errors
                MainForm.LogCustomMethodException(ex, , "Main_AddStockLocationButton_Click")
            End Try
        End With
    End Sub

    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                ' F7 and F8 move focus away from the active control, passing False and True
                ' respectively. F12 and F11 only highlight the save and cancel buttons.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editor Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' CancelButton_Click checks no permission itself, so this check is the only
                    ' gate on the Alt+C shortcut.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editor Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' When a cage ID is present, seven fields are each filled from that cage's record, with a
    ''' fresh Get call per field. When the ID is cleared, every field is set to Nothing, so no value
    ''' from a previously chosen cage remains on screen.
    ''' </summary>
    Public Sub StockCageStockLocationID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                If .StockCageStockLocationID.HasValue Then .LocationID = APSV.DataLayer.StockLocation_StockCage.Get(.StockCageStockLocationID).GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.LOCATIONID, True) Else .LocationID = Nothing
                If .StockCageStockLocationID.HasValue Then .TrafficLightID = APSV.DataLayer.StockLocation_StockCage.Get(.StockCageStockLocationID).GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.TRAFFICLIGHTID, True) Else .TrafficLightID = Nothing
                If .StockCageStockLocationID.HasValue Then .HandlingUnitStockLocationNameTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(.StockCageStockLocationID).GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.HANDLINGUNITSTOCKLOCATIONNAME, True) Else .HandlingUnitStockLocationNameTextBox.Value = Nothing
                If .StockCageStockLocationID.HasValue Then .LayerCountTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(.StockCageStockLocationID).GetSingleValue(Of Integer?)(DAL.Silos.StockLocation_StockCage.Fields.LAYERCOUNT, True) Else .LayerCountTextBox.Value = Nothing
                If .StockCageStockLocationID.HasValue Then .StockLocationNameTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(.StockCageStockLocationID).GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONNAME, True) Else .StockLocationNameTextBox.Value = Nothing
                If .StockCageStockLocationID.HasValue Then .StockLocationStatusNameTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(.StockCageStockLocationID).GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONSTATUSNAME, True) Else .StockLocationStatusNameTextBox.Value = Nothing
                If .StockCageStockLocationID.HasValue Then .StockLocationStockLocationNameTextBox.Value = APSV.DataLayer.StockLocation_StockCage.Get(.StockCageStockLocationID).GetSingleValue(Of String)(DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, True) Else .StockLocationStockLocationNameTextBox.Value = Nothing

            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub DispatchPalletStockLocationNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Any text change counts as an edit, even one that restores the original text.
                ' Save and cancel are then re-evaluated as a data update.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.DataUpdate)

            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub SuggestedParentStockLocationFullNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Same handling as the dispatch pallet name box: the data is marked dirty and the
                ' button permissions are re-evaluated.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.DataUpdate)

            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' Save gets Editor only when the data is both dirty and valid; otherwise it is ReadOnly.
    ''' Cancel is always Editor, but its caption changes: "&amp;Cancel" while there are edits, and
    ''' its default caption otherwise. For example, if the data is dirty but the pallet name has no
    ''' value, Save is ReadOnly and Cancel shows "&amp;Cancel". The userInteractionType and gridName
    ''' arguments are not read here.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(
    ByVal userInteractionType As UserInteractionType,
    Optional ByVal gridName As String = Nothing)

        Static _cached_DataPreviouslyDirty As Boolean

        With _cfg.Fields
            Dim isDirtyData As Boolean = _cfg.DataBinder.IsDirty
            Dim isValidData As Boolean = True
            If Not Main_IsValid() Then isValidData = False

            If isDirtyData <> _cached_DataPreviouslyDirty Then _cached_DataPreviouslyDirty = isDirtyData
            If isDirtyData AndAlso isValidData <> False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editor
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
            End If

            If Not isDirtyData Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editor

        End With
    End Sub

    ''' <summary>
    ''' The only rule is that the dispatch pallet name must have a value.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        If _cfg.Fields.DispatchPalletStockLocationNameTextBox.Value Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Builds the State from two complementary pairs of flags. For example, with no StockLocationID
    ''' and a suggested pallet ID of 42, the arguments are (True, False, False, True).
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .StockLocationID.HasValue,
                             .StockLocationID.HasValue,
                             Not .SuggestedDispatchPalletStockLocationID.HasValue,
                             .SuggestedDispatchPalletStockLocationID.HasValue)
        End With
    End Function

    ''' <summary>
    ''' Order matters here. The State is computed first, then each control's state permission is
    ''' reset, then the new restrictions are set, and only then are they applied.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                'Determine state of each field
                _currentState = GetState()

                'Reset permission state
                .MainSaveButton.ControlPermissions.ResetState()
                .DispatchPalletStockLocationNameTextBox.ControlPermissions.ResetState()
                .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ResetState()
                .Main_AddStockLocationButton.ControlPermissions.ResetState()

                ' With no suggested pallet, the pallet name box is disabled. With a suggestion,
                ' the parent location box is disabled and the add button becomes read-only, so the
                ' user works from the suggested pallet. The save button gets no state restriction,
                ' so only its modal permission governs it.
                If CurrentState.HasNoSuggestedDispatchPalletStockLocationID Then .DispatchPalletStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If CurrentState.HasSuggestedDispatchPalletStockLocationID Then .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If CurrentState.HasSuggestedDispatchPalletStockLocationID Then .Main_AddStockLocationButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                .DispatchPalletStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .Main_AddStockLocationButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim success As Boolean = True
        Dim doRecalculate As Boolean = False

        ' Does nothing unless save currently has Editor permission. This also covers Alt+S and the
        ' Enter-key path. If Main_PreSave returns False, nothing is saved and the screen stays as
        ' it is.
        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editor Then
            'Perform Pre Save Method
            If _cfg.DataBinder.Main_PreSave() Then
                'Save record(s) to the database
                Dim saveResult As Boolean = _cfg.DataBinder.Main_Save()

                If saveResult Then doRecalculate = True

                'Close screen with a DialogResult of OK
                If saveResult And success Then
                    ' Close-on-save only sets the OK dialog result. The totals recalculation below
                    ' still runs afterwards.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else
                        ' When the screen neither closes nor resets on save, it is reinitialised
                        ' here, before the totals are recalculated.
                        If Not _cfg.IsResetOnSave Then
                            'Force User back to Search screen on save
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If

                'Recalculate Dispatch Docket Totals
                If doRecalculate Then _cfg.BusinessLogic.DispatchOrder_CalcTotals()

                'Clear the Screen for the next entry
                If saveResult And success Then
                    ' Reset-on-save reinitialises only after the totals have been recalculated for
                    ' the saved record.
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Closes with Cancel straight away; it does not check for unsaved edits.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

    ''' <summary>
    ''' The status box starts from an empty ForeColor and the background for value 12. These are
    ''' replaced only when TrafficLightID has a value. Permissions are then reapplied to the status
    ''' box.
    ''' </summary>
    Friend Sub ApplyTrafficLight()
        With _cfg.Fields
            .StockLocationStatusNameTextBox.ForeColor = New Color()
            .StockLocationStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)

            If .TrafficLightID.HasValue Then
                .StockLocationStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .StockLocationStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If

            .StockLocationStatusNameTextBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    ''' <summary>
    ''' Recalculates the current order's totals. On failure it returns False and shows the user
    ''' message, but only logs the error when it is not a validation failure. Callers here ignore
    ''' the return value.
    ''' </summary>
    Friend Function DispatchOrder_CalcTotals() As Boolean
        With _cfg.Fields
            Dim returnValue As Boolean = True

            Dim result As ProcResult = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(.DispatchOrderID, False, Nothing)
            If Not result.Success Then
                returnValue = False
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, , "DispatchOrder_CalcTotals")
                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            Return returnValue
        End With
    End Function

End Class
End Namespace
