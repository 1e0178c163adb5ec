' Handles the template-file editor's user events: button clicks and text edits arrive through
' handlers the Controller wires, key presses through Configuration.KeyDown, and all of them act on
' the shared Configuration that holds the fields, data binder and dialog form. Text edits and file
' selection mark the data binder dirty and then call Main_RefreshControlPermissions, which enables
' Save only when the data is dirty and Main_IsValid passes. RefreshState derives Add or Edit from
' whether TemplateFileID is set and reapplies the Save and Delete permissions. Several handlers
' send exceptions to SetAbortAndClose and then raise a critical screen error if the configuration
' is flagged to abort.
Namespace TemplateFile.Editor

  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set by RefreshState from GetState, so it holds the Add/Edit mode as of the last refresh.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Delegates file selection to CustomMethods, stores the result on the configuration and shows
    ''' its user message if it has one; an exception here is only logged and does not flag the
    ''' screen to abort.
    ''' </summary>
    Sub Main_SelectFileButton_Click(sender As System.Object, e As System.EventArgs)
      Dim fields As Fields = _cfg.Fields
      Try

        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_SelectFileButton_Click(sender, e)

        If _cfg.CustomMethodResult.HasMessage Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        End If

      Catch ex As System.Exception
        MainForm.LogCustomMethodException(ex)
      End Try
    End Sub

    ''' <summary>
    ''' F-key checks come before the Alt combinations. F7 and F8 move focus backward and forward
    ''' among tab stops, and F12 and F11 only highlight Save and Cancel. Alt+S and Alt+C select the
    ''' button and run its click handler, but only when that button's current permission is Change.
    ''' </summary>
    Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = System.Windows.Forms.Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
            .Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Change Then
              .Fields.MainSaveButton.Select()
              ' Nothing is passed for sender and event arguments; MainSaveButton_Click reads
              ' neither.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
            .Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Change Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Sets the binder dirty on any text change without comparing against the loaded value, then
    ''' refreshes permissions so Save can become enabled and the Cancel caption switches.
    ''' </summary>
    Public Sub TemplateDescTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
      Try
        Dim fields As Fields = _cfg.Fields

        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotApplicable)

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the description handler: any change to the name marks the data dirty and
    ''' reevaluates the button permissions.
    ''' </summary>
    Public Sub TemplateNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
      Try
        Dim fields As Fields = _cfg.Fields

        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotApplicable)

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Sets the modal permission of the three main buttons. Save is Change only when the data is
    ''' dirty and valid, Cancel is always Change, and Delete is Change only once TemplateFileID
    ''' exists. Example: on a new record with a name and description typed but no file chosen, the
    ''' data is dirty but invalid, so both Save and Delete are disabled.
    ''' </summary>
    Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
      Dim fields As Fields = _cfg.Fields
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim isValid As Boolean = True
      Static _isDirty As Boolean

      If Not Me.Main_IsValid Then
        isValid = False
      End If

      If isDirty <> _isDirty Then
        _isDirty = isDirty
      End If

      If isDirty = True AndAlso isValid <> False Then
        fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Change
      Else
        fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
      End If

      ' Clean data keeps the button's default caption; dirty data relabels it with C as the access
      ' key, matching the Alt+C shortcut in KeyDown.
      If Not isDirty Then
        fields.MainCancelButton.ResetCaption()
      Else
        fields.MainCancelButton.Caption = "&Cancel"
      End If
      fields.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Change

      If fields.TemplateFileID IsNot Nothing Then
        fields.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Change
      Else
        fields.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
      End If

    End Sub

    ''' <summary>
    ''' Requires a file reference, a description and a name; each check tests only for Nothing, not
    ''' for empty text.
    ''' </summary>
    Function Main_IsValid() As Boolean
      Dim fields As Fields = _cfg.Fields
      If fields.FileRefID Is Nothing Then
        Return False
      End If
      If fields.TemplateDescTextBox.Value Is Nothing Then
        Return False
      End If
      If fields.TemplateNameTextBox.Value Is Nothing Then
        Return False
      End If
      Return True
    End Function

    ''' <summary>
    ''' Exactly one flag is True: no TemplateFileID means a new record (Add), otherwise an existing
    ''' one (Edit).
    ''' </summary>
    Protected Function GetState() As State

      Dim add As Boolean = False
      Dim edit As Boolean = False
      Dim fields As Fields = _cfg.Fields

      If fields.TemplateFileID Is Nothing Then
        add = True
      Else
        edit = True
      End If

      Return New State(add, edit)

    End Function

    ''' <summary>
    ''' Recomputes the mode, then resets and reapplies the Save and Delete permissions.
    ''' Configuration.Refresh calls this right after Main_RefreshControlPermissions.
    ''' </summary>
    Public Sub RefreshState()
      Try
        Dim fields As Fields = _cfg.Fields
        _currentState = GetState()
        fields.MainSaveButton.ControlPermissions.ResetState()
        fields.MainDeleteButton.ControlPermissions.ResetState()
        fields.MainSaveButton.ControlPermissions.ApplyPermissionType()
        fields.MainDeleteButton.ControlPermissions.ApplyPermissionType()
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Returns at once unless Save currently has Change permission, which also guards the Alt+S
    ''' path. It saves only when Main_PreSave passes. After a successful save with IsCloseOnSave
    ''' (the default), the dialog result becomes OK. With both flags False, the saved ID is carried
    ''' into SpawnParameters and the screen is reinitialised and refreshed. With IsResetOnSave, the
    ''' screen is reinitialised and refreshed without that step.
    ''' </summary>
    Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
      Dim isSuccessful As Boolean = True
      Dim fields As Fields = _cfg.Fields
      If Not fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Change Then
        Return
      End If
      If _cfg.DataBinder.Main_PreSave() Then
        Dim savedOK As Boolean = _cfg.DataBinder.Main_Save()
        If savedOK And isSuccessful Then
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
          Else
            If Not _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              ' IsInitialised was just cleared, so the Refresh that follows runs RefreshControls
              ' with this ID in the spawn parameters.
              _cfg.SpawnParameters.TemplateFileID = fields.TemplateFileID
              _cfg.Refresh()
            End If
          End If
        End If
        If savedOK And isSuccessful Then
          If _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Sets the result to Cancel and closes whether or not there are unsaved changes; no
    ''' confirmation is asked.
    ''' </summary>
    Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
      Dim fields As Fields = _cfg.Fields
      _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
      _cfg.DialogForm.Close()
    End Sub

    ''' <summary>
    ''' The result becomes OK only if the user answers Yes and the binder's Delete reports success;
    ''' otherwise the dialog stays open.
    ''' </summary>
    Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)
      Dim fields As Fields = _cfg.Fields
      If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = System.Windows.Forms.DialogResult.Yes Then
        If _cfg.DataBinder.Delete Then
          _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
      End If
    End Sub

  End Class

End Namespace
