' Handles the behaviour of a small dialog that records one pick-list item's stock location name:
' shortcut keys, edit tracking, button permissions, save and cancel. A text change marks the
' DataBinder dirty and recomputes button permissions. RefreshState decides between Add and Edit
' from whether an item ID exists, and locks the text box in Edit. Save and cancel are reached both
' from button clicks and from Alt shortcuts, and save leaves validation and persistence to the
' DataBinder. The methods that catch errors record them through SetAbortAndClose and escalate
' through MainForm.ScreenCriticalError when the abort flag ends up set.
Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Utils
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Combos
Imports RalnoRo.WinForms.Containers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Constants
Imports System.Windows.Forms
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports System.ComponentModel
Imports RalnoRo.WinForms.LookupItems


Namespace PickListItem_Unexpected.Editor
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Snapshot taken by the last RefreshState; until RefreshState first runs, both Add and
        ''' Edit read False (the structure's default).
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Sub New(config As Configuration)
            _cfg = config
        End Sub

        '|/ Helper Routines '\|

        Friend Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg

                    ' F7 and F8 move focus backward and forward through tab stops, wrapping around
                    ' at either end of the dialog.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then
                        ' F12 and F11 only highlight their buttons. Alt+S and Alt+C actually run
                        ' them, and only while the button has full access, so a denied save cannot
                        ' be forced from the keyboard.
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Reached for Alt+S: '=' binds tighter than And, so the test above is Alt
                        ' combined with KeyCode = S.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException supplies its own message, parameter text and user message;
                ' any other exception is recorded with those left Nothing.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\BusinessLogic.vb",
                                      "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\BusinessLogic.vb",
                                      "KeyDown")
            Finally
                ' Runs whether or not this method threw, so an abort flagged inside a called
                ' method also reaches the critical-error handler.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub ItemStockLocationNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    ' Any text edit marks the record dirty, which Main_RefreshControlPermissions
                    ' then uses to enable save. DataBinder.RefreshControls resets IsDirty after
                    ' loading, so a load leaves the record clean.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Leave)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\BusinessLogic.vb",
                                      "ItemStockLocationNameTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\BusinessLogic.vb",
                                      "ItemStockLocationNameTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '|/ Dirty-Control Grids '\|
        Private Main_PreviousIsDirty_GridRows As Boolean
        '|/ Control \|
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            ' Save gets full access only when the record is dirty and Main_IsValid passes,
            ' otherwise it is denied. For example, typing a location while a PickListID is present
            ' enables save, while a clean record or a missing PickListID denies it. Cancel is
            ' always allowed, and its caption reads '&Cancel' only while there are unsaved edits.
            With _cfg.Fields
                Dim isDirty = _cfg.DataBinder.IsDirty
                Dim isValid = True

                If Not Main_IsValid() Then isValid = False
                If isDirty <> Main_PreviousIsDirty_GridRows Then
                    Main_PreviousIsDirty_GridRows = isDirty
                End If

                If isDirty AndAlso isValid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
                End If
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
            End With

        End Sub

        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                ' Both the parent pick list ID and a location value are required. The item ID is
                ' not, so a new item can still validate.
                If Not .PickListID.HasValue Then
                    Return False
                End If

                If .ItemStockLocationNameTextBox.Value Is Nothing Then
                    Return False
                End If

                Return True

            End With

        End Function

        '|/ State \|
        Protected Function GetState() As State

            With _cfg.Fields
                ' Add and Edit are always opposites: no PickListItemID means a new item, and any
                ' value means an existing one.
                Return New State(
                    Add:=Not .PickListItemID.HasValue,
                    Edit:=.PickListItemID.HasValue
                )
            End With

        End Function

        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' Resetting first clears a ReadOnly left over from an earlier Edit state, so
                    ' the text box becomes editable again in Add. The two Apply calls then push
                    ' the combined permissions onto the controls.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .ItemStockLocationNameTextBox.ControlPermissions.ResetState()

                    If _currentState.Edit Then
                        .ItemStockLocationNameTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    End If

                    .ItemStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\BusinessLogic.vb",
                                      "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\BusinessLogic.vb",
                                      "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

            Dim isValid As Boolean = True

            ' Re-checked here because both the button click and Alt+S land in this method.
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess Then
                ' Main_PreSave shows any validation messages itself; a False result stops before
                ' anything is written.
                If _cfg.DataBinder.Main_PreSave() Then
                    Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()
                    If isSaved And isValid Then
                        ' With IsCloseOnSave (True by default), the dialog returns OK. Otherwise
                        ' the screen reinitialises and reloads, through the Else branch when
                        ' IsResetOnSave is off or through the block below when it is on.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                ' Clearing IsInitialised makes Refresh clear and reload the fields
                                ' and run PostInitialise again, as on first show.
                                _cfg.IsInitialised = False
                                _cfg.Refresh()
                            End If
                        End If
                    End If
                    If isSaved And isValid And _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If
            End If

        End Sub

        Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                ' DialogResult is set before Close so the caller sees Cancel. No save or dirty
                ' check happens, so unsaved edits are dropped.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

    End Class
End Namespace
