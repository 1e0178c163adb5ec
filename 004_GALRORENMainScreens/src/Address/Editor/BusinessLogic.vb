' Drives an address editor screen whose controls, data binder, dialog form and flags all come from
' the Configuration object given to the constructor. Text box edits mark the binder dirty and
' recompute the modal permissions of the save, cancel, delete and postcode map buttons, and a
' postcode edit also recomputes their state permissions. Most handlers pass a ScreenDataException
' or any other exception to SetAbortAndClose, then in Finally show a critical error whenever the
' abort flag is set. Saving runs Main_PreSave before Main_Save, then either ends the dialog with
' OK or reinitialises and refreshes the screen.
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports GALROREN.Common.Enums

Namespace Address.Editor

  Public Class BusinessLogic

    ''' <summary>
    ''' Shared by every handler here; all screen state is reached through it rather than held in
    ''' this class.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Opens PostcodeUrl via MainFormHelpers.ViewItem; unlike the other handlers it has no Try
    ''' block, so any exception goes to the caller.
    ''' </summary>
    Public Sub Main_ExtPostcodeMapButton_Click(sender As Object, e As EventArgs)
      MainFormHelpers.ViewItem(_cfg.Fields.PostcodeUrl)
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus backwards and forwards. F12 and F11 only highlight a button, while
    ''' Alt+S and Alt+C press it, but only when its current permission is Enabled. Each matched key
    ''' exits at once, and unmatched keys do nothing.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then
            .SelectNextControl(.Screen.ActiveControl, False)
            Exit Sub
          ElseIf e.KeyCode = Keys.F8 Then
            .SelectNextControl(.Screen.ActiveControl, True)
            Exit Sub
          ElseIf e.KeyCode = Keys.F12 Then
            .Fields.MainSaveButton.Highlight()
            Exit Sub
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' MainSaveButton_Click checks this same permission again, so the check here only stops
            ' the focus from moving to a locked button.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          ElseIf e.KeyCode = Keys.F11 Then
            .Fields.MainCancelButton.Highlight()
            Exit Sub
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' This test does not depend on whether this call caught anything, so an abort flag set
        ' earlier also brings up the critical error here.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Each field edit marks the binder dirty before recomputing permissions, because the save,
    ''' cancel and map rules all read IsDirty.
    ''' </summary>
    Public Sub Address1TextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub Address2TextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub Address3TextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub CountyTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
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
    ''' Unlike the other text boxes, this also calls RefreshState, because the map button's state
    ''' lock depends on whether a postcode is present.
    ''' </summary>
    Public Sub PostCodeTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
          RefreshState()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub TownTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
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
    ''' Keeps a flag in a Static local, so it persists between calls on this instance. For example,
    ''' the first edit makes dirty True against a remembered False, which locks the map button.
    ''' Later calls while still dirty leave the map button alone, until a refresh makes dirty False
    ''' again and re-enables it.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        Dim f As Fields = _cfg.Fields
        Dim bIsDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim bIsValid As Boolean = True
        Static bWasDirty As Boolean
        If Not Main_IsValid() Then bIsValid = False
        Select Case bIsDirty <> bWasDirty
          Case True
            ' dirty changed from old loop so redo save
            bWasDirty = bIsDirty
            If bIsDirty Then
              f.Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = PermissionType.OpposeSecurity
            Else
              f.Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End If
        End Select

        ' Save is enabled only when there are unsaved changes and Main_IsValid passes. For
        ' example, a dirty form with an empty town keeps save locked.
        If bIsDirty AndAlso bIsValid Then
          f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.OpposeSecurity
        End If
        If Not bIsDirty Then
          f.MainCancelButton.ResetCaption()
        Else
          f.MainCancelButton.Caption = "&Cancel"
        End If
        ' Cancel stays enabled in every case, and only its caption tracks the dirty flag.
        f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        ' Delete requires an existing record, so a new address with no AddressID cannot be
        ' deleted.
        If f.AddressID.HasValue Then
          f.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          f.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.OpposeSecurity
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when neither Address1TextBox nor TownTextBox has a Value of Nothing. The
    ''' other fields are not checked.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        Dim f As Fields = _cfg.Fields
        Dim bIsValid As Boolean
        If IsNothing(f.Address1TextBox.Value) Then
            bIsValid = False
        ElseIf IsNothing(f.TownTextBox.Value) Then
            bIsValid = False
        Else
            bIsValid = True
        End If
        Return bIsValid
    End Function
    ''' <summary>
    ''' Derives all three flags from AddressID and the postcode: no ID, has ID, and postcode Value
    ''' is Nothing, passed to State in that order.
    ''' </summary>
    Protected Function GetState() As State
        Dim f As Fields = _cfg.Fields
        Return New State(Not f.AddressID.HasValue, f.AddressID.HasValue,
                                 IsNothing(f.PostCodeTextBox.Value))
    End Function

    ''' <summary>
    ''' Cached by RefreshState so other code can read the last computed state through CurrentState
    ''' without recomputing it.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    ''' <summary>
    ''' Resets all three buttons first, so a lock from an earlier postcode state does not survive
    ''' once a postcode is entered. Applying permissions last combines the state setting with the
    ''' modal ones set elsewhere.
    ''' </summary>
    Public Sub RefreshState()

      Try
        With _cfg.Fields
          _currentState = GetState()

          'locks all button
          .MainSaveButton.ControlPermissions.ResetState()
          .MainDeleteButton.ControlPermissions.ResetState()
          .Main_ExtPostcodeMapButton.ControlPermissions.ResetState()
          'sets the button to lock in the states
          If _currentState.HasNoPostcode Then
            .Main_ExtPostcodeMapButton.ControlPermissions.StatePermissionType = PermissionType.OpposeSecurity
          End If
          ''applys the lock(permission) set
          .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainDeleteButton.ControlPermissions.ApplyPermissionType()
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
    ''' Does nothing unless save is enabled and Main_PreSave returns True. After a successful
    ''' Main_Save, IsCloseOnSave sets DialogResult to OK. Otherwise, without IsResetOnSave, the
    ''' saved AddressID goes into SpawnParameters, so the refresh reloads that record.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim bContinue As Boolean = True
      With _cfg.Fields
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
          If _cfg.DataBinder.Main_PreSave() Then
            Dim lSaved As Boolean = _cfg.DataBinder.Main_Save()
            If lSaved And bContinue Then
              If _cfg.IsCloseOnSave Then
                _cfg.DialogForm.DialogResult = DialogResult.OK
              Else
                If Not _cfg.IsResetOnSave Then
                  _cfg.IsInitialised = False
                  _cfg.SpawnParameters.AddressID = .AddressID
                  _cfg.Refresh()
                End If
              End If
            End If
            ' This second block runs on its own, so with both IsCloseOnSave and IsResetOnSave set,
            ' the result is set and the screen is also refreshed.
            If lSaved And bContinue Then
              If _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
              End If
            End If
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Closes with Cancel without checking the dirty flag, so unsaved edits are dropped without a
    ''' prompt.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
      End With
    End Sub

    ''' <summary>
    ''' Sets OK only when Delete_Action reports success. It calls through _cfg.BusinessLogic rather
    ''' than this instance directly.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        If _cfg.BusinessLogic.Delete_Action() Then _cfg.DialogForm.DialogResult = DialogResult.OK
      End With
    End Sub

    ''' <summary>
    ''' Perform the delete action for this screen.
    ''' </summary>
    ''' <returns>True for success, false for a failure.</returns>
    Friend Function Delete_Action() As Boolean
      ' Clearing AddressID makes the next Main_RefreshControlPermissions lock the delete button.
      ' Because this always returns True, DeleteButton_Click always sets OK.
      _cfg.Fields.AddressID = Nothing
      Return True
    End Function

  End Class

End Namespace
