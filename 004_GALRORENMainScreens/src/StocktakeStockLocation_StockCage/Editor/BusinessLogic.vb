Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StocktakeStockLocation_StockCage.Editor

  ''' <summary>
  ''' Editor logic for linking a stock cage location to a stocktake. It loads the stocktakes for the
  ''' chosen location and type, controls Save and Cancel, and recalculates stocktake totals after
  ''' saving.
  ''' </summary>
  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#Region " Control-Level Code "

    Public Sub New(config As Configuration)

      MyBase.New()
      _cfg = config

    End Sub

    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

      Try

        With _cfg
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' Alt+S and Alt+C act only when the button is editable, while F12 and F11 only
            ' highlight it.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With

      Catch ex As ScreenDataException
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex)
      Finally
        ' If Abort has been flagged then close the dialog with error
        If _cfg.IsAbortAndClose = True Then
          ' Runs on every exit path, so an abort flagged elsewhere is also handled here.
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    Public Sub StockLocationID_TextChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          ' An empty stock location clears LocationID, which leaves the stocktake combo read-only
          ' with no selection.
          .LocationID = If(.StockLocationID.HasValue, CType(APSV.DataLayer.StockLocation_StockCage.Get(.StockLocationID), CacheItem).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockLocation_StockCage.Fields.LOCATIONID, True), Nothing)
          ' Called directly so the stocktake list is reloaded for the new location, and it runs
          ' before the name is filled in.
          LocationID_TextChanged(sender, e)
          .StockLocationNameTextBox.Value = If(.StockLocationID.HasValue, CType(APSV.DataLayer.StockLocation_StockCage.Get(.StockLocationID), CacheItem).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockLocation_StockCage.Fields.STOCKLOCATIONNAME, True), Nothing)
        End With

      Catch ex As ScreenDataException
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex)
      Finally
        ' If Abort has been flagged then close the dialog with error
        If _cfg.IsAbortAndClose = True Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    Public Sub StocktakeTypeID_TextChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          'clears the selected value so it doesn't try to give a not-in-list error
          .StocktakeIDComboBox.SelectedValue = Nothing

          ' Both IDs must be set; with either missing the combo stays read-only and keeps the
          ' cleared selection.
          If .LocationID.HasValue And .StocktakeTypeID.HasValue Then
            .StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            SCREENDATA.StocktakeIDComboBox_CACHEITEM = APSV.DataLayer.Stocktake_SimpleList.Get(.LocationID, .StocktakeTypeID)
            ' A failed lookup throws, so the catch below aborts and closes the screen instead of
            ' showing an empty list.
            If Not SCREENDATA.StocktakeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StocktakeIDComboBox_CACHEITEM, False, False)
            ' Events are suppressed while the list is loaded so that filling the combo does not
            ' raise SelectedValueChanged, mark the screen dirty or show Save.
            WFSV.IsSuppressEvents = True
            .StocktakeIDComboBox.Initialize(SCREENDATA.StocktakeIDComboBox_CACHEITEM.Data, Stocktake_SimpleList.Fields.STOCKTAKEID, Stocktake_SimpleList.Fields.STOCKTAKEFULLREF)
            WFSV.IsSuppressEvents = False
          Else
            .StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
          End If

        End With

      Catch ex As ScreenDataException
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex)
      Finally
        ' If Abort has been flagged then close the dialog with error
        If _cfg.IsAbortAndClose = True Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    Public Sub LocationID_TextChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          'clears the selected value so it doesn't try to give a not-in-list error
          .StocktakeIDComboBox.SelectedValue = Nothing

          ' Same rules as StocktakeTypeID_TextChanged: both IDs are needed before the stocktake
          ' list can be loaded.
          If .LocationID.HasValue And .StocktakeTypeID.HasValue Then
            .StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            SCREENDATA.StocktakeIDComboBox_CACHEITEM = APSV.DataLayer.Stocktake_SimpleList.Get(.LocationID, .StocktakeTypeID)
            If Not SCREENDATA.StocktakeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StocktakeIDComboBox_CACHEITEM, False, False)
            WFSV.IsSuppressEvents = True
            .StocktakeIDComboBox.Initialize(SCREENDATA.StocktakeIDComboBox_CACHEITEM.Data, Stocktake_SimpleList.Fields.STOCKTAKEID, Stocktake_SimpleList.Fields.STOCKTAKEFULLREF)
            WFSV.IsSuppressEvents = False
          Else
            .StocktakeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
          End If

        End With

      Catch ex As ScreenDataException
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex)
      Finally
        ' If Abort has been flagged then close the dialog with error
        If _cfg.IsAbortAndClose = True Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

#Region " Control-Level Code > Control Classes "

    Public Sub StocktakeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields

          ' Any user change of stocktake marks the data dirty, so Save can be shown once a
          ' stocktake is chosen.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.Logical)

        End With

      Catch ex As ScreenDataException
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex)
      Finally
        ' If Abort has been flagged then close the dialog with error
        If _cfg.IsAbortAndClose = True Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

#Region " Screen-Level Logic "

    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

      With _cfg.Fields

        Static PreviousIsDirty As Boolean
        Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim IsValid As Boolean = True
        If Not Main_IsValid() Then IsValid = False

        If IsDirty <> PreviousIsDirty Then
          PreviousIsDirty = IsDirty
        End If

        ' Save is shown only when something has changed and a stocktake is chosen; otherwise it is
        ' hidden.
        If IsDirty AndAlso IsValid <> False Then
          ' Rule 7
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
        Else
          ' Rule 11
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotVisible
        End If

        ' Cancel Button
        If Not IsDirty Then
          ' Rule 27
          .MainCancelButton.ResetCaption()
        Else
          ' Rule 26
          .MainCancelButton.Caption = "&Cancel"
        End If

        ' Cancel stays usable in every state, so the dialog can always be closed.
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

      End With

    End Sub

    Public Function Main_IsValid() As Boolean

      With _cfg.Fields

        ' A stocktake is the only required field on this screen.
        If Not .StocktakeIDComboBox.SelectedValue.HasValue Then Return False

        Return True

      End With

    End Function

#End Region

    Protected Function GetState() As State

      With _cfg.Fields
        ' The first value is True for a record not yet saved and the second is True for an
        ' existing one.
        Return New State(Not .StocktakeStockLocationID.HasValue, .StocktakeStockLocationID.HasValue)
      End With

    End Function

    Public Sub RefreshState()

      Try
        With _cfg.Fields

          'State Dependency
          _currentState = GetState()

          ' Permissions are reset before being applied again so the Save button reflects the state
          ' that was just worked out.
          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ScreenDataException
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        ' Stop further processing and let the error be handled on the Main Screen
        _cfg.SetAbortAndClose(ex)
      Finally
        ' If Abort has been flagged then close the dialog with error
        If _cfg.IsAbortAndClose = True Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#Region " Save Logic "

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      Dim PostSaveSuccess As Boolean = True
      Dim IsMainSaveSuccess As Boolean = False

      ' Repeated here because Alt+S calls this method directly with Nothing arguments.
      If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Editable Then Exit Sub
      ' If pre-save checks fail, nothing is saved and the screen stays open.
      If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

      With _cfg


        Dim MainSaveSuccess As Boolean = _cfg.DataBinder.Main_Save()

        If MainSaveSuccess Then
          IsMainSaveSuccess = True
        End If

        ' With close-on-save the dialog returns OK; otherwise the screen is refreshed here unless
        ' reset-on-save does it further down.
        If MainSaveSuccess And PostSaveSuccess Then
          If .IsCloseOnSave Then
            .DialogForm.DialogResult = DialogResult.OK
          ElseIf _cfg.IsResetOnSave = False Then
            .IsInitialised = False
            .Refresh()
          End If
        End If

        ' Totals are recalculated only after a successful main save; a failure there shows a
        ' message but does not undo the save.
        If IsMainSaveSuccess Then
          _cfg.BusinessLogic.PostSave()
        End If


        If MainSaveSuccess And PostSaveSuccess AndAlso _cfg.IsResetOnSave Then
          'reset screens 
          .IsInitialised = False
          _cfg.Refresh()
        End If

      End With
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        ' Closes without saving, whether or not there are changes.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()

      End With

    End Sub

#End Region

    Friend Function PostSave() As Boolean

      With _cfg.Fields

        Dim PostSaveSuccessAll As Boolean = True

        'Update Captured Stock Locations
        Dim spRes As ProcResult = APSV.DataLayer.Stocktake_CalcTotals.Execute(.StocktakeIDComboBox.SelectedValue, False, Nothing)
        ' A failed recalculation is always shown to the user, but only non-validation errors are
        ' logged.
        If Not spRes.Success Then
          PostSaveSuccessAll = False
          If spRes.IsNotValidation Then MainForm.LogScreenProcResultError(spRes)
          MessageBoxHelper.ShowOK(spRes.UserErrorMessage, False)
        End If
        Return PostSaveSuccessAll

      End With

    End Function

  End Class

End Namespace
