' Handles the delivery editor's user actions: shortcut keys, edits to the pallet count, unloaded
' weight and weighbridge ticket fields, and save or cancel. Each field edit marks the shared data
' binder dirty and calls Main_RefreshControlPermissions, which enables saving only when the data
' is dirty and the pallet count is filled. A save runs the binder's pre-save check and save,
' recalculates the order totals, and then either closes the dialog or refreshes the screen through
' the configuration. Exceptions in the key, text-change and state handlers are recorded on the
' configuration, and a flagged abort ends in MainForm.ScreenCriticalError.
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.CacheItems
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Menu
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace SalesOrder_Delivery.Editor

  Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration shared with the binder, fields and controller; members here reach the
    ''' fields, the data binder and the dialog through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set only by RefreshState through GetState, so it holds the default of both flags False until
    ''' the first refresh.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(config As Configuration)
      _cfg = config

    End Sub

#Region " Main Code "

    ''' <summary>
    ''' F7 and F8 move focus backward and forward through tab-stop controls with wrap-around; F12
    ''' and F11 only highlight the save and cancel buttons, while Alt+S and Alt+C press them, and
    ''' only when that button currently has Edit permission.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then
            .SelectNextControl(.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            .SelectNextControl(.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            .Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
              .Fields.MainSaveButton.Select()
              ' Called directly without sender or arguments; the click handler ignores both and
              ' repeats the Edit permission check itself.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            .Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        ' ScreenDataException carries parameter text and a user-facing message that the generic
        ' catch below cannot pass on.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Checked whether or not an exception occurred, so an abort already flagged on the
        ' configuration also surfaces here.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Delivery Pallet Count"

    Public Sub DeliveryPalletCountTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' Any text change counts as an unsaved edit; typing the original value back does not
          ' clear the flag.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "Unloaded Weight"

    Public Sub UnloadedWeightTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          ' Same dirty-and-refresh path as the pallet count; the weight is not checked by
          ' Main_IsValid, so an empty weight does not block saving.
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "Weighbridge Ticket No"

    Public Sub WeighbridgeTicketNoTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "State"

    ''' <summary>
    ''' Copy of the binder's dirty flag taken on each permission refresh.
    ''' </summary>
    Private _IsDirty As Boolean

    ''' <summary>
    ''' The outcome depends only on the binder's dirty flag and Main_IsValid. Example: dirty with a
    ''' pallet count of 12 gives save Edit and the cancel caption "&amp;Cancel"; clean gives save
    ''' NoAccess and the cancel caption reset to its default.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      With _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True

        If Not Main_IsValid() Then
          isValid = False
        End If

        If isDirty <> _IsDirty Then
          _IsDirty = isDirty
        End If

        If isDirty AndAlso isValid <> False Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
        End If

        If Not isDirty Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If

        ' Cancel is enabled in every state, so the dialog can always be closed.
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
      End With
    End Sub

    ''' <summary>
    ''' Only the pallet count is required; the weight and ticket number may be left empty.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      If _cfg.Fields.DeliveryPalletCountTextBox.Value Is Nothing Then
        Return False
      End If

      Return True
    End Function

    Protected Function GetState() As State
      With _cfg.Fields
        ' A missing SalesOrderID means Add and a present one means Edit, so exactly one flag is
        ' True.
        Dim Add As Boolean = Not .SalesOrderID.HasValue
        Dim Edit As Boolean = .SalesOrderID.HasValue
        Return New State(Add, Edit)
      End With
    End Function

    ''' <summary>
    ''' The configuration's Refresh calls this after recomputing permissions; it resets and
    ''' reapplies the save button's permission state.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()
          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Main Save / Cancel"

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      ' Always True, so the conditions below that test it reduce to isSaved.
      Const IS_DIRTY_CHANGE_REQUIRED As Boolean = True

      Dim isSaved As Boolean = False
      Dim isSaveAsSaved As Boolean = False
      With _cfg.Fields
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

          ' Main_PreSave can veto the save; a False result leaves the screen and the data as they
          ' are.
          If _cfg.DataBinder.Main_PreSave() Then
            isSaved = _cfg.DataBinder.Main_Save()
            If isSaved Then
              isSaveAsSaved = True
            End If

            If isSaved And IS_DIRTY_CHANGE_REQUIRED Then
              ' IsCloseOnSave defaults to True in the configuration, so by default a successful
              ' save closes the dialog with OK.
              If _cfg.IsCloseOnSave Then
                _cfg.DialogForm.DialogResult = DialogResult.OK
              ElseIf Not _cfg.IsResetOnSave Then
                ' When the dialog stays open, the refresh below reloads the saved order from
                ' the database.
                _cfg.SpawnParameters.SalesOrderID = .SalesOrderID
              End If
            End If

            ' Totals are recalculated after every successful save, including when the dialog is
            ' about to close.
            If isSaveAsSaved Then
              _cfg.BusinessLogic.SalesOrder_CalcTotals()
            End If

            ' The reset or reload refresh runs after the totals recalculation, so it reloads the
            ' recalculated order.
            If isSaved And IS_DIRTY_CHANGE_REQUIRED AndAlso (_cfg.IsResetOnSave = True OrElse Not _cfg.IsCloseOnSave) Then
              ' Clearing IsInitialised makes Refresh reload the controls from the database rather
              ' than keep the values on screen.
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If

        End If
      End With
    End Sub

    ''' <summary>
    ''' Closes with Cancel whether or not there are unsaved changes; no confirmation is asked.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
      End With
    End Sub

#End Region

#Region "Order Summary Stats"

    ''' <summary>
    ''' Runs the totals procedure for the current order and returns False when the ID is missing or
    ''' the procedure fails; MainSaveButton_Click does not look at the result.
    ''' </summary>
    Friend Function SalesOrder_CalcTotals() As Boolean
      With _cfg.Fields
        If .SalesOrderID Is Nothing Then
          MessageBoxHelper.ShowOK("SalesOrderID Is Nothing")
          Return False
        End If

        Dim isSalesOrderValid As Boolean = True

        Dim resSalesOrder_CalcTotals As ProcResult = DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)

        If Not resSalesOrder_CalcTotals.Success Then
          isSalesOrderValid = False
          ' Only non-validation failures are logged, but the user sees the procedure's message in
          ' both cases.
          If resSalesOrder_CalcTotals.IsNotValidation Then MainForm.LogScreenProcResultError(resSalesOrder_CalcTotals)
          MessageBoxHelper.ShowOK(resSalesOrder_CalcTotals.UserErrorMessage())
        End If

        Return isSalesOrderValid
      End With
    End Function

#End Region

  End Class

End Namespace
