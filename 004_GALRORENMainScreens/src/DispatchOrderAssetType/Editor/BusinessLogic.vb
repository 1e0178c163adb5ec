' Runs an editor dialog for one dispatch order asset type record: shortcut keys, field change
' handlers, button permissions, save, cancel, delete and a totals recalculation after saving. Each
' field change marks the data binder dirty and calls Main_RefreshControlPermissions, which
' combines that dirty flag with Main_IsValid to set the modal permissions of the save, cancel and
' delete buttons. RefreshState works separately: it builds a State through GetState and sets state
' permissions that block editing. Saving runs PreSave and Save on the data binder, then PostSave,
' and then closes, reloads or resets the dialog.
Imports RalnoRo
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace DispatchOrderAssetType.Editor
  Public Class BusinessLogic

#Region "1. Initialisation"

#Region "1.1 Configurations"
    ''' <summary>
    ''' Shared screen configuration, set once in the constructor; every member reaches fields, the
    ''' data binder, the dialog form and the spawn parameters through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Holds Nothing until RefreshState first runs, so CurrentState must not be read before then.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Copied from DataBinder.IsDirty on each permission refresh.
    ''' </summary>
    Private _mainDirty As Boolean

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Gets the current state of the Screen. Set in RefreshState.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property
#End Region

#End Region

#Region "2. Event Handler and hook-in Functions"
    ''' <summary>
    ''' Only one branch runs per key event. F11 and F12 only highlight a button. Alt+S and Alt+C
    ''' call the click handlers directly, but only when that button's current permission is Allow.
    ''' CancelButton_Click does no check of its own, so the check here is the only guard for Alt+C.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Const NAME_OF_METHOD As String = "KeyDown"

      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt = True And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt = True And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        ' A ScreenDataException also passes its parameter text and user message. Any other
        ' exception passes only the exception and the method name.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NAME_OF_METHOD)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NAME_OF_METHOD)
      Finally
        ' Tests the flag rather than the catch path, so a flag that was already set before this
        ' handler also shows the critical error.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Clears the model selection first, so a model picked for the previous asset type is never
    ''' kept under a new one.
    ''' </summary>
    Public Sub AssetTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Const NAME_OF_METHOD As String = "AssetTypeIDComboBox_SelectedValueChanged"

      Try
        With _cfg.Fields
          .AssetModelIDComboBox.SelectedValue = Nothing
          If .AssetTypeIDComboBox.SelectedValue.HasValue Then
            .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow

            ' Reloads the model list for the chosen type. The second argument is True only when
            ' the record has no ID yet, which means it is a new record.
            SCREENDATA.AssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_InclAllModels.Get(.AssetTypeIDComboBox.SelectedValue, Not .DispatchOrderAssetTypeID.HasValue)
            ' A failed fetch is rethrown as ScreenDataException, so the catch below aborts and
            ' closes the screen.
            If Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM, False, False)
            End If
            ' The suppress flag is raised while the model list is rebuilt and lowered afterwards.
            WFSV.IsSuppressEvents = True
            .AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data,
                                 GALROREN.Common.DAL.Silos.AssetModel_InclAllModels.Fields.ASSETMODELID,
                                 GALROREN.Common.DAL.Silos.AssetModel_InclAllModels.Fields.ASSETMODELNAME)
            WFSV.IsSuppressEvents = False
          Else
            ' With no asset type chosen, the model combo is blocked through its dependency
            ' permission, so it stays unusable until a type is picked.
            .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Block
          End If

          ' Marks the screen dirty so that Main_RefreshControlPermissions can enable save.
          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ScreenInitialise)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NAME_OF_METHOD)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NAME_OF_METHOD)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Does no check on the text itself; whether the count is acceptable is decided only by
    ''' Main_IsValid, which tests MaxAssetCountTextBox.Value.
    ''' </summary>
    Public Sub MaxAssetCountTextBox_TextChanged(sender As Object, e As EventArgs)
      Const NAME_OF_METHOD As String = "MaxAssetCountTextBox_TextChanged"

      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ScreenInitialise)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NAME_OF_METHOD)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NAME_OF_METHOD)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the text handler; a model is not required by Main_IsValid, so clearing it
    ''' can still leave save enabled.
    ''' </summary>
    Public Sub AssetModelIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Const NAME_OF_METHOD As String = "AssetModelIDComboBox_SelectedValueChanged"

      Try
        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.ScreenInitialise)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NAME_OF_METHOD)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NAME_OF_METHOD)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "3. Main Tab Related Functions"

