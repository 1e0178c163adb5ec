' Runs the import dialog's screen rules: keyboard shortcuts, the save and cancel actions, and the
' permissions of the two main buttons. Configuration.Refresh drives most of it, calling
' PostInitialise_Action on the first pass, then Main_RefreshControlPermissions, then RefreshState,
' which stores the Add/Edit State and re-applies the save button. Clicking save or pressing Alt+S
' goes through MainSaveButton_Click into Main_PreSave_Action, which locks both buttons, runs
' CustomMethods.Import and unlocks them only if the import fails. On success the dialog closes
' with OK by default, or reloads through Configuration.Refresh. Exceptions in KeyDown and
' RefreshState set the abort flag shared on Configuration and are passed to
' MainForm.ScreenCriticalError.
Option Explicit On
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens.Core
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace ExcelImport_SalesOrderLine.Editor

#Region "CLASS: BusinessLogic"

''' <summary>
''' Keeps no screen data of its own beyond the Configuration it was built with and the last computed
''' State; every control and flag it changes is reached through that Configuration.
''' </summary>
Public Class BusinessLogic
  ' - CLASS HAS TO BE PUBLIC OR FORM DESIGNER STOPS WORKING

#Region "VARIABLES, PROPERTIES, CONSTRUCTORS"

  Private ReadOnly _cfg As Configuration ' THIS CAN ONLY BE SET BY THE CONSTRUCTOR
  ''' <summary>
  ''' RefreshState is the only method that writes this, so until its first call it holds the default
  ''' structure value, with Add and Edit both False.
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

#End Region

#Region "FORM LEVEL BUSINESS AND RULES"

  ''' <summary>
  ''' Select Case True runs the first Case whose expression is True; F7 moves focus backward and F8
  ''' forward through tab stops, wrapping around, via Configuration.SelectNextControl.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)

    Try

      With _cfg

        '---------------------------------------------------------------------------------------------------------------------------
        ' NO CODE SHOULD BE UNDER HERE
        '---------------------------------------------------------------------------------------------------------------------------
        Select Case True

          Case e.KeyCode = Keys.F7
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          Case e.KeyCode = Keys.F8
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          Case e.KeyCode = Keys.F12
            ' F12 and F11 only highlight their buttons; the Alt combinations below act, and only
            ' while the button's current permission type is NotSet.
            _cfg.Fields.MainSaveButton.Highlight()

          Case e.Alt And e.KeyCode = Keys.S
            ' Alt+S moves focus to the save button and then calls its handler directly; the
            ' handler never reads sender or e, so Nothing is passed, and it checks the same
            ' permission again before importing.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.NotSet Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If

          Case e.KeyCode = Keys.F11
            _cfg.Fields.MainCancelButton.Highlight()

          Case e.Alt And e.KeyCode = Keys.C
            ' Alt+C follows the same pattern for cancel, which closes the dialog with DialogResult
            ' Cancel.
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.NotSet Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

        End Select
        '---------------------------------------------------------------------------------------------------------------------------

      End With

    Catch ex As ScreenDataException
      ' A ScreenDataException brings its own parameter text and user message, so all of them are
      ' recorded; any other exception is recorded on its own.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      ' Checked in Finally so the critical-error path runs after either catch branch has set the
      ' abort flag.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Sets only the Modal permission layer: the save button is NotSet when the record is unlocked
  ''' and the user has database rights (both locals are True here, so NotSet), and cancel is always
  ''' NotSet. The Runtime layer is set separately by PostInitialise_Action and Main_PreSave_Action,
  ''' and Configuration.Refresh calls RefreshState after this, which resets and applies the save
  ''' button.
  ''' </summary>
  Public Sub [Main_RefreshControlPermissions]([userInteractionType] As RalnoRo.WinForms.Constants.UserInteractionType, Optional [gridName] As String = Nothing)

    With _cfg.Fields

      ' SET ACCESS RIGHTS FOR MAIN SAVE BUTTON
      '---------------------------------------------------------------------------------------------------------
      Dim recordIsNotLocked As Boolean = True
      Dim userHasDatabaseAccessRights As Boolean = True
      Static lastRecordIsNotLocked As Boolean
      If recordIsNotLocked <> lastRecordIsNotLocked Then lastRecordIsNotLocked = recordIsNotLocked
      If recordIsNotLocked AndAlso userHasDatabaseAccessRights <> False Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
      End If
      '---------------------------------------------------------------------------------------------------------

      ' SET ACCESS RIGHTS FOR MAIN CANCEL BUTTON
      '---------------------------------------------------------------------------------------------------------
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
      '---------------------------------------------------------------------------------------------------------

    End With

  End Sub

  ''' <summary>
  ''' The mode depends only on whether SalesOrderID holds a value, so exactly one flag is True: with
  ''' SalesOrderID Nothing the result is Add=True, Edit=False; with an ID such as 42 it is
  ''' Add=False, Edit=True.
  ''' </summary>
  Protected Function [GetState]() As State

    With _cfg.Fields

      ' SET APPROPRIATE STATE FOR CURRENT BUSINESS CONDITIONS
      '---------------------------------------------------------------------------------------------------------------------------------------------------------
      Return New State(
                        Not .[SalesOrderID].HasValue,         ' ADD    - AVAILABLE SAVE BLANK FORM              - A FORM WITH ITS INITIAL KEY VALUES NOT SET
                        .[SalesOrderID].HasValue              ' EDIT   - AVAILABLE SAVE EXISTING RECORD TO UPDATE   - A FORM IS IN SHOWING RECORD DATA MODE
                       )
      '---------------------------------------------------------------------------------------------------------------------------------------------------------

    End With

  End Function

  ''' <summary>
  ''' The State is recomputed before any permission work so CurrentState matches the fields just
  ''' loaded; only the save button is reset and re-applied here, while the cancel button keeps
  ''' whatever was last applied to it.
  ''' </summary>
  Public Sub [RefreshState]()

    Try

      With _cfg.Fields

        ' EXECUTE ALL BUSINESS LOGIC THAT DETERMINES WHICH STATE THE SCREEN IS CURRENTLY USING
        '---------------------------------------------------------------------------------------------------------------------------------------------------------
        _currentState = [GetState]()
        '---------------------------------------------------------------------------------------------------------------------------------------------------------

        ' SET TIGHT PERMISSIONS DEPENDING ON BUSINESS CASES (ACTUALLY USER IS FLAGGED WITH SECURITY LEVEL FOR WHOLE STATE).
        ' NOTES: ANY SECURITY SETTING IS ALREADY APPLIED TO THE FORM. UNIQUE MANIPULATION OF PERMISSIONS CAN BE
        '        PERFORMED VIA BusinessLogic.Main_RefreshControlPermissions.
        '---------------------------------------------------------------------------------------------------------------------------------------------------------
        .MainSaveButton.ControlPermissions.ResetState()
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

  ''' <summary>
  ''' Here the save button starts the import: AndAlso means Import is not attempted unless the save
  ''' permission is NotSet, and the close or reload below runs only when Main_PreSave_Action reports
  ''' success.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

    Dim doSaveData As Boolean = True

    With _cfg.Fields

      '---------------------------------------------------------------------------------------------------------------------------
      ' SET CONTENT AND VALIDATE
      '---------------------------------------------------------------------------------------------------------------------------
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.NotSet AndAlso
      _cfg.BusinessLogic.Main_PreSave_Action() Then
        '---------------------------------------------------------------------------------------------------------------------------

        ' DO SAVE / POP FROM BUTTON_CLICK EVENT / COMMIT
        '---------------------------------------------------------------------------------------------------------------------------
        Dim returnCode As Integer = 1
        ' returnCode is 1 and Convert.ToInt32(True) is 1 (not -1 as CInt would give), so 1 And 1 =
        ' 1 and this branch runs after every successful import; a doSaveData of False would give 1
        ' And 0 = 0.
        If (returnCode And Convert.ToInt32(doSaveData)) <> 0 Then
          If _cfg.IsCloseOnSave Then
            ' IsCloseOnSave defaults to True in Configuration; setting DialogResult on the modal
            ' dialog closes it and reports OK to the caller.
            _cfg.DialogForm.DialogResult = DialogResult.OK
          Else
            If Not _cfg.IsResetOnSave Then
              ' Clearing IsInitialised and copying the current SalesOrderID into SpawnParameters
              ' makes the next Refresh do a full reload through DataBinder.RefreshControls, which
              ' reads the ID back from SpawnParameters, and call PostInitialise_Action, which
              ' unlocks the buttons that Main_PreSave_Action left locked.
              _cfg.IsInitialised = False
              _cfg.SpawnParameters.SalesOrderID = .SalesOrderID
              _cfg.Refresh()
            End If
          End If
        End If
        '---------------------------------------------------------------------------------------------------------------------------------------------------------

        ' RESETS THE SCREEN TO ITS INITIAL STATE
        '---------------------------------------------------------------------------------------------------------------------------------------------------------
        If (returnCode And Convert.ToInt32(doSaveData)) <> 0 AndAlso _cfg.IsResetOnSave Then
          ' With IsResetOnSave the ID is not copied first, so the reload takes the SalesOrderID
          ' the screen was spawned with; when IsCloseOnSave is also True this reload still runs
          ' after DialogResult is set to OK.
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
        '---------------------------------------------------------------------------------------------------------------------------------------------------------

      End If

    End With

  End Sub

  ''' <summary>
  ''' Never reads sender or e, so KeyDown can call it with Nothing; DialogResult is set to Cancel
  ''' before Close so the caller receives Cancel.
  ''' </summary>
  Public Sub [CancelButton_Click](sender As Object, e As EventArgs)

    With _cfg.Fields

      ' CLOSE SCREEN
      '---------------------------------------------------------------------------------------------------------------------------------------------------------
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
      '---------------------------------------------------------------------------------------------------------------------------------------------------------

    End With

  End Sub

  ''' <summary>
  ''' Configuration.Refresh calls this while IsInitialised is False, that is after Initialise and
  ''' after a save that reloads the screen; it clears the Runtime lock on both buttons, including
  ''' the one left by a successful Main_PreSave_Action.
  ''' </summary>
  Friend Sub PostInitialise_Action()

    With _cfg.Fields

      .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.NotSet
      .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.NotSet

    End With

  End Sub

  ''' <summary>
  ''' Both buttons are locked and applied before the synchronous Import call so neither can fire
  ''' again while it runs, and the hourglass covers the same span.
  ''' </summary>
  Friend Function Main_PreSave_Action() As Boolean

    With _cfg.Fields

      MousePointerHelper.ShowUIHourGlass()

      .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.AccessDenied
      .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.AccessDenied

      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .MainCancelButton.ControlPermissions.ApplyPermissionType()

      Dim customMethodResult As ICustomMethodResult = _cfg.CustomMethods.Import()

      MousePointerHelper.HideUIHourGlass()

      ' On failure the user message, if there is one, is shown and both buttons are unlocked so
      ' the user can retry; on success they stay AccessDenied until the close or reload that
      ' MainSaveButton_Click performs.
      If Not customMethodResult.Success Then
        If customMethodResult.HasMessage Then MessageBoxHelper.ShowOK(customMethodResult.UserMessage, False)
        .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.NotSet
        .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.NotSet
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainCancelButton.ControlPermissions.ApplyPermissionType()
      End If

      Return customMethodResult.Success

    End With

  End Function

#End Region

End Class

#End Region

End Namespace
