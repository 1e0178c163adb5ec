' Handles the user side of a small dialog that edits a dispatch pallet record: keyboard shortcuts,
' change events from the layer count, location and parent location fields, and the save and cancel
' buttons. Each field change marks the shared DataBinder dirty and then recomputes button
' permissions, so Save appears only when there are unsaved changes and every required field is
' filled. Saving runs the DataBinder's pre-save check and save, then closes or reloads the dialog
' depending on flags on the Configuration. Errors in the handlers go into the Configuration's
' abort-and-close state, which the Finally blocks turn into a critical-error screen.
Imports System.Windows.Forms

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Support

Imports GALROREN.Common

Namespace StockLocation_DispatchPallet.Editor

    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Set only by RefreshState; Add and Edit come from whether a stock location ID is present.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus backward and forward through tab stops. F12 and F11 only highlight
        ''' the save and cancel buttons. Alt+S and Alt+C run the click handlers, and only when that
        ''' button's current permission is Edit, so a hidden save button cannot be triggered from
        ''' the keyboard.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg

                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With

            Catch ex As Structures.ScreenDataException
                ' Screen data errors pass their parameter text and user-facing message along; the
                ' general catch below records the exception alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _CFG.SetAbortAndClose(ex)
            Finally
                ' Runs on every exit, thrown or not, so any abort flag set on the Configuration at
                ' this point leads to the critical-error screen.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' The three field change handlers work the same way: any edit marks the data dirty and
        ''' re-evaluates the buttons. Typing a layer count into an empty form with no location
        ''' chosen yet leaves Save hidden until all three fields have values.
        ''' </summary>
        Public Sub LayerCountTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields




                End With

                With _cfg.DataBinder
                    .IsDirty = True
                End With

                Main_RefreshControlPermissions(UserInteractionType.Edit)


            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _CFG.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' IsDirty is set without comparing the new selection to the loaded value.
        ''' </summary>
        Public Sub LocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields




                End With

                With _cfg.DataBinder
                    .IsDirty = True
                End With

                Main_RefreshControlPermissions(UserInteractionType.Edit)


            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _CFG.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub ParentStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields




                End With

                With _cfg.DataBinder
                    .IsDirty = True
                End With

                Main_RefreshControlPermissions(UserInteractionType.Edit)


            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _CFG.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Private sw As Boolean
        ''' <summary>
        ''' Save is set to Edit only when the binder is dirty and Main_IsValid passes; otherwise it
        ''' is Hidden. For example, dirty data with no location selected gives Hidden. Cancel stays
        ''' at Edit in every case. Its caption becomes "&amp;Cancel", with C as the access key, once
        ''' there are changes, and reverts through ResetCaption when the data is clean.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields
                Dim dirtyFlag As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                If Not Main_IsValid() Then isValid = False

                If dirtyFlag <> sw Then sw = dirtyFlag
                If dirtyFlag AndAlso isValid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
                End If

                If Not dirtyFlag Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit

            End With


        End Sub


        ''' <summary>
        ''' Required-field check that returns False at the first field that is Nothing or, for the
        ''' combo box, has no selected value.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields
                If .LayerCountTextBox.Value Is Nothing Then Return False
                If Not .LocationIDComboBox.SelectedValue.HasValue Then Return False
                If .ParentStockLocationNameTextBox.Value Is Nothing Then Return False


                Return True
            End With

        End Function


        ''' <summary>
        ''' Add and Edit are exact complements: no StockLocationID means a new record, and any ID
        ''' means an existing one.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Dim added As Boolean = Not .StockLocationID.HasValue
                Dim edited As Boolean = .StockLocationID.HasValue

                Return New State(added, edited)
            End With

        End Function


        ''' <summary>
        ''' Records the state first and then resets and re-applies the save button's permissions.
        ''' Configuration.Refresh calls Main_RefreshControlPermissions just before this, so the
        ''' re-apply works with the permission type that call chose.
        ''' </summary>
        Public Sub RefreshState()
            Try

                With _cfg.Fields

                    _currentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _CFG.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Does nothing unless the save button currently has Edit permission, which also covers the
        ''' Alt+S path. After a successful pre-save and save, the defaults (close on save True,
        ''' reset on save False) set the dialog result to OK. With both False, the screen is marked
        ''' uninitialised and refreshed. With reset True, the second block refreshes it, and if
        ''' close is also True it both sets OK and refreshes.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim isValid As Boolean = True

            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then

                'Run PreSave Checks
                If _cfg.DataBinder.Main_PreSave Then

                    'Save
                    Dim saveSuccessful As Boolean = _cfg.DataBinder.Main_Save

                    'Test if Save Successful
                    If saveSuccessful And isValid Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            ' Clearing IsInitialised forces Configuration.Refresh to reload the
                            ' controls even when the binder is no longer dirty.
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.Refresh() 'Refresh
                            End If
                        End If
                    End If

                    'If IsResetOnSave = true then Reset else Close
                    If saveSuccessful And isValid Then
                        If _cfg.IsResetOnSave Then 'Reset Screen
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                End If

            End If


        End Sub


        ''' <summary>
        ''' Sets a Cancel result and closes the dialog without checking for unsaved changes.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields


                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub


    End Class

End Namespace
