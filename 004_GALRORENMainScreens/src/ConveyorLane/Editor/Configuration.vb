' Runs the conveyor lane editor dialog. Initialise clears the abort flags, sizes and names the
' dialog and checks access. It then builds the Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View helpers, each given this object so they share its fields and screen data.
' ShowScreen clears the cached record and calls Refresh, which reloads controls through the
' DataBinder, reapplies permissions, sets the subtitle and state, and focuses a control. Errors in
' either path become an abort-and-close request that is reported to the main form, and the
' remaining members expose the helpers and move through the dialog's tab order.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers


Namespace ConveyorLane.Editor
Public Class Configuration
Inherits RalnoRo.WinForms.Base.Configuration
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

#Region "Spawning Variables"

  Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Custom Method Variables"

  Friend Property CustomMethodResult As Structures.ICustomMethodResult

  Friend Property IsCloseOnSave As Boolean = True

  Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Quick Reference Properties"

  'shortcut to screen for quick reference
  Friend ReadOnly Property Screen As Object
    Get
      ' DialogForm is returned as Object, so members used through Screen, such as ActiveControl
      ' and GetNextControl, are resolved late, at run time.
      Return DialogForm
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic As Editor.BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder As Editor.DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  ''' <summary>
  ''' Shadows the inherited member so callers get this screen's Fields type with its named controls.
  ''' </summary>
  Friend Shadows ReadOnly Property Fields As Fields
    Get
      Return _fields
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' True only when the focused control's Name is exactly "CancelButton".
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#End Region

#Region "Initialisation"

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    ' The cast is outside the Try, so spawn parameters of another type raise an exception here
    ' instead of an abort-and-close.
    Me.SpawnParameters = DirectCast(spawnParameters, Screens.ConveyorLane.Editor.SpawnParameters)
    'the default is to intitialise once
    IsInitialised = False

    'All the screens will need to clear the abort and close properties at the start of the initialise method
    'This is because everytime the screen is spawned the properties remain set to their last state.  Therefore
    'if a screen is closed by any method other than the close button (iebY acting an save, pressing escape or
    'clicking cancel), then the propeties will still retain their previous values

    Me.ClearAbortAndClose()

    'Setup the size 
    DialogWidth = 520
    DialogHeight = 371

    Me.ScreenName = "ConveyorLane.Editor"
    Me.ScreenTitle = "Conveyor Lane"

    'Check for 'ACCESS DENIED' permission in 'Set Parameters' sub of Security in SPs
    'Access Denied Check
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("ConveyorLane", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      ' Exits before the Try, so no helper is built and the Finally block below does not report
      ' this as a critical error.
      Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "ConveyorLane"),
        "You do not have permission to access to this screen")
      Exit Sub
    End If

    Try

      'create fields
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _customMethods Is Nothing Then _customMethods = New Editor.CustomMethods(Me)
      If _dataBinder Is Nothing Then _dataBinder = New Editor.DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New Editor.BusinessLogic(Me)
      ' Order matters: Controller's constructor reads Fields and BusinessLogic to attach handlers,
      ' so both must exist first. The Nothing checks keep one instance of each across respawns, so
      ' handlers are never attached twice.
      If _controller Is Nothing Then _controller = New Editor.Controller(Me)
      If _view Is Nothing Then _view = New Editor.View(Me)

      _customMethods.Initialise()

    Catch eSDE As Structures.ScreenDataException
      ' A ScreenDataException passes on its own parameter text and user message, and any other
      ' exception is recorded as it is.
      Me.SetAbortAndClose(eSDE, eSDE.Message, eSDE.ParameterText, eSDE.UserErrorMessage)

    Catch e As Exception
      Me.SetAbortAndClose(e)

    Finally
      ' Runs whether or not a catch fired, so any abort flag set during construction reaches the
      ' main form.
      If Me.IsAbortAndClose() Then
        MainForm.ScreenCriticalError(CType(Me, RalnoRo.WinForms.Base.Configuration))
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Applies permission types to each check box and its label, the lane number box and its label,
  ''' and the save button; the cancel button is not in the list.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .IsDisposalCheckBox.ControlPermissions.ApplyPermissionType()
      .IsDisposalCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsErrorCheckBox.ControlPermissions.ApplyPermissionType()
      .IsErrorCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsForeignAssetOrUnknownCheckBox.ControlPermissions.ApplyPermissionType()
      .IsForeignAssetOrUnknownCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsOtherOutputCheckBox.ControlPermissions.ApplyPermissionType()
      .IsOtherOutputCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsOtherOwnerCheckBox.ControlPermissions.ApplyPermissionType()
      .IsOtherOwnerCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsQuarantineOrStorageCheckBox.ControlPermissions.ApplyPermissionType()
      .IsQuarantineOrStorageCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsTriageRefubishmentCheckBox.ControlPermissions.ApplyPermissionType()
      .IsTriageRefubishmentCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsUnknownOwnerCheckBox.ControlPermissions.ApplyPermissionType()
      .IsUnknownOwnerCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsWorkReqAtCheckInCheckBox.ControlPermissions.ApplyPermissionType()
      .IsWorkReqAtCheckInCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .LaneNoTextBox.ControlPermissions.ApplyPermissionType()
      .LaneNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()

    End With

  End Sub

  Public Overrides Sub ShowScreen()
    ' Events are suppressed while the cached record is cleared, and SCREENDATA holds no row until
    ' the DataBinder loads one.
    WFSV.IsSuppressEvents = True
    Dim cacheItem As DAL.Framework.CacheItem
    cacheItem = Nothing
    SCREENDATA.CacheItem = cacheItem
    WFSV.IsSuppressEvents = False

    ' After Initialise has set IsInitialised to False, this Refresh always rebuilds the controls
    ' from the spawn parameters and a fresh load.
    Me.Refresh()

    ' Pressing Enter in the dialog presses the save button.
    Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

    _dataBinder.SetControlInitialValues()

    ' Set last, so later Refresh calls reload only when the binder is dirty or SCREENDATA.IsValid
    ' returns False.
    Me.IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try

      ' Example: on a second Refresh with no edits and valid data, all three tests fail, so the
      ' controls keep their values and only permissions, subtitle, state and focus are redone.
      If Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

        _dataBinder.RefreshControls()

      End If
      Me.IsContentShowing = True

      _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ProgrammaticUpdate)

      Me.Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

      _businessLogic.RefreshState()

      SelectInitialControl()


      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch eSDE As Structures.ScreenDataException
      Me.SetAbortAndClose(eSDE, eSDE.Message, eSDE.ParameterText, eSDE.UserErrorMessage)

    Catch e As Exception
      Me.SetAbortAndClose(e)

    Finally
      ' Unlike Initialise, the error is reported only when the abort is not a validation case.
      If Me.IsAbortAndClose() AndAlso Me.IsNotValidation Then
        MainForm.ScreenCriticalError(CType(Me, RalnoRo.WinForms.Base.Configuration))
      End If
    End Try

  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' An InitialControl set on the screen takes priority; otherwise focus goes to the first tab
    ' stop.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
      Exit Sub
    End If

    SelectFirstControl()
  End Sub

#End Region

#Region "Controls"

  ''' <summary>
  ''' Walks the tab order recursively, skipping controls that are not tab stops. Example: from
  ''' currentIndex 0, each call adds one, so with the default limit of 50 the 51st call returns
  ''' Nothing, and at most 50 controls are examined. It also returns Nothing when no further control
  ''' exists in that direction, because it does not wrap.
  ''' </summary>
  Friend Overloads Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1

    If currentIndex > limit Then
      Return Nothing
    End If

    Dim nextControl As Control
    nextControl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    If nextControl IsNot Nothing Then

      'If the next control is *not* a tab stop then
      '1. Attempt to move through until we find a control that _is_ a tab stop
      '   OR
      '2. Until we reach the limit (default 50 times)
      If Not nextControl.TabStop Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      Else
        Return nextControl
      End If

    Else
      Return Nothing
    End If

  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

    ' Unlike GetNextControl, this wraps around and leaves it to WinForms to skip controls that are
    ' not tab stops.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

  End Sub

  Friend Sub SelectFirstControl()
    ' Passing the form itself as the start control selects the first tab stop in the whole form.
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

    If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      Dim tb As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
      tb = CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox)
      tb.ResetSelection()
    End If

  End Sub

#End Region

End Class
End Namespace
