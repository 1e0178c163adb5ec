' Drives a stocktake-item editor dialog: it answers keyboard shortcuts, looks up the entered stock
' location, enables or disables Save and Cancel, and runs the save and cancel actions. All shared
' state lives on the Configuration passed to the constructor, including the fields, data binder,
' dialog form and the CustomMethods instance. A change to the location name marks the binder dirty
' and recomputes button permissions. Validating a changed name calls CustomMethods, which in turn
' calls ApplyTrafficLight and RefreshState here. Event handlers send failures through
' SetAbortAndClose and then show the critical-error screen if the abort flag ended up set.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos

Namespace StocktakeItem.Editor
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds whatever RefreshState last computed through GetState and is not changed anywhere else.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus backwards and forwards, and F12 and F11 only highlight Save and Cancel.
    ''' Alt+S and Alt+C actually run the click handlers, but only when that button's current
    ''' permission is Update, so a disabled Save cannot be triggered from the keyboard.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                'Check for the standard review keys and actions (F7/F8/F12/Alt+S/F11/Alt+C)
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf (e.KeyCode = Keys.F12) Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then          'Can perform action
                        .Fields.MainSaveButton.Select()             'Move immediately to save button (in case they have to re-enable it straight after for another attempt, they'll stay in mouse position)
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then          'Can perform action
                        .Fields.MainCancelButton.Select()           'Move immediately to cancel button (in case they have to re-enable it straight after for another attempt, they'll stay in mouse position)
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException passes its own message, parameter text and user message into
            ' the abort, while any other exception passes only the exception itself. The Finally
            ' then shows the critical-error screen whenever the abort flag is set, and the
            ' handlers below repeat this pattern.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' With an ID present, the name box is filled from StocktakeStockLocation_SimpleList by reading
    ''' its single STOCKLOCATIONNAME value. With no ID the name is cleared.
    ''' </summary>
    Public Sub StocktakeStockLocationID_TextChanged(sender As Object, e As EventArgs)     'Handles StocktakeStockLocationID.TextChanged
        Try
            With _cfg.Fields
                If .StocktakeStockLocationID.HasValue Then
                    .StockLocationStockLocationNameTextBox.Value = APSV.DataLayer.StocktakeStockLocation_SimpleList.Get(.StocktakeStockLocationID, Nothing, False, False, False).GetSingleValue(Of String)(StocktakeStockLocation_SimpleList.Fields.STOCKLOCATIONNAME, True)
                Else
                    .StockLocationStockLocationNameTextBox.Value = Nothing
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub StockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)     'Handles StockLocationNameTextBox.TextChanged
        Try
            Dim fields = _cfg.Fields
            ' Any edit to the name counts as unsaved data, so the dirty flag is set before
            ' permissions are recomputed, which lets Save become enabled once the screen is also
            ' valid.
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.TextChanged, Nothing)
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub StockLocationNameTextBox_Validated(sender As Object, e As EventArgs)     'Handles StockLocationNameTextBox.Validated
        Try
            With _cfg.Fields
                ' The lookup runs only when the text differs from the remembered previous text.
                ' ResetPrevText then stores the current text, so leaving the box again without
                ' editing does not repeat the database search.
                If .StockLocationNameTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocationNameTextBox_Validated(sender, e)
                    ' A custom-method failure is rethrown as ScreenDataException so it takes the
                    ' abort path in the catch below.
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    .StockLocationNameTextBox.ResetPrevText()
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        Static prevIsDirty As Boolean
        Dim fields = _cfg.Fields
        Dim isDirty = _cfg.DataBinder.IsDirty
        Dim isScreenValid = True
        If Not Main_IsValid() Then isScreenValid = False
        If isDirty <> prevIsDirty Then prevIsDirty = isDirty

        ' For example, a dirty screen with a location ID set but an empty name box gives
        ' Main_IsValid False, so Save is Disabled. Filling in the name makes both conditions true
        ' and Save gets Update.
        If isDirty AndAlso isScreenValid <> False Then
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Update                'Screen is dirty and valid - Enable Save button.
        Else
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled                'Screen is clean or invalid - Disable Save button.
        End If

        ' A clean screen restores the Cancel button's default caption. Once dirty, the caption
        ' reads Cancel with C as its Alt access key, matching the Alt+C shortcut in KeyDown.
        If isDirty = False Then
            fields.MainCancelButton.ResetCaption()
        Else
            fields.MainCancelButton.Caption = "&Cancel"
        End If
        fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Update                'Always enabled
    End Sub

    ''' <summary>
    ''' The screen is valid only when both the stocktake location ID and the location name are
    ''' present; no other field is checked.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If .StocktakeStockLocationID Is Nothing Then Return False
            If .StockLocationNameTextBox.Value Is Nothing Then Return False
            Return True
        End With
    End Function

    Protected Function GetState() As State
        Dim fields = _cfg.Fields
        ' The flags, in order, are: no StocktakeItemID (a new item), an existing StocktakeItemID,
        ' and a status already assigned.
        Return New State(fields.StocktakeItemID Is Nothing, fields.StocktakeItemID IsNot Nothing, fields.StocktakeItemStatusID IsNot Nothing)
    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()
                ' Each permission is reset, optionally given a state rule, and then applied, in
                ' that order. Once a status ID exists, for example after the location lookup in
                ' CustomMethods fills one in, the name box becomes read-only.
                .MainSaveButton.ControlPermissions.ResetState()
                .StockLocationNameTextBox.ControlPermissions.ResetState()
                If _currentState.HasStocktakeItemStatusID Then
                    .StockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()


                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)    'Handles MainSaveButton.Click
        Dim isTabSuccess As Boolean = True
        Dim isPostSuccess As Boolean = True
        ' Guards calls from Alt+S or elsewhere so nothing happens while Save is not enabled.
        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Update Then Exit Sub
        ' If Main_PreSave fails, neither Main_Save nor Main_PostSave runs.
        If _cfg.DataBinder.Main_PreSave() Then
            isTabSuccess = _cfg.DataBinder.Main_Save()
            If isTabSuccess And isPostSuccess Then
                ' On success, close-on-save ends the dialog with OK. Otherwise, unless
                ' reset-on-save is set, the current record is reloaded by clearing IsInitialised
                ' before calling Refresh.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then          'Refresh current record
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
            Try
                ' Main_PostSave runs whether or not the save succeeded and receives the outcome;
                ' on failure it reloads the screen itself. If it throws, the exception is only
                ' logged and the method returns before any reset-on-save refresh.
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, isTabSuccess)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try
            ' The reset-on-save refresh happens only after Main_PostSave has run.
            If isTabSuccess And isPostSuccess AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If
        End If
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)     'Handles MainCancelButton.Click
        With _cfg.Fields
            ' Cancel closes with DialogResult.Cancel without any dirty check or confirmation.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

    Friend Sub ApplyTrafficLight()      'Out of convention (only has control prefix), but this is inherited behaviour from VB6.
        With _cfg.Fields
            ' Colours start from a cleared foreground and the background for traffic light 12.
            ' When a TrafficLightID is stored, its colours overwrite both, and the box's
            ' permission type is reapplied afterwards.
            .StocktakeItemStatusNameTextBox.ForeColor = Nothing
            .StocktakeItemStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID IsNot Nothing Then
                .StocktakeItemStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .StocktakeItemStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            .StocktakeItemStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
End Class
End Namespace
