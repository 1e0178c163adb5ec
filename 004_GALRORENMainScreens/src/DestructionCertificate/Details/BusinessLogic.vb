' Drives the details screen for one destruction certificate. It reacts to button clicks, keyboard
' shortcuts and text edits, and keeps each control's permissions in step with the record. Every
' member works through the Configuration held in _cfg, which supplies the fields, the data binder,
' the screen and the BusinessLogic that shortcuts and signing are routed through. RefreshState
' derives a State from the certificate ID and signed flags and sets state permissions, while
' Main_RefreshControlPermissions sets modal permissions from the binder's dirty flag. Handler
' errors are either shown in a message box, or flagged as abort-and-close and passed to the main
' form's critical-error handling.
Option Explicit On
Imports System.IO
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports GALROREN.Main.DataBinders.Generic
Imports GALROREN.Common.Reports.DestructionCertificate.Custom
Imports GALROREN.Common.Reports.AssetsDestroyed.Custom

Namespace DestructionCertificate.Details
  Public Class BusinessLogic
    ''' <summary>
    ''' Set once in the constructor and read by every handler for fields, binder, screen and
    ''' refresh.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds the State computed by the last RefreshState call and is exposed through CurrentState;
    ''' it is Nothing until RefreshState first runs.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return Me._currentState
      End Get
    End Property

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    Public Sub DestructionCertificate_SignButton_Click(sender As Object, e As EventArgs)
      Dim Fields = _cfg.Fields
      ' Signing goes through the BusinessLogic instance the configuration holds, and its Boolean
      ' result is not used by the click handler.
      _cfg.BusinessLogic.DestructionCertificate_Sign()
    End Sub

    Public Sub ViewCertificateFileRefButton_Click(sender As Object, e As EventArgs)
      MainFormHelpers.ViewItem(_cfg.Fields.CertificateFileRefID)
    End Sub

    Public Sub ViewAssetFileRefButton_Click(sender As Object, e As EventArgs)
      MainFormHelpers.ViewItem(_cfg.Fields.AssetFileRefID)
    End Sub

    Public Sub ExportDestructionCertificateButton_Click(sender As Object, e As EventArgs)
      Dim screenFields = _cfg.Fields
      Try
        ' Built from the current certificate ID; RefreshState hides this button in the Add state,
        ' so an ID is expected to be present here.
        Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New Common.Reports.DestructionCertificate.Custom.Report(screenFields.DestructionCertificateID.Value))

        ' OpenAsPDF reports failure by returning False and filling ErrorMessage, not by throwing,
        ' so that case is shown here rather than in the Catch blocks.
        If Not reportHelper.OpenAsPDF(Nothing, Nothing) Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
        End If

      Catch ex As Common.Structures.CacheItemException
        ' CacheItemException must stay above the general Catch, because VB uses the first matching
        ' Catch; that keeps its user-facing message instead of the raw exception text shown below.
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "ExportDestructionCertificateButton_Click")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "ExportDestructionCertificateButton_Click")
        MessageBoxHelper.ShowOK(ex.Message)
      End Try
    End Sub

    Public Sub ExportAssetsDestroyedButton_Click(sender As Object, e As EventArgs)
      Dim screenFields = _cfg.Fields
      Try
        ' Same flow as the certificate export, but it builds the assets-destroyed report for the
        ' same certificate ID.
        Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New Common.Reports.AssetsDestroyed.Custom.Report(screenFields.DestructionCertificateID.Value))

        If Not reportHelper.OpenAsPDF(Nothing, Nothing) Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
        End If

      Catch ex As Common.Structures.CacheItemException
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "ExportAssetsDestroyedButton_Click")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "ExportAssetsDestroyedButton_Click")
        MessageBoxHelper.ShowOK(ex.Message)
      End Try
    End Sub

    ''' <summary>
    ''' Function keys only move focus or select a button, while Alt+S and Alt+C also run the
    ''' handler. They do so only when that button's current permission is Enabled and the Main tab
    ''' is selected.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then ' F7 - Next control
            .SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), False)

          ElseIf e.KeyCode = Keys.F8 Then ' F8 - Previous control
            .SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), True)

          ElseIf e.KeyCode = Keys.F12 Then ' F12 - Save
            If .Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainSaveButton.Select()
            End If

          ElseIf e.Alt And e.KeyCode = Keys.S AndAlso .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then ' ALT+S - Save
            .Fields.MainSaveButton.Select()
            ' Called directly with Nothing arguments; MainSaveButton_Click repeats the Enabled
            ' check itself, so a click and the shortcut share one guard.
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

          ElseIf e.KeyCode = Keys.F11 Then ' F11 - Cancel
            If .Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainCancelButton.Select()
            End If

          ElseIf e.Alt And e.KeyCode = Keys.C AndAlso .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then ' ALT+C - Cancel
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End With

      Catch ex As Common.Structures.ScreenDataException
        ' A ScreenDataException passes its message, parameter text and user message to
        ' SetAbortAndClose; any other exception passes Nothing for those.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "KeyDown")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "KeyDown")
      Finally
        ' Runs after either Catch and escalates to the main form only when SetAbortAndClose has
        ' set the abort flag.
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub WeightTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        Dim screenFields = _cfg.Fields

        ' Any text change marks the record dirty, and the permission refresh that follows puts the
        ' window into modal mode on the first edit.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Edit)
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "WeightTextBox_TextChanged")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "WeightTextBox_TextChanged")
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' The Static lastIsModal survives between calls on the same instance and starts False. The
    ''' modal block therefore runs only when the dirty flag changes, not on every keystroke. The
    ''' Save and Cancel rules after it run on every call.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      Static lastIsModal As Boolean
      Dim screenFields = _cfg.Fields
      Dim recordDirty = _cfg.DataBinder.IsDirty
      Dim recordFieldsValid = True

      Dim activeWindowPermissionType As Security.PermissionType
      Dim nonActiveWindowPermissionType As Security.PermissionType

      ' Example: on the first edit, recordDirty is True and lastIsModal is False. The main form
      ' becomes modal, other windows and both menus are Disabled, and the five action buttons are
      ' Hidden. Further edits skip this block until a Clear or refresh resets the flag to False,
      ' which sets everything back to Enabled.
      If recordDirty <> lastIsModal Then
        lastIsModal = recordDirty

        App.MainForm.IsModal = recordDirty

        If recordDirty Then
          activeWindowPermissionType = Security.PermissionType.Disabled
          nonActiveWindowPermissionType = Security.PermissionType.Hidden
        Else
          activeWindowPermissionType = Security.PermissionType.Enabled
          nonActiveWindowPermissionType = Security.PermissionType.Enabled
        End If

        'MDI Forms
        App.MainForm.SetNonActiveWindows(activeWindowPermissionType)

        'MDI Menus
        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = activeWindowPermissionType
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = activeWindowPermissionType

        screenFields.DestructionCertificate_SignButton.ControlPermissions.ModalPermissionType = nonActiveWindowPermissionType
        screenFields.ViewCertificateFileRefButton.ControlPermissions.ModalPermissionType = nonActiveWindowPermissionType
        screenFields.ViewAssetFileRefButton.ControlPermissions.ModalPermissionType = nonActiveWindowPermissionType
        screenFields.ExportDestructionCertificateButton.ControlPermissions.ModalPermissionType = nonActiveWindowPermissionType
        screenFields.ExportAssetsDestroyedButton.ControlPermissions.ModalPermissionType = nonActiveWindowPermissionType
      End If

      ' Save is offered only while the record is dirty, because recordFieldsValid is never set to
      ' False in this method.
      If recordDirty AndAlso recordFieldsValid Then
        screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      Else
        screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
      End If

      ' Cancel stays visible for a new record with no ID even when nothing is edited, so an
      ' unsaved screen can still be closed. An existing record shows Cancel only while dirty.
      If recordDirty OrElse Not screenFields.DestructionCertificateID.HasValue Then
        screenFields.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      Else
        screenFields.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
      End If
    End Sub

    Protected Function GetState() As State
      With _cfg.Fields
        ' Add and Edit are always opposites, both taken from whether the ID has a value. The two
        ' "not" flags come from comparing IsSigned and IsUnsigned with False through ExactMatch.
        Return New State(add:=Not .DestructionCertificateID.HasValue _
        , Edit:=.DestructionCertificateID.HasValue _
        , IsNotSigned:=Common.Helpers.GeneralHelpers.ExactMatch(.IsSigned, False) _
        , IsNotUnSigned:=Common.Helpers.GeneralHelpers.ExactMatch(.IsUnsigned, False) _
        )
      End With
    End Function

    Public Sub RefreshState()
      Try
        With _cfg.Fields
          ' The order matters: compute the state, reset each control's state permission, set the
          ' restrictions, then apply them. Without the reset, a restriction from an earlier state
          ' would survive, for example after signing.
          _currentState = GetState()

          'Reset state.
          .MainTab.ControlPermissions.ResetState()
          .WeightTextBox.ControlPermissions.ResetState()
          .DestructionCertificate_SignButton.ControlPermissions.ResetState()
          .ViewCertificateFileRefButton.ControlPermissions.ResetState()
          .ViewAssetFileRefButton.ControlPermissions.ResetState()
          .ExportDestructionCertificateButton.ControlPermissions.ResetState()
          .ExportAssetsDestroyedButton.ControlPermissions.ResetState()
          'Set state permissions
          If _currentState.IsNotUnSigned Then .WeightTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
          If _currentState.Add Then .DestructionCertificate_SignButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If _currentState.IsNotUnSigned Then .DestructionCertificate_SignButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If _currentState.Add Then .ViewCertificateFileRefButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If _currentState.IsNotSigned Then .ViewCertificateFileRefButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If _currentState.Add Then .ViewAssetFileRefButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If _currentState.IsNotSigned Then .ViewAssetFileRefButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If _currentState.Add Then .ExportDestructionCertificateButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If _currentState.IsNotUnSigned Then .ExportDestructionCertificateButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If _currentState.Add Then .ExportAssetsDestroyedButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If _currentState.IsNotUnSigned Then .ExportAssetsDestroyedButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

          ' Applied only after all state permissions are set, so each control is applied once with
          ' its final combined permission.
          .WeightTextBox.ControlPermissions.ApplyPermissionType()
          .DestructionCertificate_SignButton.ControlPermissions.ApplyPermissionType()
          .ViewCertificateFileRefButton.ControlPermissions.ApplyPermissionType()
          .ViewAssetFileRefButton.ControlPermissions.ApplyPermissionType()
          .ExportDestructionCertificateButton.ControlPermissions.ApplyPermissionType()
          .ExportAssetsDestroyedButton.ControlPermissions.ApplyPermissionType()
          .MainTab.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "RefreshState")
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "RefreshState")
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim refreshScreenOnSave As Boolean = True
      ' PreSave runs only if the save button is Enabled and must return True before Main_Save is
      ' tried. The screen is refreshed only when Main_Save succeeds.
      If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then
        If _cfg.DataBinder.Main_Save() AndAlso refreshScreenOnSave Then
          _cfg.Refresh()
        End If
      End If
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      ' For a record with no ID, clearing the dirty flag and running the Clear permission refresh
      ' takes the main form out of modal mode before the screen closes. An existing record is
      ' reloaded instead.
      If Not _cfg.Fields.DestructionCertificateID.HasValue Then
        _cfg.DataBinder.IsDirty = False
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Clear)

        MainForm.CloseScreen(_cfg)
      Else
        _cfg.Refresh() 'refresh screen
      End If
    End Sub

    Friend Sub ApplyTrafficLight()
      With _cfg.Fields

        ' Colours are reset to defaults first, so a record without a TrafficLightID does not keep
        ' the colour from the previously shown record.
        .DestructionCertificateStatusNameTextBox.ForeColor = Nothing
        .DestructionCertificateStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

        If .TrafficLightID.HasValue Then
          .DestructionCertificateStatusNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
          .DestructionCertificateStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
        End If
        ' Applied after the colours are set, so the read-only background takes effect on the
        ' status box.
        .DestructionCertificateStatusNameTextBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then runs the data-layer sign procedure for the current ID. It
    ''' refreshes the screen whether or not that works and returns True only when the procedure
    ''' reports success.
    ''' </summary>
    Friend Function DestructionCertificate_Sign() As Boolean
      Dim Fields = _cfg.Fields
      If Fields.DestructionCertificateID Is Nothing Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("DestructionCertificateID Is Nothing", False)
        Return False
      End If
      Dim confirmMessage As String = "Are you sure you want to sign this Destruction Certificate?"
      ' Answering No returns False before the data layer is called, so nothing is changed or
      ' refreshed.
      If Not String.IsNullOrEmpty(confirmMessage) AndAlso RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(confirmMessage, False) = Windows.Forms.DialogResult.No Then
        Return False
      End If

      Dim success As Boolean = True
      Dim procResult = Common.Helpers.APSV.DataLayer.DestructionCertificate_Sign.Execute(Nothing, Nothing, Nothing, Nothing, Nothing, Fields.DestructionCertificateID)

      If Not procResult.Success Then
        success = False
        ' Validation failures are shown to the user but not logged; only other failures go to the
        ' screen error log.
        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DestructionCertificate\DestructionCertificate.Details\BusinessLogic.vb", "DestructionCertificate_Sign")
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
      End If

      ' The refresh runs on failure too, so the screen shows the stored state before any success
      ' message appears.
      _cfg.Refresh()
      If success Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("This Destruction Certificate has been successfully signed (pending file upload)", False)
      End If
      Return success
    End Function
  End Class
End Namespace
