' Runs a small dialog that imports a foreign asset action file for one client. Controller wires
' the Save and Cancel buttons to BusinessLogic. On save, BusinessLogic disables both buttons, runs
' CustomMethods.Import, and then closes, reloads or resets the screen depending on the
' Configuration flags. DataBinder loads the client's single Client_ImportCount row into
' SCREENDATA.CacheItem and copies the client name and ID into Fields. BusinessLogic keeps button
' permissions and the add/edit State in step with whether a ClientID is set. All of these reach
' each other and the Fields through one shared Configuration.
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports Security = RalnoRo.WinForms.Security

Namespace ExcelImport_ForeignAssetAction.Editor

  Public Class BusinessLogic

#Region " Constructors "
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub
#End Region

#Region " Screen Level Code "

    ''' <summary>
    ''' F7 and F8 move focus backward and forward through tab stops, and F12 and F11 only highlight
    ''' Save and Cancel. Alt+S and Alt+C call the same handlers as a click, but only when that
    ''' button's current permission is Normal, so a disabled button cannot be fired from the
    ''' keyboard.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          ElseIf e.KeyCode = Keys.F12 Then
            ' Highlight Save Button
            _cfg.Fields.MainSaveButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Normal Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If

          ElseIf e.KeyCode = Keys.F11 Then
            ' Highlight Cancel Button
            _cfg.Fields.MainCancelButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Normal Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

          End If

        End With

      Catch sde As Common.Structures.ScreenDataException
        ' Both exception kinds mark the screen for abort and close; the Finally then reports it as
        ' a critical error.
        _cfg.SetAbortAndClose(sde)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Sets the modal permissions: Save is Normal only when isSaveOK and isEditable are both true,
    ''' otherwise Disabled, and Cancel is set to Normal.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

      With _cfg.Fields

        Dim isSaveOK = True
        Dim isEditable = True
        ' Static keeps this flag's value between calls, unlike the two locals above, which are
        ' reset on every call.
        Static hasSaveBeenWarned As Boolean

        If isSaveOK <> hasSaveBeenWarned Then
          hasSaveBeenWarned = isSaveOK

        End If

        If isSaveOK AndAlso isEditable <> False Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Normal
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Normal

      End With

    End Sub

    ''' <summary>
    ''' Add is true only when no ClientID is set and Edit only when one is, so exactly one of the
    ''' two is true.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields

        Dim add = .ClientID Is Nothing
        Dim edit = .ClientID IsNot Nothing

        Return New State(add, edit)

      End With
    End Function

    Public Sub RefreshState()

      Try
        With _cfg.Fields

          ' The state is stored before the Save permissions are reset and reapplied, so
          ' CurrentState already matches the new ClientID.
          _currentState = GetState()

          .MainSaveButton.ControlPermissions.ResetState()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch sde As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(sde)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region " Main Save/Cancel Button "

    ''' <summary>
    ''' Acts only while Save's permission is Normal and only after Main_PreSave_Action reports a
    ''' successful import. If that returns False, the buttons have already been re-enabled and
    ''' nothing else happens.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
      Dim isSaveSuccess = True

      With _cfg.Fields
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Normal Then
          If _cfg.BusinessLogic.Main_PreSave_Action() Then

            ' True converts to -1 in VB, so 1 And True is 1 And -1 = 1, which matches Select Case
            ' 1 while isSaveSuccess is True.
            Select Case 1

              Case (1 And isSaveSuccess)
                If _cfg.IsCloseOnSave Then
                  ' IsCloseOnSave defaults to True in Configuration's constructor, so a successful
                  ' import ends the dialog with OK unless that default is changed.
                  _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                  _cfg.IsInitialised = False
                  ' Copy the current ClientID into SpawnParameters, because RefreshControls takes
                  ' ClientID from there when IsInitialised is False.
                  _cfg.SpawnParameters.ClientID = .ClientID
                  _cfg.Refresh()
                End If

            End Select

            ' The same 1 And True evaluates to 1, a nonzero value, so this runs too. With
            ' IsResetOnSave set, the screen reinitialises and reloads from SpawnParameters.
            If 1 And isSaveSuccess Then
              If _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
              End If
            End If
          End If
        End If
      End With
    End Sub

    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields

        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
        _cfg.DialogForm.Close()

      End With
    End Sub

#End Region

#Region " Initialisation "
    ''' <summary>
    ''' Runs from Configuration.Refresh only while IsInitialised is False, and sets the runtime
    ''' permission that the later ApplyPermissionType calls use.
    ''' </summary>
    Friend Sub PostInitialise_Action()

      With _cfg.Fields
        .MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Normal
        .MainCancelButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Normal
      End With

    End Sub
#End Region

#Region " Pre-Save "
    ''' <summary>
    ''' Disables both buttons and applies that at once, so neither can be pressed while Import runs.
    ''' Only a failed import re-enables them and shows its message. On success they stay disabled,
    ''' and the caller closes or refreshes the screen.
    ''' </summary>
    Friend Function Main_PreSave_Action() As Boolean

      With _cfg.Fields

        MousePointerHelper.ShowUIHourGlass()

        .MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Disabled
        .MainCancelButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Disabled

        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainCancelButton.ControlPermissions.ApplyPermissionType()

        Dim result = _cfg.CustomMethods.Import()

        ' The hourglass is hidden before any message box, so the message is not shown under a busy
        ' cursor.
        MousePointerHelper.HideUIHourGlass()
        If Not result.Success Then
          If result.HasMessage Then MessageBoxHelper.ShowOK(result.UserMessage, False)

          .MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Normal
          .MainCancelButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Normal

          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainCancelButton.ControlPermissions.ApplyPermissionType()

        End If
        Return result.Success

      End With

    End Function

