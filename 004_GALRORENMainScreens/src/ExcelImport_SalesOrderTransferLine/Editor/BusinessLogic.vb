' Drives the import dialog's keyboard shortcuts, the access state of its two buttons, and the save
' path that runs the import. Configuration calls Main_RefreshControlPermissions and RefreshState
' from its Refresh, and Controller routes both buttons' Click events to the handlers here. A save
' denies both buttons and runs CustomMethods.Import. On success it either ends the dialog with OK,
' or clears IsInitialised and refreshes, which makes PostInitialise_Action grant full access
' again. Errors in key handling or state refresh are recorded on the configuration and reported
' through the main form's critical error screen.
Imports GALROREN.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Enumerations
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures

Namespace ExcelImport_SalesOrderTransferLine.Editor

  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Replaced on every RefreshState and only ever set from GetState, so Add and Edit are always
    ''' opposite.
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
    ''' F7 and F8 move focus backward and forward through tab stops, and F12 and F11 only highlight
    ''' Save or Cancel. Alt+S and Alt+C act as clicks, but only when that button currently has full
    ''' access.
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
          ElseIf e.KeyCode = Keys.S AndAlso e.Alt Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowFullAccess Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.KeyCode = Keys.C AndAlso e.Alt Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowFullAccess Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch appDataExc As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(appDataExc)
      Catch exc As Exception
        _cfg.SetAbortAndClose(exc)
      Finally
        ' Runs after either catch, so an abort recorded by any failure above is reported here.
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Private _Main_IsActive As Boolean

    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      With _cfg.Fields
        Dim definedIsNew As Boolean = True 'we always insert, no existing case
        Dim definedIsAllowedWithToken As Boolean = True
        If definedIsNew <> _Main_IsActive Then
          _Main_IsActive = definedIsNew
        End If
        ' With both flags fixed at True, the save button gets full modal access; the deny branch
        ' is not reached with these values.
        If definedIsNew AndAlso definedIsAllowedWithToken <> False Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AllowFullAccess
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AllowDenyAccess
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.AllowFullAccess
      End With
    End Sub

    ''' <summary>
    ''' Add is True when no sales order ID is set and Edit when one is, so exactly one of them
    ''' holds.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State _
          (
            .SalesOrderID.HasValue = False,
            .SalesOrderID.HasValue
          )
      End With
    End Function

    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()
          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch appDataExc As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(appDataExc)
      Catch exc As Exception
        _cfg.SetAbortAndClose(exc)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Nothing happens unless the save button has full access, so a click while an import has the
    ''' buttons denied starts nothing.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim performDialogue As Boolean = True
      With _cfg.Fields
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowFullAccess Then
          If _cfg.BusinessLogic.Main_PreSave_Action() Then
            Const saveActionIndicator As Integer = 1
            ' CInt(True) is -1, so 1 And -1 gives 1, which is non-zero and passes; with
            ' performDialogue False it would give 0.
            If saveActionIndicator And CInt(performDialogue) Then
              ' With the default IsCloseOnSave of True the dialog ends with OK; otherwise it
              ' reloads, keeping the current sales order ID as the spawn parameter.
              If _cfg.IsCloseOnSave Then
                _cfg.DialogForm.DialogResult = DialogResult.OK
              Else
                If Not _cfg.IsResetOnSave Then
                  _cfg.IsInitialised = False
                  _cfg.SpawnParameters.SalesOrderID = .SalesOrderID
                  _cfg.Refresh()
                End If
              End If
            End If
            If saveActionIndicator And CInt(performDialogue) Then
              ' Clearing IsInitialised makes Refresh reset the controls to defaults and call
              ' PostInitialise_Action again.
              If _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
              End If
            End If
          End If
        End If
      End With
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
      End With
    End Sub

    ''' <summary>
    ''' Called by Configuration.Refresh only while IsInitialised is False, which undoes the deny set
    ''' during a save.
    ''' </summary>
    Friend Sub PostInitialise_Action()
      With _cfg.Fields
        .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.AllowFullAccess
        .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.AllowFullAccess
      End With
    End Sub

    Friend Function Main_PreSave_Action() As Boolean
      Dim result As GALROREN.Common.Structures.ICustomMethodResult
      With _cfg.Fields
        MousePointerHelper.ShowUIHourGlass()
        ' Both buttons are denied and applied before the import, so the user cannot start another
        ' import or close the dialog while one runs.
        .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.AllowDenyAccess
        .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.AllowDenyAccess
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainCancelButton.ControlPermissions.ApplyPermissionType()

        result = _cfg.CustomMethods.Import()

        MousePointerHelper.HideUIHourGlass()

        ' On failure any message is shown and both buttons are re-enabled for a retry; on success
        ' they stay denied until the save handler closes or refreshes.
        If Not result.Success Then
          If result.HasMessage Then
            MessageBoxHelper.ShowOK(result.UserMessage, False)
          End If
          .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.AllowFullAccess
          .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.AllowFullAccess
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainCancelButton.ControlPermissions.ApplyPermissionType()
        End If
      End With

      Return result.Success
    End Function

  End Class

End Namespace
