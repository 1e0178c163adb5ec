' Drives the Destruction Approval import editor: keyboard shortcuts, button permissions, screen
' state and the save and cancel handlers. Saving goes through MainSaveButton_Click, which calls
' Main_PreSave_Action. That method locks both buttons, runs the configuration's Import custom
' method and unlocks the buttons only if the import fails. On success the dialog either closes
' with OK or the configuration is re-initialised and refreshed. Handlers wrapped in Try send
' ScreenDataException and other errors to SetAbortAndClose. Their Finally blocks then raise a
' critical screen error on the main form once the abort flag is set.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.FileTransfer
Imports RalnoRo.WinForms.Controls.Forms
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures

Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers


Namespace ExcelImport_DestructionApproval.Editor

  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Mirrors the record-unlocked flag computed in Main_RefreshControlPermissions.
    ''' </summary>
    Private GettingDataFromDatabase As Boolean

    ''' <summary>
    ''' Set only by RefreshState, through its backing field, from the ClientID presence checked in
    ''' GetState.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

    Public Sub New(config As Configuration)
      Me._cfg = config
    End Sub


#Region " Base Functions "

    ''' <summary>
    ''' Each matched key ends with Exit Try, which still runs the Finally block, so an abort raised
    ''' inside a click handler is reported.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      ' Handle KeyDown event for general screen controls here...
      Try
        With Me._cfg
          ' F7 moves focus backwards from the active control and F8 moves it forwards.
          If e.KeyCode = Keys.F7 Then
            Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)
            Exit Try
          End If
          If e.KeyCode = Keys.F8 Then
            Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
            Exit Try
          End If
          If e.KeyCode = Keys.F12 Then
            Me._cfg.Fields.MainSaveButton.Highlight()
            Exit Try
          End If
          ' Comparison binds tighter than And, so this reads as Alt pressed and key S. The save
          ' only runs when the button's current permission is Enabled, the same check
          ' MainSaveButton_Click repeats.
          If e.Alt And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
            Exit Try
          End If
          If e.KeyCode = Keys.F11 Then
            Me._cfg.Fields.MainCancelButton.Highlight()
            Exit Try
          End If
          If e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            Exit Try
          End If
        End With
      Catch exSD As ScreenDataException
        Me._cfg.SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage, Nothing)
      Catch ex As Exception
        Me._cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
      End Try
    End Sub

#End Region

#Region " Screen Functions "

    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      With Me._cfg.Fields
        Dim modeRecordIsUnlocked As Boolean = True
        Dim gridOrRecordIsUnlocked As Boolean = True

        ' Both flags are fixed at True here, so each call leaves the save button Enabled and sets
        ' the cancel caption to &Cancel.
        If modeRecordIsUnlocked <> GettingDataFromDatabase Then
          GettingDataFromDatabase = modeRecordIsUnlocked
        End If

        ' MainSaveButton
        If modeRecordIsUnlocked AndAlso gridOrRecordIsUnlocked Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' MainCancelButton
        If modeRecordIsUnlocked = False Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled


      End With
    End Sub

    Protected Function GetState() As State
      With Me._cfg.Fields
        ' ClientID is nullable: no value means insert mode and a value means an existing record,
        ' so the two flags are always opposites.
        Dim isInsertMode As Boolean = Not (.ClientID.HasValue)
        Dim isExistingMode As Boolean = (.ClientID.HasValue)
        Return New State(isInsertMode, isExistingMode)
      End With
    End Function

    Public Sub RefreshState()
      Try
        With Me._cfg.Fields
          _currentState = GetState()

          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With
      Catch exSD As ScreenDataException
        Me._cfg.SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage, Nothing)
      Catch ex As Exception
        Me._cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If Me._cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
      End Try
    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
      Dim refreshAll As Boolean = True
      With Me._cfg.Fields
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
          If Me._cfg.BusinessLogic.Main_PreSave_Action() Then
            Dim action As Integer = 1
            ' CInt(True) is -1 in Visual Basic, so 1 And -1 = 1 and this test passes whenever
            ' refreshAll is True.
            If (1 And CInt(refreshAll)) Then
              ' Close-on-save ends the dialog with OK. Otherwise, unless reset-on-save is set, the
              ' screen is re-initialised for the same ClientID through the spawn parameters.
              If (Me._cfg.IsCloseOnSave) Then
                Me._cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
              ElseIf Not Me._cfg.IsResetOnSave Then
                Me._cfg.IsInitialised = False
                Me._cfg.SpawnParameters.ClientID = .ClientID
                Me._cfg.Refresh()
              End If
            End If

            ' Reset-on-save re-initialises without copying ClientID into the spawn parameters. If
            ' close-on-save is also set, both the OK result and this reset apply.
            If (action And CInt(refreshAll)) AndAlso Me._cfg.IsResetOnSave Then
              Me._cfg.IsInitialised = False
              Me._cfg.Refresh()
            End If
          End If
        End If
      End With
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
      With Me._cfg.Fields
        ' Setting the result before Close lets the caller of the dialog see Cancel.
        Me._cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cfg.DialogForm.Close()
      End With
    End Sub

#End Region

#Region " Custom Functions "

    Friend Sub PostInitialise_Action()

      With Me._cfg.Fields
        .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
        .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
      End With

    End Sub

    ''' <summary>
    ''' Returns True only when the import succeeded. Both buttons are disabled, and the change
    ''' applied, before the import starts, so the DoEvents calls made during progress updates cannot
    ''' trigger a second save or cancel. On failure the message is shown and the buttons are
    ''' re-enabled. On success they stay disabled for the close or refresh that follows.
    ''' </summary>
    Friend Function Main_PreSave_Action() As Boolean
      Dim result As ICustomMethodResult

      With Me._cfg.Fields
        MousePointerHelper.ShowUIHourGlass()
        .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
        .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainCancelButton.ControlPermissions.ApplyPermissionType()
        result = Me._cfg.CustomMethods.Import
        MousePointerHelper.HideUIHourGlass()
        If Not result.Success Then
          If result.HasMessage Then
            MessageBoxHelper.ShowOK(result.UserMessage, False)
          End If
          .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
          .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainCancelButton.ControlPermissions.ApplyPermissionType()
        End If
        Return result.Success

      End With
    End Function


#End Region

  End Class

End Namespace