#End Region

    ''' <summary>
    ''' Written only by RefreshState and exposed read-only through CurrentState.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property


  End Class

  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public Sub New(Add As Boolean, Edit As Boolean)
      Me.Add = Add
      Me.Edit = Edit
    End Sub
  End Structure

  ''' <summary>
  ''' Must be built after BusinessLogic exists, since the handlers are taken from
  ''' config.BusinessLogic; Configuration.Initialise creates them in that order.
  ''' </summary>
  Public Class Controller

    Public Sub New(config As Configuration)

      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With

    End Sub

  End Class

  Public Class DataBinder

#Region "Constructors"
    Private ReadOnly _cfg As Configuration
    Public Sub New(configuration As Configuration)

      ' Nothing assigned to a Boolean is False, so IsDirty is False both before and after _cfg is
      ' set.
      IsDirty = Nothing
      _cfg = configuration
      IsDirty = False

    End Sub
#End Region

    ''' <summary>
    ''' With a ClientID, exactly one row must come back: a failed call or a result that is not a
    ''' single row raises ScreenDataException. Without a ClientID, the cache is cleared.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields
        If .ClientID IsNot Nothing Then
          Dim rbResultCacheItem = APSV.DataLayer.Client_ImportCount.Get(.ClientID)
          If rbResultCacheItem.Success = False Then Throw New Common.Structures.ScreenDataException(rbResultCacheItem)
          If rbResultCacheItem.IsSingleRow = False Then Throw New Common.Structures.ScreenDataException(rbResultCacheItem, True)
          SCREENDATA.CacheItem = rbResultCacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With

    End Sub

#Region "Data Controls"
    ''' <summary>
    ''' Events are suppressed while the fields are written, so these assignments do not trigger
    ''' change handlers. On the first load, every field is cleared and ClientID is taken from
    ''' SpawnParameters before any data is read.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .ClientName = Nothing
          .ConsignmentClientID = Nothing
          .ImportProgressTextBox.Value = Nothing
          .ClientID = _cfg.SpawnParameters.ClientID

        End If

        ' LOAD DATA
        Try
          LoadScreenData()
        Catch
          ' Restore event handling before rethrowing, so a load failure does not leave events
          ' suppressed.
          WFSV.IsSuppressEvents = False
          Throw
        End Try
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Both values come from the single cached row; CLIENTID is read as Integer? so a null
        ' column leaves ConsignmentClientID as Nothing.
        If .ClientID IsNot Nothing Then
          .ClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.CLIENTNAME)
        End If
        If .ClientID IsNot Nothing Then
          .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.CLIENTID)
        End If

        WFSV.IsSuppressEvents = False
        ' Nothing sets IsDirty to False, which stops Configuration.Refresh reloading the controls
        ' unless the screen is uninitialised or its data is invalid.
        IsDirty = Nothing

      End With

    End Sub
    Public Sub SetControlInitialValues()
    End Sub

    Public Property IsDirty As Boolean

#End Region

    ''' <summary>
    ''' Used by Configuration.Refresh as the header subtitle; it is Nothing when no client is
    ''' loaded.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

      With _cfg.Fields

        Return .ClientName

      End With

    End Function

  End Class

End Namespace
