' Configures the repatriated asset action import dialog. Initialise sets its size and title, stops
' when the user's permission for the "Asset Repatriation" group is access denied, and otherwise
' builds each collaborator once, passing this object to each. ShowScreen clears cached lookup data
' and calls Refresh, and only then sets IsInitialised. The first Refresh therefore sees
' IsInitialised False: DataBinder.RefreshControls resets and reloads every control, and the
' post-initialise action runs. Failures in Initialise and Refresh go to SetAbortAndClose, and the
' focus helpers move through the dialog's tab order.
Imports GALROREN.Common
Imports GALROREN.Common.Structures

Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace RepatAssetAction.Editor
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Public Sub New()
      MyBase.New()
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

    ''' <summary>
    ''' The dialog is returned typed as Object, so calls made through Screen, such as ActiveControl
    ''' and GetNextControl, are resolved by late binding at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return Me.DialogForm
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' This is true only when the focused control's Name is exactly "CancelButton".
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

    Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      ' The cast requires this screen's own SpawnParameters type; any other type raises
      ' InvalidCastException here, outside the Try block.
      Me.SpawnParameters = CType(parameters, SpawnParameters)
      Me.IsInitialised = False
      ' Clearing the flag first means the Finally check below reacts only to failures from this
      ' call.
      Me.ClearAbortAndClose()
      Me.DialogWidth = 420
      Me.DialogHeight = 458
      Me.ScreenName = "RepatAssetAction.Editor"
      Me.ScreenTitle = "Import Repat Assets Action File"

      ' Exit Sub comes before the Try, so a denied user gets no collaborators built and the
      ' critical-error step in the Finally is not reached.
      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Repatriation", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Repatriation"), "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If
      Try
        ' The Is Nothing guards make a repeated Initialise call reuse the existing objects instead
        ' of rebuilding them.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        ' Controller's constructor subscribes to events on Fields using BusinessLogic handlers, so
        ' both must already exist at this point.
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        'Create and initialise graphical controls
        _customMethods.Initialise()
      Catch screenEx As ScreenDataException
        ' DataBinder.RefreshControls throws this exception when a lookup result reports Success
        ' False, and it carries parameter text and a user-facing message.
        Me.SetAbortAndClose(screenEx, screenEx.Message, screenEx.ParameterText, screenEx.UserErrorMessage)
      Catch ex As Exception
        Me.SetAbortAndClose(ex)
      Finally
        If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        .ActionTextTextBox.ControlPermissions.ApplyPermissionType()
        .ActionTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClaimOwnershipYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .ClaimOwnershipYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .OwnerClientIDComboBox.ControlPermissions.ApplyPermissionType()
        .OwnerClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
        .ImportProgressTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' The suppress flag is held for the cache reset, the same way RefreshControls wraps its
      ' control assignments.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

      'Clear CacheItems so that everything is refreshed
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.ClaimOwnershipYNAnswerIDComboBox_CACHEITEM = Nothing
      SCREENDATA.OwnerClientIDComboBox_CACHEITEM = Nothing
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      'Call Refresh. This will cause all data controls on the screen to be reloaded/rebound
      Me.Refresh()

      'AcceptButton and CancelButtons can be quick set via Fields directly
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      Fields.MainSaveButton.Caption = "Select File"

      'Any control values not bound to table, initialised here
      Me.DataBinder.SetControlInitialValues()

      'Set screen initialisation flag
      Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try

        'If editing form first time, details are loaded and initial values are set
        If Me.IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse SCREENDATA.IsValid() = False Then
          _dataBinder.RefreshControls()
        End If

        Me.IsContentShowing = True
        ' This runs only on the first Refresh, because ShowScreen sets IsInitialised after Refresh
        ' returns.
        If Me.IsInitialised = False Then _businessLogic.PostInitialise_Action()
        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

        ' The subtitle is OwnerClientName, which RefreshControls reads from the cached record or
        ' looks up by ClientID.
        Fields.HeaderPanelSubTitleLabel.Caption = Me._dataBinder.GetScreenSubTitle()

        'Set visibility of screen controls, depending on data mode
        'This method is called every time even if the screen has just been initialised
        'So if a conditional value has not changed, ensure control visibility is called either in 
        'Initialise or after data has been refreshed in Refresh.
        _businessLogic.RefreshState()
        SelectInitialControl()
        If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch screenEx As ScreenDataException
        Me.SetAbortAndClose(screenEx, screenEx.Message, screenEx.ParameterText, screenEx.UserErrorMessage)
      Catch ex As Exception
        Me.SetAbortAndClose(ex)
      Finally
        ' Unlike Initialise, the critical-error step is skipped unless IsNotValidation is also
        ' true.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      ' When no initial control has been assigned, focus falls back to the first tab stop.
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        Me.SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' The method recurses past controls whose TabStop is False and counts each step in
    ''' currentIndex. With the defaults, the first call makes currentIndex 1. If the next two
    ''' controls are not tab stops and the third is, calls 1, 2 and 3 return the third. If 50 steps
    ''' pass without a tab stop, or no next control exists, it returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      End If
      Return nextControl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Because wrap is True, moving past the last tab stop returns to the first one.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Passing the form itself as the start control selects its first tab stop, searching nested
      ' containers.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If
    End Sub
  End Class
End Namespace
