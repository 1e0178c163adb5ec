' Drives the service contract copy dialog's reactions to keys, field changes and the Save and
' Cancel buttons. Changing the asset type or service type reloads the source-contract combo box. A
' change of selection in that combo marks the data binder dirty and recomputes the Save and Cancel
' permissions through Main_RefreshControlPermissions and Main_IsValid. Save runs the binder's
' pre-save and save, then closes the dialog, reloads the saved contract or resets for another
' entry, depending on Configuration flags. All state is reached through the Configuration given to
' the constructor, and every handler except the two button clicks turns exceptions into its
' abort-and-close state.
Option Explicit On

Imports APSW = RalnoRo.WinForms.Settings.WFSV
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Enums
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security.Attributes
Imports DataParameter = RalnoRo.WinForms.DataParameter


Namespace ServiceItem_Copy.Editor
Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen configuration that gives access to the fields, data binder, dialog form and
  ''' abort flags.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Holds the value from the last RefreshState call and is the default (both flags False) until
  ''' that first runs.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property
  Private _currentState As State

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

'+:cnd:noEmit
  Public Sub KeyDown(e As KeyEventArgs)

    Try

      With _cfg

        ' F7 and F8 move focus backward and forward through tab stops with wrap-around. F12 and
        ' F11 only highlight Save or Cancel, while Alt+S and Alt+C actually invoke them.
        If e.KeyCode = Keys.F7 Then
          '   Shift + tab backwards... This actually works
          .SelectNextControl(CType(.Screen.ActiveControl, Control), False)
        ElseIf e.KeyCode = Keys.F8 Then
          '   tab forwards... This actually works
          .SelectNextControl(CType(.Screen.ActiveControl, Control), True)
        ElseIf e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          ' The button is selected first so focus moves off the field being edited before the save
          ' runs. The click handler then repeats this Edit check.
          If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
            _cfg.Fields.MainSaveButton.Select()
            MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
            _cfg.Fields.MainCancelButton.Select()
            CancelButton_Click(Nothing, Nothing)
          End If
        End If

      End With

    Catch s_ex As Common.Structures.ScreenDataException
      ' ScreenDataException carries parameter text and a user-facing message into the abort state,
      ' while other exceptions pass only themselves.
      _cfg.SetAbortAndClose(s_ex, s_ex.Message, s_ex.ParameterText, s_ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Finally runs on success as well, so an abort flag set earlier is also reported here.
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub
'-:cnd:noEmit

  Public Sub AssetTypeID_TextChanged(sender As Object, e As EventArgs)

    Try

    With _cfg.Fields

      ' The old selection is cleared first so a contract chosen under the previous asset or
      ' service type cannot remain selected.
      .FromServiceContractIDComboBox.SelectedValue = Nothing

      ' The list needs both IDs. For example, with an asset type but no service type, the combo
      ' becomes read-only and stays empty.
      If Not .AssetTypeID Is Nothing AndAlso Not .ServiceTypeID Is Nothing Then

        .FromServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

        ' The result is kept in SCREENDATA and is cleared again by ShowScreen each time the dialog
        ' is shown.
        SCREENDATA.FromServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, .ServiceTypeID)
        ' A failed fetch becomes a ScreenDataException, caught below and turned into
        ' abort-and-close.
        If Not SCREENDATA.FromServiceContractIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.FromServiceContractIDComboBox_CACHEITEM, True)

        ' Events are suppressed only while Initialize repopulates the combo, the same pattern
        ' ShowScreen uses when clearing cached data.
        APSW.IsSuppressEvents = True
        ' Rows are bound with SERVICECONTRACTID as the value and SERVICECONTRACTFULLNAME as the
        ' displayed text.
        .FromServiceContractIDComboBox.Initialize(SCREENDATA.FromServiceContractIDComboBox_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTFULLNAME)
        APSW.IsSuppressEvents = False

      Else

        .FromServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

      End If

    End With

    Catch s_ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(s_ex, s_ex.Message, s_ex.ParameterText, s_ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Identical to AssetTypeID_TextChanged because the contract list depends on both IDs, so a
  ''' change to one handler should be mirrored in the other.
  ''' </summary>
  Public Sub ServiceTypeID_TextChanged(sender As Object, e As EventArgs)

    Try

    With _cfg.Fields

      .FromServiceContractIDComboBox.SelectedValue = Nothing

      If Not .AssetTypeID Is Nothing AndAlso Not .ServiceTypeID Is Nothing Then

        .FromServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

        SCREENDATA.FromServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, .ServiceTypeID)
        If Not SCREENDATA.FromServiceContractIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.FromServiceContractIDComboBox_CACHEITEM, True)

        APSW.IsSuppressEvents = True
        .FromServiceContractIDComboBox.Initialize(SCREENDATA.FromServiceContractIDComboBox_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTFULLNAME)
        APSW.IsSuppressEvents = False

      Else

        .FromServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

      End If

    End With

    Catch s_ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(s_ex, s_ex.Message, s_ex.ParameterText, s_ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Any selection change, including a clear to Nothing, marks the binder dirty and recomputes the
  ''' button permissions. The LostFocus argument is not read by the callee.
  ''' </summary>
  Public Sub FromServiceContractIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
       Main_RefreshControlPermissions(UserInteractionType.LostFocus)
      End With

    Catch s_ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(s_ex, s_ex.Message, s_ex.ParameterText, s_ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  '+:cnd:noEmit
  Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        With _cfg.Fields
          ' Save is enabled only when the binder is dirty and Main_IsValid passes. For example,
          ' dirty with no contract selected gives AccessDenied.
          Dim IsChanged As Boolean = _cfg.DataBinder.IsDirty
          ' As a Static local it keeps the last dirty value seen between calls on this instance.
          Static WasChanged As Boolean

          Dim modalState As Boolean = True
          If Not Main_IsValid() Then modalState = False

          If IsChanged <> WasChanged Then
            WasChanged = IsChanged
            '   Enable the Save button if changed and all required values are non null and valid
          End If
          If IsChanged AndAlso modalState <> False Then
            .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
          Else
            .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
          End If

          ' Cancel shows its default caption while clean and "&Cancel" once dirty. It stays Edit
          ' in both cases, so the dialog can always be dismissed.
          If Not IsChanged Then
            .MainCancelButton.ResetCaption()
          Else
            .MainCancelButton.Caption = "&Cancel"
          End If
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

        End With
  End Sub
  '-:cnd:noEmit

  Public Function Main_IsValid() As Boolean

    ' Only the source-contract selection is required, and further required-field checks would
    ' clear isValid the same way.
    Dim isValid As Boolean = True
    With _cfg.Fields

      If Not .FromServiceContractIDComboBox.SelectedValue.HasValue Then isValid = False 'Service Contract select control


    End With

    Return isValid

  End Function

  Protected Function GetState() As State

    With _cfg.Fields

      ' The two flags are always opposites: Add when there is no ServiceContractID, Edit when
      ' there is one.
      Return New State(Add:=Not .ServiceContractID.HasValue, Edit:=.ServiceContractID.HasValue)

    End With

  End Function

  ''' <summary>
  ''' Refresh calls this after Main_RefreshControlPermissions, so the Save button's state is
  ''' re-applied using the modal permission just computed.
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
      If _cfg.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

    ' Always True, so the branches below depend only on SaveSucceeded and the two Configuration
    ' flags.
    Const IsMainSave As Boolean = True

    With _cfg.Fields

      ' A click or Alt+S while Save is not Edit is ignored, and Main_PreSave must return True
      ' before Main_Save runs.
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

        If _cfg.DataBinder.Main_PreSave() Then

          Dim SaveSucceeded As Boolean

          SaveSucceeded = _cfg.DataBinder.Main_Save()

          ' With the defaults (IsCloseOnSave True, IsResetOnSave False), a successful save just
          ' sets DialogResult to OK.
          If SaveSucceeded And IsMainSave Then
            If _cfg.IsCloseOnSave Then
              '   Do not reload the screen...
              _cfg.DialogForm.DialogResult = DialogResult.OK
            ElseIf Not _cfg.IsResetOnSave Then
              '   Reload the screen
              _cfg.IsInitialised = False
              ' The reload keeps the contract ID just saved, so the refreshed screen shows that
              ' record.
              _cfg.SpawnParameters.ServiceContractID = .ServiceContractID
              _cfg.Refresh()
            End If
          End If

          ' If both flags are True, the result is set to OK and the screen is also re-initialised
          ' for a new entry.
          If SaveSucceeded And IsMainSave AndAlso _cfg.IsResetOnSave Then
            '   Add another
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If

        End If

      End If

    End With

  End Sub

  ''' <summary>
  ''' Closes with a Cancel result regardless of unsaved changes or permissions.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

      _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
      _cfg.DialogForm.Close()

    End With

  End Sub

End Class

''' <summary>
''' Immutable pair of mode flags produced by GetState.
''' </summary>
Public Structure State

  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean

  Public Sub New(Add As Boolean,
                 Edit As Boolean)
    Me.Add = Add
    Me.Edit = Edit
  End Sub

End Structure
End Namespace
