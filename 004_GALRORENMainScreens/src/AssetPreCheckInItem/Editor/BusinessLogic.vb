' Runs an asset pre-check-in item editor screen by reacting to keys, field edits and the save and
' cancel buttons, and by deciding which controls are usable. Every method works through the
' Configuration held in _cfg, reaching its Fields, DataBinder, CustomMethods and dialog form.
' Field edits mark the binder dirty and then recompute the save and cancel button permissions,
' using Main_IsValid. RefreshState builds a State from whether an item ID exists and sets
' state-level permissions, which are kept apart from the modal permissions set on edits. KeyDown,
' the field handlers and RefreshState turn exceptions into an abort-and-close and then report a
' critical screen error.
Imports System.ComponentModel
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Constants.Enums
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace AssetPreCheckInItem.Editor

    Public Class BusinessLogic

#Region "Constructor"
        ''' <summary>
        ''' Shared screen context. Every handler reads and writes fields, binder flags and dialog
        ''' results only through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

        ''' <summary>
        ''' Assigned only by RefreshState. It stays Nothing until RefreshState has run.
        ''' </summary>
        Private _currentState As State

#Region "Screen Functions"

        ''' <summary>
        ''' F7 and F8 move focus through SelectNextControl with opposite direction flags. F12 and
        ''' F11 only highlight the save or cancel button. Alt+S and Alt+C run the matching click
        ''' handler, but only while that button is currently Enabled.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Calls the click handler directly, so Nothing is passed on as sender
                            ' and e to CustomMethods.Main_PreSave.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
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
                ' Runs after either catch branch, so a flagged abort always reaches
                ' ScreenCriticalError.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


#End Region

#Region "[Datasource] Control Events"

        ''' <summary>
        ''' Copies the consignment client and tracking code from the cached AssetPreCheckIn record
        ''' for the chosen ID. When the ID is Nothing, both fields are cleared. This handler does
        ''' not mark the binder dirty.
        ''' </summary>
        Public Sub AssetPreCheckInID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    .ConsignmentClientID = If(.AssetPreCheckInID IsNot Nothing, DirectCast(APSV.DataLayer.AssetPreCheckIn.Get(.AssetPreCheckInID), CacheItem).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetPreCheckIn.Fields.CONSIGNMENTCLIENTID), Nothing)
                    .TrackingCode = If(.AssetPreCheckInID IsNot Nothing, DirectCast(APSV.DataLayer.AssetPreCheckIn.Get(.AssetPreCheckInID), CacheItem).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetPreCheckIn.Fields.TRACKINGCODE), Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub AssetSerialNoTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The dirty flag must be set before the refresh, because
                    ' Main_RefreshControlPermissions reads IsDirty to decide whether Save is
                    ' enabled.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub WorkReqAtCheckInYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


#End Region

#Region "Main Form Area Methods"

        ''' <summary>
        ''' Sets only the modal permission layer of the save and cancel buttons. RefreshState sets
        ''' the state layer separately.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType,
                                             Optional gridName As String = Nothing)

            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                If Not Main_IsValid() Then isValid = False

                Static lastDirty As Boolean
                If isDirty <> lastDirty Then
                    lastDirty = isDirty
                End If

                ' Save is enabled only when the data is dirty and valid. For example, if the
                ' serial number was typed but no Y/N answer was chosen, Main_IsValid returns False
                ' and Save stays ReadOnly.
                If isDirty AndAlso (isValid <> False) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
                End If

                ' While there are unsaved edits, the cancel button reads "&Cancel", which matches
                ' the Alt+C shortcut in KeyDown. Once the data is clean, its default caption is
                ' restored.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel stays enabled in every case, so the dialog can always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            End With
        End Sub

        Public Function Main_IsValid() As Boolean

            With _cfg.Fields
                ' All three values are required: a pre-check-in ID, a non-Nothing serial number
                ' and a selected Y/N answer. If any one is missing, the result is False.
                If Not .AssetPreCheckInID.HasValue OrElse
                   .AssetSerialNoTextBox.Value Is Nothing OrElse
                   Not .WorkReqAtCheckInYNAnswerIDComboBox.SelectedValue.HasValue Then Return False

                Return True
            End With
        End Function

#End Region

#Region "State"

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' The two flags are always opposites. The first is True when no item ID is loaded, and the
        ''' second is True when one is.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields
                Return New State(.AssetPreCheckInItemID Is Nothing,
                                 Not .AssetPreCheckInItemID Is Nothing)
            End With

        End Function

        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' Clearing the state permissions first stops an Editable setting from the
                    ' previous state carrying over when the state changes.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .AssetSerialNoTextBox.ControlPermissions.ResetState()
                    .WorkReqAtCheckInYNAnswerIDComboBox.ControlPermissions.ResetState()

                    ' The serial number, answer combo and save button become Editable only in the
                    ' Edit state. Otherwise they keep whatever ResetState left.
                    If _currentState.Edit Then
                        .AssetSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.Editable
                    End If
                    If _currentState.Edit Then
                        .WorkReqAtCheckInYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Editable
                    End If
                    If _currentState.Edit Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Editable
                    End If

                    ' Applying after every state flag is set lets each control combine its state
                    ' and modal layers in one step.
                    .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                    .WorkReqAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Custom Methods"

        ''' <summary>
        ''' Saving happens only when Save is enabled, the binder's pre-save check passes and the
        ''' custom pre-save method succeeds. After that, the binder saves and the dialog either
        ''' closes, reloads the saved item or resets.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim proceed As Boolean = True

            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    ' When the binder's pre-save check fails, the click does nothing further.
                    If _cfg.DataBinder.Main_PreSave Then
                        Try
                            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                            ' A failed custom pre-save stops the save and shows its message, if it
                            ' has one, in an OK box.
                            If Not _cfg.CustomMethodResult.Success Then
                                If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                                Exit Sub
                            End If
                        Catch ex As Exception
                            MainForm.LogCustomMethodException(ex)
                            Exit Sub
                        End Try

                        Dim result As Boolean = _cfg.DataBinder.Main_Save
                        If result And proceed Then
                            ' Close-on-save ends the dialog with OK. Otherwise, unless
                            ' reset-on-save is set, the screen reinitialises on the current item
                            ' ID so the saved record is reloaded.
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            ElseIf Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.AssetPreCheckInItemID = .AssetPreCheckInItemID
                                _cfg.Refresh()
                            End If
                        End If

                        ' Reset-on-save reinitialises without first passing the item ID into
                        ' SpawnParameters.
                        If result And proceed AndAlso _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End With

        End Sub

        ''' <summary>
        ''' Closes with a Cancel result straight away, without checking for unsaved changes.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

#End Region

    End Class

End Namespace