#Region "3.1 Main Tab - RefreshControlPermissions"
    ''' <summary>
    ''' Is the Main RefreshControlPermissions sub. It sets the modal permissions of the save, cancel and delete buttons
    ''' from the dirty and valid state of the screen.
    ''' </summary>
    ''' <param name="userInteractionType">
    ''' WinForms.Constants.UserInteractionType
    ''' </param>
    ''' <param name="gridName">
    ''' nvarchar(100)
    ''' </param>
    Public Sub Main_RefreshControlPermissions(userInteractionType As WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      ' Example: the screen is dirty but no asset type is chosen, so Main_IsValid is False and
      ' save is disabled. Once the screen is both dirty and valid, save becomes Allow.
      With _cfg.Fields
        Dim dirty As Boolean = _cfg.DataBinder.IsDirty
        Dim valid As Boolean = True

        If Not Main_IsValid() Then valid = False

        If dirty <> _mainDirty Then _mainDirty = dirty
        If dirty AndAlso valid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disable
        End If
        ' When the screen is clean, ResetCaption restores the default caption. When it is dirty,
        ' the caption becomes "&Cancel", which also gives it the Alt+C mnemonic.
        If Not dirty Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
        ' Delete is allowed only for a record that already has an ID; a new, unsaved record has
        ' nothing to delete.
        If .DispatchOrderAssetTypeID.HasValue Then
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
        Else
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disable
        End If
      End With
    End Sub

    ''' <summary>
    ''' Is the Main_IsValid function. This will be evaluated in RefreshControlPermissions to see if a specific save button is valid, and as such will
    ''' make the modal save button enabled.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      ' Returns False at the first missing value. The dispatch order ID, the asset type and the
      ' max asset count are required; the asset model is not.
      With _cfg.Fields
        If Not .DispatchOrderID.HasValue Then Return False
        If Not .AssetTypeIDComboBox.SelectedValue.HasValue Then Return False
        If .MaxAssetCountTextBox.Value Is Nothing Then Return False
        Return True
      End With
    End Function

    ''' <summary>
    ''' Returns a new instance of State representing the current state of the screen.
    ''' </summary>
    Protected Function GetState() As State
      ' IsComplete counts only when it matches True exactly through ExactMatch. RefreshState reads
      ' Edit and IsComplete from the result.
      With _cfg.Fields
        Return New State(.DispatchOrderAssetTypeID Is Nothing,
                         .DispatchOrderAssetTypeID IsNot Nothing,
                         GeneralHelpers.ExactMatch(.IsComplete, True)
        )
      End With
    End Function

#End Region

#Region "3.2 Main Tab - Cancel and Save Functions"

    ''' <summary>
    ''' Refreshes the state object by calling GetState and applies the state permissions to the controls.
    ''' </summary>
    Public Sub RefreshState()
      Const NAME_OF_METHOD As String = "RefreshState"
      Try
        With _cfg.Fields
          ' All five controls are reset before the blocks are set, so a block from an earlier
          ' state does not carry over. The cancel button is not touched.
          _currentState = GetState()
          ' Reset the permissions
          .MainSaveButton.ControlPermissions.ResetState()
          .MainDeleteButton.ControlPermissions.ResetState()
          .AssetTypeIDComboBox.ControlPermissions.ResetState()
          .MaxAssetCountTextBox.ControlPermissions.ResetState()
          .AssetModelIDComboBox.ControlPermissions.ResetState()
          ' Example: an existing record that is not complete has its asset type and model combos
          ' blocked, while the count box, save and delete stay open. A complete record has all
          ' five controls blocked.
          If _currentState.Edit Then
            .AssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Block
          End If
          If _currentState.IsComplete Then
            .AssetModelIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Block
          End If
          If _currentState.Edit Then
            .AssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Block
          End If
          If _currentState.IsComplete Then
            .AssetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Block
          End If
          If _currentState.IsComplete Then
            .MaxAssetCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Block
          End If
          If _currentState.IsComplete Then
            .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Block
            .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Block
          End If
          ' Permissions are applied only after every state flag is set, so each control combines
          ' its final flags once.
          .AssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .MaxAssetCountTextBox.ControlPermissions.ApplyPermissionType()
          .AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, NAME_OF_METHOD:=NAME_OF_METHOD)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, NAME_OF_METHOD:=NAME_OF_METHOD)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Saves the screen when the save button is allowed, then closes, refreshes or resets the screen and runs PostSave.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      ' closeOnSave is never changed here, so the close, reload and reset outcomes depend only on
      ' the save result and the configuration flags.
      Dim closeOnSave As Boolean = True
      Dim saved As Boolean = False

      With _cfg.Fields
        ' This guard also protects the Alt+S path, which calls this handler directly.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
          ' If PreSave returns False, nothing is saved and PostSave does not run.
          If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
          Dim result As Boolean = _cfg.DataBinder.Main_Save()
          If result Then saved = True
          If result And closeOnSave Then
            ' Three outcomes: with IsCloseOnSave the dialog returns OK; without IsCloseOnSave or
            ' IsResetOnSave the screen reloads; with only IsResetOnSave the refresh happens after
            ' PostSave.
            If _cfg.IsCloseOnSave Then
              _cfg.DialogForm.DialogResult = DialogResult.OK
            Else
              If Not _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                ' Reloads the record just saved by passing its current ID back into the spawn
                ' parameters before the refresh.
                _cfg.SpawnParameters.DispatchOrderAssetTypeID = .DispatchOrderAssetTypeID
                _cfg.Refresh()
              End If
            End If
          End If
          ' PostSave runs only after a successful save, and before any reset refresh.
          If saved Then _cfg.BusinessLogic.PostSave()
          ' A reset refresh does not set the spawn ID, unlike the reload above.
          If result And closeOnSave AndAlso (_cfg.IsResetOnSave) Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Closes the dialog with Cancel whether or not the screen is dirty, and asks for no
    ''' confirmation.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
      End With
    End Sub

    ''' <summary>
    ''' The dialog returns OK only when the user answers Yes and Delete returns True; if Delete
    ''' returns False, the dialog stays open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        If WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
          If _cfg.DataBinder.Delete() Then _cfg.DialogForm.DialogResult = DialogResult.OK
        End If
      End With
    End Sub

#End Region

#End Region

#Region "5. My Procedures"

    ''' <summary>
    ''' Recalculates the totals of the parent dispatch order after a save. A failure never throws:
    ''' non-validation failures are logged, every failure shows the user message, and the method
    ''' returns False.
    ''' </summary>
    Friend Function PostSave() As Boolean
      With _cfg.Fields
        Dim result As GALROREN.Common.DAL.Framework.ProcResult
        Dim success As Boolean = True

        result = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(.DispatchOrderID, False, Nothing)
        If Not result.Success Then
          success = False
          If result.IsNotValidation Then
            MainForm.LogScreenProcResultError(result)
          End If
          WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        Return success
      End With
    End Function

#End Region
  End Class
End Namespace
