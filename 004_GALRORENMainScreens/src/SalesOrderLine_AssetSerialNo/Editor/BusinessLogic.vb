' Drives the asset serial number editor: keyboard shortcuts, reactions to field changes, the save
' and cancel buttons, and recalculating totals after a save. Configuration owns the shared
' objects, so every member reaches the fields, data binder and dialog through _cfg. Typing into
' the new serial number box marks the binder dirty, and Main_RefreshControlPermissions then
' enables Save once Main_IsValid passes. A save runs PreSave and Save, then chooses whether to
' close or refresh, then calls PostSave, which recalculates sales order line totals for the loaded
' asset. Event handlers catch any exception, record it through SetAbortAndClose and escalate to
' MainForm.ScreenCriticalError when the abort flag is set.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_AssetSerialNo.Editor

Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration supplied to the constructor; every member reads fields, binder
    ''' and dialog through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Recomputed by RefreshState from whether a sales order line ID is loaded.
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

#Region "Button Handlers"

    ''' <summary>
    ''' Maps function keys to navigation and Alt shortcuts to the save and cancel actions. Alt+S and
    ''' Alt+C act only while the matching button's current permission is Enabled, so a shortcut
    ''' cannot save or cancel when the button itself is disabled.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

        Try
            With _cfg

                If e.KeyCode = Windows.Forms.Keys.F7 Then

                    ' F7 moves focus backward and F8 forward through tab-stop controls, wrapping
                    ' at the ends.
                    .SelectNextControl(.Screen.ActiveControl, False)

                ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then

                    .SelectNextControl(.Screen.ActiveControl, True)

                ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then

                    ' F12 and F11 only highlight their buttons; they do not run them.
                    .Fields.MainSaveButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.S Then

                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        ' Selecting the button first moves focus off the text box before the save
                        ' handler runs with no sender or event args.
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then

                    .Fields.MainCancelButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then

                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If

            End With
        Catch ex As Common.Structures.ScreenDataException

            ' Screen data errors carry parameter and user-facing text, so they are passed on
            ' separately from the generic case below.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            ' Runs after either catch; any abort recorded on the configuration ends in a critical
            ' screen error report.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region "Field Change Handlers"

    ''' <summary>
    ''' Loads the asset ID and current serial number stored on the selected sales order line, or
    ''' clears both when no line ID is set; each value comes from its own Get call.
    ''' </summary>
    Public Sub SalesOrderLineID_TextChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                If .SalesOrderLineID.HasValue Then
                    .AssetID = APSV.DataLayer.SalesOrderLine.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine.Fields.ASSETID, True)
                Else
                    .AssetID = Nothing
                End If
                If .SalesOrderLineID.HasValue Then
                    .AssetSerialNo = APSV.DataLayer.SalesOrderLine.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine.Fields.ASSETSERIALNO, True)
                Else
                    .AssetSerialNo = Nothing
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub NewAssetSerialNoTextBox_TextChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields

                ' Any edit marks the screen dirty before permissions are recomputed, so Save and
                ' the Cancel caption react to each keystroke.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.UserInteraction)

            End With
        Catch ex As Common.Structures.ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region "Control Permissions"

    ''' <summary>
    ''' Save is enabled only when the binder is dirty and Main_IsValid passes, and Cancel is always
    ''' enabled. For example, a freshly loaded screen that is not dirty gets a disabled Save and its
    ''' default Cancel caption. Typing a serial number makes it dirty and valid, which enables Save
    ''' and sets the Cancel caption to "&amp;Cancel".
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Static wasDirty As Boolean

            Dim isValid As Boolean = True

            If Not Main_IsValid() Then
                isValid = False
            End If
            If isDirty <> wasDirty Then
                wasDirty = isDirty
            End If
            If isDirty AndAlso isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

        End With

    End Sub

#End Region

#Region "Is Valid"

    ''' <summary>
    ''' Fails only when the new serial number box has no value at all.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        If _cfg.Fields.NewAssetSerialNoTextBox.Value Is Nothing Then Return False

        Return True

    End Function

#End Region

#Region "State"

    ''' <summary>
    ''' Add when no sales order line ID is set and Edit when one is, so exactly one flag is true.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(Add:=(Not .SalesOrderLineID.HasValue), Edit:=(.SalesOrderLineID.HasValue))
        End With

    End Function

    Public Sub RefreshState()

        Try
            With _cfg.Fields

                _currentState = GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As Common.Structures.ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region "Save"

    ''' <summary>
    ''' Runs only when Save is enabled and PreSave agrees. With the default IsCloseOnSave, the
    ''' dialog result becomes OK. Otherwise, unless IsResetOnSave is set, the screen reinitialises
    ''' on the same sales order line ID. PostSave runs after any successful save, and the reset path
    ''' refreshes only after PostSave.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

        Const isValidated As Boolean = True
        Dim isCommitted As Boolean = False

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If _cfg.DataBinder.Main_PreSave Then
                    Dim isSaveResult As Boolean = _cfg.DataBinder.Main_Save()
                    If isSaveResult Then isCommitted = True
                    If isSaveResult And isValidated Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                ' Keeps the screen on the saved line when it refreshes.
                                _cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID
                                _cfg.Refresh()
                            End If
                        End If
                    End If
                    If isCommitted Then
                        _cfg.BusinessLogic.PostSave()
                    End If
                    If isSaveResult And isValidated AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If
        End With

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)

        With _cfg.Fields

            ' Closes the dialog with a Cancel result without checking for unsaved changes.
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()
            Exit Sub

        End With

    End Sub

#End Region

#Region "Form Specific"

    ''' <summary>
    ''' Recalculates sales order line totals keyed by the asset ID loaded for this line, committing
    ''' rather than only validating. On failure it logs non-validation errors, shows the user
    ''' message and returns False.
    ''' </summary>
    Friend Function PostSave() As Boolean

        With _cfg.Fields

            Dim isValid As Boolean = True

            Const validateOnly As Boolean = False
            Dim psr As ProcResult = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(Nothing, validateOnly, Nothing, .AssetID, False, Nothing, Nothing)
            If Not psr.Success Then
                isValid = False
                If psr.IsNotValidation Then
                    MainForm.LogScreenProcResultError(psr)
                End If
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(psr.UserErrorMessage(Nothing, Nothing), False)
            End If

            Return isValid
        End With

    End Function

#End Region

End Class

End Namespace
