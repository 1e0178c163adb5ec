' Keeps the Save button of the move dialog in step with the form: each text change marks the
' DataBinder dirty and recomputes permissions, and a changed item name is handed to CustomMethods
' for lookup when the box is validated. Saving runs DataBinder.Main_PreSave and Main_Save, then
' CustomMethods.Main_PostSave. The configuration's IsCloseOnSave and IsResetOnSave flags decide
' whether the dialog then closes or is refreshed. Cancel closes the dialog without any check.
Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace StockLocation_Move.Editor
  ''' <summary>
  ''' Runs keyboard shortcuts, field events and the Save/Cancel buttons for the Move Stock Item
  ''' dialog. Written after StockLocation_MoveStockCage.Editor, whose controls and handlers this
  ''' screen shares. Each handler passes failures to SetAbortAndClose, and its Finally block calls
  ''' ScreenCriticalError only when that flag is set.
  ''' </summary>
  Public Class BusinessLogic

#Region "'New' Method"
    Private ReadOnly _cfg As Configuration
    Private _IsDirty As Boolean
    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub
#End Region

#Region "KeyDown"
    ''' <summary>
    ''' F7 and F8 call SelectNextControl from the active control with False and True. F12 and F11
    ''' only highlight the Save and Cancel buttons. Alt with key code 83 or 67 runs the matching
    ''' click handler directly, passing Nothing for sender and args, and only when that button is
    ''' read-write.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

      Try
        Dim Efrm = _cfg

        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

        ElseIf e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()

        ElseIf ((e.Alt And e.KeyCode = 83)) Then
          If Efrm.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
            Efrm.Fields.MainSaveButton.Select()
            Efrm.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If

        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()

        ElseIf ((e.Alt And e.KeyCode = 67)) Then
          If Efrm.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
            Efrm.Fields.MainCancelButton.Select()
            Efrm.BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If


        End If
        Efrm = Nothing
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then
          With MainForm
            .ScreenCriticalError(_cfg)
          End With
        End If
      End Try

    End Sub

#End Region

#Region "Control Events"
    ''' <summary>
    ''' Every change, even one that restores the original text, marks the form dirty, so Save turns
    ''' read-write as soon as both name boxes hold a value.
    ''' </summary>
    Public Sub ParentStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

      Try
        Dim frmobj = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.OnChanges)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub
    Public Sub StockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

      Try
        Dim frmobj = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.OnChanges)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub
    ''' <summary>
    ''' The lookup runs only when the text differs from the value recorded at the last
    ''' ResetPrevText, so leaving the box again without editing does nothing. An error result is
    ''' rethrown as a ScreenDataException so it reaches SetAbortAndClose; any other result with a
    ''' message is shown, and then the text is recorded.
    ''' </summary>
    Public Sub StockLocationNameTextBox_Validated(sender As Object, e As EventArgs)

      Try
        Dim Efrm = _cfg.Fields
        If Efrm.StockLocationNameTextBox.HasTextChanged Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocationNameTextBox_Validated(sender, e)
          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          Efrm.StockLocationNameTextBox.ResetPrevText()
        End If
        Efrm = Nothing
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub
#End Region

#Region "Refresh Control Permissions"
    ''' <summary>
    ''' Save becomes read-write only when the form is dirty and Main_IsValid passes; otherwise it is
    ''' disabled. Cancel stays read-write in every case, captioned "&amp;Cancel" while there are
    ''' unsaved changes and given back its reset caption once there are none.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

      Dim fld = _cfg.Fields
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim isValid As Boolean = True
      If Not Main_IsValid() Then isValid = False
      If isDirty <> _IsDirty Then _IsDirty = isDirty

      If isDirty = True AndAlso isValid <> False Then
        fld.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
      Else
        fld.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If

      If isDirty = False Then
        fld.MainCancelButton.ResetCaption()
      Else
        fld.MainCancelButton.Caption = "&Cancel"
      End If
      fld.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
      fld = Nothing
    End Sub
    ''' <summary>
    ''' Only checks that both boxes hold a value. The parent name is not looked up here but goes as
    ''' text to the save procedure, and the item name is checked on Validated.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      Dim fld = _cfg.Fields

      If fld.ParentStockLocationNameTextBox.Value Is Nothing Then Return False
      If fld.StockLocationNameTextBox.Value Is Nothing Then Return False
      Return True
    End Function
#End Region

#Region "Determine States"
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property
    Private _currentState As State
    ''' <summary>
    ''' The State is built only from whether Fields.StockLocationID has a value, passed once negated
    ''' and once as is.
    ''' </summary>
    Protected Function GetState() As State
      Dim fld = _cfg.Fields
      Return New State(Not fld.StockLocationID.HasValue, fld.StockLocationID.HasValue)
    End Function

    ''' <summary>
    ''' Stores the new state, then resets the Save button's permission state and applies it again.
    ''' </summary>
    Public Sub RefreshState()
      Try
        Dim fld As Fields = _cfg.Fields
        _currentState = GetState()

        fld.MainSaveButton.ControlPermissions.ResetState()
        fld.MainSaveButton.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          With MainForm
            .ScreenCriticalError(_cfg)
          End With
        End If
      End Try
    End Sub
#End Region

#Region "Option Buttons"
    ''' <summary>
    ''' Does nothing unless Save is read-write and Main_PreSave passes. Main_PostSave then runs
    ''' after every attempted save and is told whether it succeeded, so it can show the move message
    ''' or cancel.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim isSaveSuccessful As Boolean = True
      Dim IsPostSaveSuccessful As Boolean = True

      If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
        If _cfg.DataBinder.Main_PreSave() Then
          isSaveSuccessful = _cfg.DataBinder.Main_Save()

          If isSaveSuccessful And IsPostSaveSuccessful Then
            ' With IsCloseOnSave the dialog result is set to OK. Otherwise, without IsResetOnSave,
            ' the screen is marked uninitialised and refreshed before Main_PostSave runs.
            If _cfg.IsCloseOnSave Then
              CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
            ElseIf Not _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If

          Try
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, isSaveSuccessful)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            Return
          End Try

          ' The reset refresh comes after Main_PostSave, so the move message reads the field
          ' values before they are refreshed.
          If isSaveSuccessful And IsPostSaveSuccessful Then
            If _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If

        End If
      End If

    End Sub
    ''' <summary>
    ''' Setting DialogResult on a form shown as a dialog closes it; unsaved changes are dropped
    ''' without a prompt.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      Dim fld = _cfg.Fields

      CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
    End Sub
#End Region

  End Class

End Namespace
