Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace PickListItem_Received.Editor

  ''' <summary>
  ''' Builds and owns the screen's fields, binder, business logic, controller and view, and runs the
  ''' load, refresh and focus steps.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Declarations "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

#End Region

#Region " Properties "

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    Friend Property CustomMethodResult As ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(value As ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property

    Friend Property IsCloseOnSave As Boolean = False

    ''' <summary>
    ''' With these defaults a save keeps the dialog open and resets it to a blank new item.
    ''' </summary>
    Friend Property IsResetOnSave As Boolean = True

#Region " Short Cuts "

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

    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Screen is Object, so this is late-bound and matches on the control name only.
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#End Region

#Region " Initialisation "

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = spawnParameters
      Me.IsInitialised = False
      ClearAbortAndClose()

      DialogWidth = 420
      DialogHeight = 226

      ScreenName = "PickListItem_Received.Editor"
      ScreenTitle = "Receive Transfer Item"

      ' Check security.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Transfer Lists", False) = RalnoRo.WinForms.Security.PermissionType.Denied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Transfer Lists"), "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If

      Try

        ' One-time initialisation - scope may be reduced if initialisation depends on record data.
        If (_fields Is Nothing) Then _fields = New Fields(Me)
        If (_customMethods Is Nothing) Then _customMethods = New CustomMethods(Me)
        If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
        If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
        ' Controller must come after BusinessLogic, because it wires handlers to that instance.
        If (_controller Is Nothing) Then _controller = New Controller(Me)
        If (_view Is Nothing) Then _view = New View(Me)

        ' Initialise custom methods. Also see Postinitialise.
        _customMethods.Initialise()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .ItemStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .ItemStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()

      ' Clearing the cache lets the Refresh below reload controls, because it makes SCREENDATA
      ' invalid and IsInitialised is still False.
      WFSV.IsSuppressEvents = True

      ' Do not bind controls here.
      SCREENDATA.CacheItem = Nothing

      WFSV.IsSuppressEvents = False

      ' Refresh Control Data.
      Refresh()

      ' Initial key press actions.
      DirectCast(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl

      ' These should be set last to ensure data for controls is defaulted when required.
      Me.DataBinder.SetControlInitialValues()

      ' IsInitialised is set last. After this, Refresh reloads controls only when the data is
      ' dirty or the screen data is invalid.
      IsCloseOnSave = False

      ' Indicate the initialise state.
      Me.IsInitialised = True

    End Sub

#End Region

#Region " Refresh "

    ''' <summary>
    ''' A reload on dirty data replaces the user's edits with stored values.
    ''' </summary>
    Public Overrides Sub Refresh()

      Try

        ' Load data to screen structure and bind it to the screen data controls.
        If (Not Me.IsInitialised) OrElse
       _dataBinder.IsDirty OrElse
       (Not SCREENDATA.IsValid()) Then
          _dataBinder.RefreshControls()
        End If

        ' Indicate the content is to be shown.
        IsContentShowing = True

        ' Post initialise once only and after default 'Store Selection' i.e. defaulted from spawn parameters in ShowScreen
        If Not Me.IsInitialised Then

          ' Custom code can be run after construction but before any screen data is shown.
          CustomMethodResult = _customMethods.PostInitialise()

          ' A validation message is shown and the dialog closes. Any other message becomes a
          ' ScreenDataException and aborts the screen.
          If CustomMethodResult.HasMessage Then
            If CustomMethodResult.IsValidation Then
              MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
              ValidateAndClose()
              Exit Sub
            Else
              Throw New ScreenDataException(CustomMethodResult)
            End If
          End If

        End If

        ' Refresh control permissions.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.NonModal)

        ' Refresh state.
        _businessLogic.RefreshState()

        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Validation aborts are not reported as critical errors.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

#End Region

#Region " View "

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      Return _view.CreateScreen

    End Function

#End Region

#Region " Listener Methods "

    Public Overrides Sub KeyDown(key As KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

#End Region

#Region " SelectControls "

    Public Overrides Sub SelectInitialControl()

      ' Initial control override.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        ' Select first control.
        SelectFirstControl()
      End If

    End Sub

    ''' <summary>
    ''' Skips controls that are not tab stops. The search gives up after limit lookups: with the
    ''' default 50, a 51st step returns Nothing. It also returns Nothing when no control follows.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      ' Increment and check limit.
      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      ' Get the Next Control in the specified direction.
      Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If (ctl IsNot Nothing) AndAlso (Not (ctl.TabStop)) Then

        ' If the control is not a tabstop then parse it.
        Return GetNextControl(currentControl:=ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)

      Else

        ' If the next control is a tabstop then return it.
        Return ctl

      End If

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

      ' With wrap set, F8 on the last tab stop moves to the first one, and F7 on the first moves
      ' to the last.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    ''' <summary>
    ''' Starting from the form itself selects its first tab stop.
    ''' </summary>
    Friend Sub SelectFirstControl()

      ' Get First Control
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      ' If first control is a Textbox then select all text.
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If

    End Sub

#End Region

  End Class

End Namespace
