' Drives an editor that changes an asset's type. It reacts to shortcut keys and to the new-type
' combo box, and keeps the save and cancel buttons in step with the binder's dirty flag and the
' validity check. Choosing a type looks up its name, marks the binder dirty and refreshes
' permissions. Save runs the binder's pre-save check, a Yes/No confirmation, the binder save and a
' totals procedure, then closes or refreshes the screen. Handlers that catch errors pass them to
' SetAbortAndClose, and once the abort flag is set, to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Namespace Asset_TypeUpdate.Editor
Public Class BusinessLogic

#Region "Constructor"

    Private ReadOnly _cfg As Configuration '--Our Configuration object

    Public Sub New(config As Configuration)

        _cfg = config

    End Sub

#End Region

#Region "Key Down"

    ''' <summary>
    ''' F7 and F8 differ only in the Boolean passed to SelectNextControl. Alt+S and Alt+C select the
    ''' button and call its click handler with Nothing, but only when its current permission is
    ''' Enabled.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try

            With _cfg
                If e.KeyCode = Keys.F7 Then '--Tab selection forward thru the screen.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then '--Tab selection forward thru the screen.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then '--Activate the button
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf (e.Alt And (e.KeyCode = Keys.S)) Then '--Raise the click event of the button if enabled.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then '--Activate the button
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf (e.Alt And (e.KeyCode = Keys.C)) Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then '--Raise the click event of the button if enabled.
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch dEx As Structures.ScreenDataException
            _cfg.SetAbortAndClose(dEx, dEx.Message, dEx.ParameterText, dEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Finally checks the abort flag after either catch, so any error recorded above
            ' reaches ScreenCriticalError.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region " Events "

    Public Sub NewAssetTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                ' The name comes from the AssetType row for the selected ID and is kept for the
                ' confirmation text in PreSave. Clearing the selection clears the name.
                If .NewAssetTypeIDComboBox.SelectedValue.HasValue Then
                    .NewAssetTypeName = APSV.DataLayer.AssetType.Get(.NewAssetTypeIDComboBox.SelectedValue).GetSingleValue(Of String)(DAL.Silos.AssetType.Fields.ASSETTYPENAME, True)
                Else
                    .NewAssetTypeName = Nothing
                End If
                ' The binder is marked dirty even when the selection is cleared, so Save is then
                ' disabled only because Main_IsValid fails.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With

        Catch dEx As Structures.ScreenDataException
            _cfg.SetAbortAndClose(dEx, dEx.Message, dEx.ParameterText, dEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region " Refresh Methods "

    Private _isDirty As Boolean

    ''' <summary>
    ''' Save is enabled only when the binder is dirty and a new type is selected. Cancel stays
    ''' enabled, with the caption "&amp;Cancel" while dirty. Example: picking a type is dirty and
    ''' valid, so Save is enabled; clearing it again is dirty but invalid, so Save is disabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True
            If Not Main_IsValid() Then isValid = False
            If isDirty <> _isDirty Then _isDirty = isDirty

            If isDirty AndAlso isValid <> False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        End With

    End Sub

    ''' <summary>
    ''' Valid exactly when the new-type combo box has a selected value.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        If Not _cfg.Fields.NewAssetTypeIDComboBox.SelectedValue.HasValue Then
            Return False
        End If
        Return True

    End Function

#End Region

#Region " State Logic "

    ''' <summary>
    ''' The first State argument is true when there is no AssetID and the second when there is one,
    ''' so exactly one of them is true.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(Not .AssetID.HasValue,
                             .AssetID.HasValue)
        End With

    End Function

    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Save permissions are reset and reapplied after the state is recomputed, so the button
    ''' follows the new CurrentState.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields
                _currentState = GetState()
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch dEx As Structures.ScreenDataException
            _cfg.SetAbortAndClose(dEx, dEx.Message, dEx.ParameterText, dEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region " Main Form Save / Cancel Actions "
    ''' <summary>
    ''' Order: permission check, then the binder's Main_PreSave, then PreSave's confirmation. Any
    ''' false result stops before Main_Save, so nothing is saved.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)


        Dim showSuccess As Boolean = True
        Dim showFail As Boolean = False

        With _cfg.Fields



            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                If _cfg.DataBinder.Main_PreSave() Then
                    If _cfg.BusinessLogic.PreSave() Then
                        Dim result As Boolean = _cfg.DataBinder.Main_Save()
                        ' showFail becomes true only when Main_Save succeeded. PostSave therefore
                        ' runs only after a successful save, and after the close or refresh branch
                        ' above.
                        If result Then showFail = True
                        If result And showSuccess Then
                            ' With IsCloseOnSave, only the dialog result is set to OK. Otherwise,
                            ' unless IsResetOnSave is set, the screen is reinitialised for the
                            ' same AssetID through SpawnParameters. IsResetOnSave instead
                            ' refreshes below, after PostSave.
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            Else
                                If Not _cfg.IsResetOnSave = True Then
                                    _cfg.IsInitialised = False '--This is needed to they will load up a static (child) screen with IsInitialised = false.
                                    _cfg.SpawnParameters.AssetID = .AssetID
                                    _cfg.Refresh()
                                End If
                            End If
                        End If

                        If showFail Then _cfg.BusinessLogic.PostSave()

                        If result And showSuccess AndAlso _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False '--This is needed to they will load up a static (child) screen with IsInitialised = false.
                            _cfg.Refresh()
                        End If

                    End If
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Cancel closes the dialog with a Cancel result straight away, without checking for unsaved
    ''' changes.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()

        End With

    End Sub

#End Region

    Friend Function PostSave() As Boolean
        With _cfg.Fields

            Dim isValid As Boolean = True

            ' The totals procedure gets the asset's ID in the fourth position; every other
            ' argument is Nothing or False.
            Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(
            Nothing,
            False,
            Nothing,
            .AssetID,
            False,
            Nothing,
            Nothing)
            ' On failure only non-validation errors are logged, but the user always sees
            ' UserErrorMessage, and False is returned.
            If Not procResult.Success Then
                isValid = False
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
            End If
            Return isValid

        End With
    End Function

    Friend Function PreSave() As Boolean
        With _cfg.Fields
            ' The message shows the current type name from the text box and the new name cached
            ' when the combo box changed.
            Dim message As String = $"Are you sure you want to change the Asset Type of this Asset from {.AssetTypeNameTextBox.Value} to {.NewAssetTypeName}?{vbCrLf}{vbCrLf}Asset Model will be cleared.{vbCrLf}{vbCrLf}If it is on a Service Contact it will no longer be valid and this will need to be fixed."
            If Not String.IsNullOrEmpty(message) Then
                Dim result As DialogResult = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(message)
                ' Only a No answer cancels the save; any other result returns True.
                If result = DialogResult.No Then
                    Return False
                End If
            End If
            Return True
        End With
    End Function
End Class
End Namespace
