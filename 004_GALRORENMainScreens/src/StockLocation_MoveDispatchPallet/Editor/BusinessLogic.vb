' Written for StockLocation_MoveDispatchPallet.Editor (this file stands nowhere for it), following the
' BusinessLogic of its twin screen StockLocation_MoveDeliveryPallet.Editor, whose Fields, DataBinder,
' CustomMethods and View match this screen's member for member.
Imports System.ComponentModel
Imports System.Configuration
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Dtos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Popups
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Main.Screens.My.Resources

Namespace StockLocation_MoveDispatchPallet.Editor
  ''' <summary>
  ''' Event handlers and screen rules for the move-dispatch-pallet editor dialog. Every member
  ''' reaches the controls, the data binder and the custom methods through the Configuration passed
  ''' to the constructor. The Controller attaches the click, text-changed and validated events to
  ''' these methods.
  ''' </summary>
  Public Class BusinessLogic
    ''' <summary>
    ''' The owning screen configuration, which also holds this instance, so each side can reach the
    ''' other.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set only by RefreshState. Because State is a Structure, both flags read False until the
    ''' first RefreshState.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#Region "PARENT STUFF"
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg

          ' F7 and F8 move focus backward and forward through the tab stops, wrapping at the ends.
          ' F12 and F11 only highlight the save and cancel buttons, while Alt+S and Alt+C actually
          ' run them.
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' The permission check stops the shortcut from saving while
            ' Main_RefreshControlPermissions has disabled the button, for example when nothing is
            ' dirty or a name has no value.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Update Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If

        End With

      Catch ex As ScreenDataException
        ' A ScreenDataException passes its own parameter text and user message; any other
        ' exception is recorded with defaults. In both cases the Finally block reports a critical
        ' screen error once the abort flag is set.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    Public Sub ParentStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' Any edit marks the binder dirty. That lets Save enable and Cancel relabel, and makes a
          ' later Refresh reload the controls.
          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    Public Sub StockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    Public Sub StockLocationNameTextBox_Validated(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The custom validation runs only when the text differs from the remembered previous
          ' text, so tabbing through without editing does not repeat it.
          If .StockLocationNameTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocationNameTextBox_Validated(sender, e)
            ' A result flagged as a screen data exception is thrown and aborts the screen through
            ' the Catch below. A plain message is only shown, and editing continues.
            If _cfg.CustomMethodResult.IsScreenDataException Then
              Throw New ScreenDataException(_cfg.CustomMethodResult)
            ElseIf _cfg.CustomMethodResult.HasMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
            ' Remembers the current text so the next Validated skips the check. This line is not
            ' reached when the custom method throws.
            .StockLocationNameTextBox.ResetPrevText()
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
#End Region

#Region "MAIN"
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
      ' This Static local keeps the last seen dirty flag between calls, separately for each
      ' instance of this class.
      Static Main_TabIsDirty As Boolean
      With _cfg.Fields
        Dim dIsDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim allValid As Boolean = True

        If Not Main_IsValid() Then
          allValid = False
        End If

        If dIsDirty <> Main_TabIsDirty Then
          Main_TabIsDirty = dIsDirty
        End If

        ' Save is enabled only when the form is both dirty and valid. For example, editing the
        ' stock location name while the parent name has no value keeps Save disabled.
        If dIsDirty AndAlso allValid <> False Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Update
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Cancel shows "&Cancel", with its Alt+C accelerator, only while there are unsaved edits,
        ' and its default caption otherwise. It stays enabled in both cases.
        If Not dIsDirty Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If

        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Update

      End With
    End Sub
    ''' <summary>
    ''' Valid only when both editable name boxes hold a value; the current-location boxes are not
    ''' checked.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        If .ParentStockLocationNameTextBox.Value Is Nothing Then
          Return False
        End If
        If .StockLocationNameTextBox.Value Is Nothing Then
          Return False
        End If

        Return True
      End With
    End Function
    Protected Function GetState() As State

      With _cfg.Fields
        ' A missing StockLocationID means a new record, so exactly one of the two State flags is
        ' True.
        Dim isNewRecord As Boolean = Not .StockLocationID.HasValue
        Dim isExistingRecord As Boolean = .StockLocationID.HasValue

        Return New State(isNewRecord, isExistingRecord)
      End With

    End Function
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()
          ' Resets the save button's permission state and reapplies it so the button matches the
          ' freshly computed state.
          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim result As Boolean = True
      Dim isValid As Boolean = True

      With _cfg
        ' Nothing happens unless Save is enabled and the binder's PreSave check passes. Because of
        ' AndAlso, PreSave is evaluated only after the permission check succeeds.
        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Update AndAlso .DataBinder.Main_PreSave Then
          result = .DataBinder.Main_Save()

          If result And isValid Then
            ' With the defaults (close on save True, reset on save False), a successful save
            ' closes the dialog with OK. With neither flag set, the screen is reinitialised and
            ' refreshed before PostSave runs.
            If _cfg.IsCloseOnSave Then
              .DialogForm.DialogResult = DialogResult.OK
            ElseIf Not _cfg.IsResetOnSave Then
              .IsInitialised = False
              _cfg.Refresh()
            End If
          End If

          Try
            ' PostSave runs whether or not the save succeeded, and it receives the result. If it
            ' throws, the exception is logged and the method returns, which skips the reset below.
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, result)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            Return
          End Try

          ' The reset-on-save path reinitialises only after PostSave has run, unlike the plain
          ' refresh path above.
          If result And isValid AndAlso _cfg.IsResetOnSave Then
            .IsInitialised = False
            _cfg.Refresh()
          End If
        End If
      End With
    End Sub
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Setting DialogResult on the modal dialog closes it without a prompt, even when edits are
        ' unsaved.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
      End With
    End Sub
#End Region

  End Class
End Namespace
