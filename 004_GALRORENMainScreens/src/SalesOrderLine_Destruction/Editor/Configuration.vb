' Runs a dialog for destroying the asset on a sales order line, and owns the screen's
' collaborators and shared flags. Initialise checks the Destruction permission, then builds
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View, handing each this
' configuration, and runs the custom initialisation. ShowScreen clears the cached screen data and
' calls Refresh. Refresh reloads controls through the DataBinder when needed, and applies
' permissions and state through BusinessLogic. Failures in Initialise or Refresh are turned into
' an abort, which is reported to the main form as a critical screen error.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_Destruction.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods
  Private _SpawnParameters As SpawnParameters
  Private _CustomMethodResult As Common.Structures.ICustomMethodResult
  ''' <summary>
  ''' Defaults to True; other screen parts read and change it through IsCloseOnSave.
  ''' </summary>
  Private _IsCloseOnSave As Boolean = True
  Private _IsResetOnSave As Boolean = False

  Public Property SpawnParameters As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set(ByVal value As SpawnParameters)
      _SpawnParameters = value
    End Set
  End Property

  ''' <summary>
  ''' Holds the last custom method result, so a caller can check HasMessage and show UserMessage
  ''' after the call.
  ''' </summary>
  Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    Get
      Return _CustomMethodResult
    End Get
    Set(value As Common.Structures.ICustomMethodResult)
      _CustomMethodResult = value
    End Set
  End Property

  Friend Property IsCloseOnSave As Boolean
    Get
      Return _IsCloseOnSave
    End Get
    Set(value As Boolean)
      _IsCloseOnSave = value
    End Set
  End Property

  Friend Property IsResetOnSave As Boolean
    Get
      Return _IsResetOnSave
    End Get
    Set(value As Boolean)
      _IsResetOnSave = value
    End Set
  End Property

  ''' <summary>
  ''' Declared without a type, so it returns Object and calls made through it, such as
  ''' Screen.ActiveControl, are late-bound.
  ''' </summary>
  Friend ReadOnly Property Screen()
    Get
      Return DialogForm
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder() As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  Friend ReadOnly Property Fields() As Fields
    Get
      Return _fields
    End Get
  End Property

  ''' <summary>
  ''' True only while the focused control on the dialog is named CancelButton.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

  Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    ' Clearing this makes the next Refresh do a full reload, and DataBinder.RefreshControls then
    ' resets every field first.
    IsInitialised = False
    ' Clears any earlier abort, so the Finally block below reacts only to failures from this run.
    ClearAbortAndClose()

    DialogWidth = 420
    DialogHeight = 284

    ScreenName = "SalesOrderLine_Destruction.Editor"
    ScreenTitle = "Destroy Asset"

    ' When access is denied, none of the collaborators are built.
    If (WFSV.CurrentUser.SecurityContext.GetPermissionType("Destruction") = RalnoRo.WinForms.Security.PermissionType.AccessDenied) Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Destruction"), "You do not have permission to access to this screen", "Initialise")
    Else
      Try
        ' Each collaborator is created only once, so calling Initialise again reuses the existing
        ' objects and keeps their state.
        If _fields Is Nothing Then
          _fields = New Fields(Me)
        End If

        If _customMethods Is Nothing Then
          _customMethods = New CustomMethods(Me)
        End If

        If _dataBinder Is Nothing Then
          _dataBinder = New DataBinder(Me)
        End If

        If _businessLogic Is Nothing Then
          _businessLogic = New BusinessLogic(Me)
        End If

        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If

        If _view Is Nothing Then
          _view = New View(Me)
        End If

        ' Runs after all collaborators exist, so the custom initialisation can reach any of them
        ' through this configuration.
        _customMethods.Initialise()

      Catch ds As Common.Structures.ScreenDataException
        ' Passes the exception's parameter text and user message on to the abort, rather than only
        ' the raw exception.
        SetAbortAndClose(ds, ds.Message, ds.ParameterText, ds.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End If
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
      .AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SIMIMEINoTextBox.ControlPermissions.ApplyPermissionType()
      .SIMIMEINoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SIMRecoveredYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .SIMRecoveredYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()
    ' Events are suppressed so that clearing the caches does not fire control handlers against
    ' half-cleared data.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.SIMRecoveredYNAnswerIDComboBox_CACHEITEM = Nothing
    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False here, so Refresh always reloads controls on first show; it
    ' becomes True only after the initial values are set.
    Refresh()
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    DataBinder.SetControlInitialValues()
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' The reload is skipped only when the screen is initialised, not dirty and its cached data
      ' is still valid. Otherwise the controls keep their current values.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
        _dataBinder.RefreshControls()
      End If

      IsContentShowing = True

      _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Initial)
      _businessLogic.RefreshState()

      SelectInitialControl()

      ' The main form's menu items are rebuilt only when the application setting asks for it.
      If (APSV.IsRefreshMenuCount) Then
        MainForm.RefreshMenuItems()
      End If

    Catch ds As Common.Structures.ScreenDataException
      SetAbortAndClose(ds, ds.Message, ds.ParameterText, ds.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Unlike Initialise, the critical error is raised only when the abort is not a validation
      ' failure.
      If IsAbortAndClose AndAlso IsNotValidation Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub [KeyDown](ByVal key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  ''' <summary>
  ''' Focuses the configured initial control if one is set, and otherwise the first tab stop on the
  ''' dialog.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If Not InitialControl Is Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

  ''' <summary>
  ''' Gets the next control either forward or backwards from the passed in control.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Int32 = 0, Optional ByVal limit As Int32 = 50) As System.Windows.Forms.Control
    ' The counter bounds the recursion: with the default limit of 50, the 51st step returns
    ' Nothing. Without it, a run of controls with TabStop off could recurse without end.
    currentIndex += 1
    If currentIndex > limit Then Return Nothing
    Dim foundControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    ' Controls with TabStop off are skipped by searching again from them. Nothing from the form is
    ' returned as is.
    If Not foundControl Is Nothing AndAlso Not foundControl.TabStop Then
      Return GetNextControl(foundControl, isForward, currentIndex, limit)
    Else
      Return foundControl
    End If
  End Function

  Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
    ' wrap:=True moves past the last tab stop back to the first, or the other way when going
    ' backwards.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Searching from the form itself selects its first tab stop. A NonMaskedTextBox then gets its
    ' selection reset.
    Screen.SelectNextControl(Screen, True, True, True, True)
    If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub

End Class
End Namespace
