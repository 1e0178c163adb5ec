' Drives the client price item editor screen: keyboard shortcuts, lookup-name refreshes, dirty
' tracking, Save/Cancel button state and the save and cancel actions, all through one shared
' Configuration that holds the fields, data binder, dialog form and abort flags. Value changes
' mark the data binder dirty and then recompute button permissions through
' Main_RefreshControlPermissions, which relies on Main_IsValid. Saving passes the data binder's
' pre-save check, runs CustomMethods.Main_Save, and on success either sets the dialog result or
' clears IsInitialised and refreshes. Most handlers turn exceptions into SetAbortAndClose and, in
' Finally, pass the screen to MainForm.ScreenCriticalError once the abort flag is set.
Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enums
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Data
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Banner
Imports RalnoRo.WinForms.Controls.Base


Namespace ClientPriceItem.Editor


  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    ' this state record can be set during processes
    ' then used to execute state change in on final call to the 'RefreshState()'
    ' Be careful if using this state recorder to ensure that the state is reset if and when required.
    Private _currentState As State
    ''' <summary>
    ''' Written only by RefreshState, from GetState, so it reflects the fields as of the last
    ''' RefreshState call.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(config As Configuration)
      Me._cfg = config
    End Sub

#Region " Screen and Control logic "

    ''' <summary>
    ''' F-keys are tested before the Alt combinations. F12 and F11 only highlight their buttons,
    ''' while Alt+S and Alt+C act only when that button's current permission is Enabled.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

      Try
        With Me._cfg
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            Me._cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            If Me._cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              Me._cfg.Fields.MainSaveButton.Select()
              ' Both handlers are called directly with Nothing for sender and args; neither reads
              ' them, and the save handler rechecks the permission itself.
              Me._cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            Me._cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If Me._cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              Me._cfg.Fields.MainCancelButton.Select()
              Me._cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With

      Catch ex As ScreenDataException
        ' The more specific ScreenDataException is caught first so its parameter text and user
        ' message reach SetAbortAndClose.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Finally runs whether or not an exception occurred, and escalates only when the abort
        ' flag is set.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' An empty ID clears the name box without a query; otherwise the asset type is fetched by ID
    ''' and its single name value is shown.
    ''' </summary>
    Public Sub AssetTypeID_TextChanged(sender As Object, e As System.EventArgs)

      Try
        With Me._cfg.Fields
          If .AssetTypeID Is Nothing Then
            .AssetTypeNameTextBox.Value = Nothing
          Else
            Dim results = APSV.DataLayer.AssetType.Get(.AssetTypeID)
            .AssetTypeNameTextBox.Value = results.GetSingleValue(Of String)(DAL.Silos.AssetType.Fields.AssetTypeName)
          End If
        End With

      Catch eScreenData As ScreenDataException
        _cfg.SetAbortAndClose(eScreenData, eScreenData.Message, eScreenData.ParameterText, eScreenData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the asset type lookup, for the client name.
    ''' </summary>
    Public Sub ClientID_TextChanged(sender As Object, e As System.EventArgs)

      Try
        With Me._cfg.Fields
          If .ClientID Is Nothing Then
            .ClientNameTextBox.Value = Nothing
          Else
            Dim results = APSV.DataLayer.Client.Get(.ClientID)
            .ClientNameTextBox.Value = results.GetSingleValue(Of String)(DAL.Silos.Client.Fields.ClientName)
          End If
        End With

      Catch eScreenData As ScreenDataException
        _cfg.SetAbortAndClose(eScreenData, eScreenData.Message, eScreenData.ParameterText, eScreenData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Same pattern again, for the invoice line type name.
    ''' </summary>
    Public Sub InvoiceLineTypeID_TextChanged(sender As Object, e As System.EventArgs)

      Try
        With Me._cfg.Fields
          If .InvoiceLineTypeID Is Nothing Then
            .InvoiceLineTypeNameTextBox.Value = Nothing
          Else
            Dim results = APSV.DataLayer.InvoiceLineType.Get(.InvoiceLineTypeID)
            .InvoiceLineTypeNameTextBox.Value = results.GetSingleValue(Of String)(DAL.Silos.InvoiceLineType.Fields.InvoiceLineTypeName)
          End If
        End With

      Catch eScreenData As ScreenDataException
        _cfg.SetAbortAndClose(eScreenData, eScreenData.Message, eScreenData.ParameterText, eScreenData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    Public Sub FromDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)

      Try
        With Me._cfg.Fields
          ' Any change marks the binder dirty, even if the value is set back to what it was, so
          ' Save stays enabled until the screen is refreshed.
          Me._cfg.DataBinder.IsDirty = True
          Me.Main_RefreshControlPermissions(UserInteractionType.Undefined)
        End With

      Catch eScreenData As ScreenDataException
        _cfg.SetAbortAndClose(eScreenData, eScreenData.Message, eScreenData.ParameterText, eScreenData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    Public Sub IncrementAmountTextBox_TextChanged(sender As Object, e As System.EventArgs)

      Try
        With Me._cfg.Fields
          Me._cfg.DataBinder.IsDirty = True
          Me.Main_RefreshControlPermissions(UserInteractionType.Undefined)
        End With

      Catch eScreenData As ScreenDataException
        _cfg.SetAbortAndClose(eScreenData, eScreenData.Message, eScreenData.ParameterText, eScreenData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    Public Sub IncrementPercentTextBox_TextChanged(sender As Object, e As System.EventArgs)

      Try
        With Me._cfg.Fields
          Me._cfg.DataBinder.IsDirty = True
          Me.Main_RefreshControlPermissions(UserInteractionType.Undefined)
        End With

      Catch eScreenData As ScreenDataException
        _cfg.SetAbortAndClose(eScreenData, eScreenData.Message, eScreenData.ParameterText, eScreenData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

#Region " Refresh Control Permissions "

    ''' <summary>
    ''' Save is enabled only when the binder is dirty and Main_IsValid passes. Cancel is always
    ''' enabled, captioned "&amp;Cancel" while dirty and reset to its default caption otherwise.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
      ' A Static local keeps its value between calls on this instance.
      Static dataBindingDirtyState As Boolean
      With Me._cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True

        If Not Me.Main_IsValid() Then
          isValid = False
        End If

        ' Cache the dirty state
        If isDirty <> dataBindingDirtyState Then
          dataBindingDirtyState = isDirty
        End If

        ' Example: dirty with no from-date gives isValid False, so Save is Disabled; dirty with a
        ' from-date enables it.
        If isDirty AndAlso isValid <> False Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        If isDirty = False Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled

      End With
    End Sub

#End Region

#Region " Enable Submit "

    ''' <summary>
    ''' The only rule checked is that a from-date is chosen; the ID and increment fields are not
    ''' tested here.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      If Me._cfg.Fields.FromDateDatePicker.Value Is Nothing Then Return False
      Return True
    End Function

#End Region

#Region " RefreshState "

    Protected Function GetState() As State
      With Me._cfg.Fields
        ' The two flags are always opposite: the first is True when there is no ClientPriceItemID,
        ' the second when there is one.
        Return New State(.ClientPriceItemID Is Nothing, .ClientPriceItemID IsNot Nothing)
      End With
    End Function

    ''' <summary>
    ''' Stores the recomputed state, then resets and re-applies the Save button's permissions so
    ''' they match it.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With Me._cfg.Fields
          Me._currentState = Me.GetState

          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

      Catch eScreenData As ScreenDataException
        _cfg.SetAbortAndClose(eScreenData, eScreenData.Message, eScreenData.ParameterText, eScreenData.UserErrorMessage)
        ' Exit Sub still lets Finally run, so a critical error is still raised after a caught
        ' exception.
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

#Region " Buttons "

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      Dim execQuery As Boolean = True
      Dim saveOK As Boolean = True

      ' Repeats the permission check so that calls not made through an enabled button do nothing.
      If Me._cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Exit Sub
      ' A False pre-save result stops the save with no message from this method.
      If Me._cfg.DataBinder.Main_PreSave = False Then Exit Sub

      Try
        ' The result is kept on the configuration. Its user message is shown before Success is
        ' read, so it appears on failure too.
        Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.Main_Save

        If Me._cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage)
        saveOK = Me._cfg.CustomMethodResult.Success

      Catch ex As Exception
        ' Exceptions from the save are only logged and the method returns without closing or
        ' refreshing; the abort-and-close path is not used here.
        MainForm.LogCustomMethodException(ex)
        Exit Sub
      End Try

      ' Combined with the reset check below, closing only gives DialogResult OK; no flags gives
      ' one refresh; reset alone gives one refresh; close and reset together set OK and also
      ' refresh.
      If (saveOK = True) And (execQuery = True) Then
        If Me._cfg.IsCloseOnSave Then
          Me._cfg.DialogForm.DialogResult = DialogResult.OK
        ElseIf Not Me._cfg.IsResetOnSave Then
          Me._cfg.IsInitialised = False
          Me._cfg.Refresh()
        End If
      End If

      If (saveOK = True) And (execQuery = True) AndAlso Me._cfg.IsResetOnSave Then
        Me._cfg.IsInitialised = False
        Me._cfg.Refresh()
      End If

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With Me._cfg.Fields
        ' No dirty-data prompt is shown; the dialog closes with Cancel regardless of edits.
        Me._cfg.DialogForm.DialogResult = DialogResult.Cancel
        Me._cfg.DialogForm.Close()
      End With
    End Sub

#End Region

  End Class


End Namespace
