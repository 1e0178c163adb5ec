' Builds and runs the pick-list item editor dialog as a subclass of the shared screen
' Configuration. Initialise checks the Transfer Lists permission, then creates Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View and hands itself to each of them,
' so every collaborator reaches the others through this object. ShowScreen and Refresh reload
' controls when needed, recompute permissions and state, and set focus; KeyDown is forwarded to
' BusinessLogic. Failures are recorded with SetAbortAndClose and escalated to a screen critical
' error.
Imports System
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Main
Imports GALROREN.Common
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security

Namespace PickListItem.Editor
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    ''' <summary>
    ''' Read after a successful save: when True, the dialog result is set to OK. ShowScreen resets
    ''' it to False.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = False
    ''' <summary>
    ''' When True, a successful save always reinitialises and refreshes the screen.
    ''' </summary>
    Friend Property IsResetOnSave As Boolean = True

    ''' <summary>
    ''' Typed as Object, so calls made through it, such as ActiveControl and SelectNextControl, are
    ''' resolved at run time against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
      Get
        Return Me.DialogForm
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend Shadows ReadOnly Property Fields() As Fields
      Get
        Return DirectCast(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' Compares the focused control's Name with "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    ''' <summary>
    ''' Instance of the Custom Methods Class
    ''' </summary>
    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

    ''' <summary>
    ''' The permission check runs before any collaborator exists, so a denied user gets AccessDenied
    ''' and nothing is built. Creation order matters: Controller wires events to Fields and
    ''' BusinessLogic through this object, so both must already exist. Each object is created only
    ''' when missing, so calling Initialise again reuses them.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

      IsInitialised = False

      ClearAbortAndClose()

      DialogWidth = 420
      DialogHeight = 226
      ScreenName = "PickListItem.Editor"
      ScreenTitle = "Add Transfer Item"

      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Transfer Lists", False) = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Transfer Lists"),
                     "You do not have permission to access to this screen", "Initialise")
      Else
        Try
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

          ' Runs only after every collaborator has been created.
          _customMethods.Initialise()

        Catch ex As Common.Structures.ScreenDataException
          SetAbortAndClose(
          ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
          "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\Configuration.vb",
          "Initialise")
        Catch ex As Exception
          SetAbortAndClose(
          ex, Nothing, Nothing, Nothing, Nothing,
          "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\Configuration.vb",
          "Initialise")
        Finally
          If IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
          End If
        End Try
      End If
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ItemStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .ItemStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False

      Refresh()
      'Populates the DataBinder to take any values from SpawnParameters
      Me.DataBinder.SetControlInitialValues()
      ' Makes Enter on the form press the Save button.
      Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      IsCloseOnSave = False
      ' Set last. The Refresh above ran with IsInitialised False, which forces a control reload;
      ' later refreshes reload only when the data is dirty or SCREENDATA is not valid.
      IsInitialised = True
    End Sub

    ''' <summary>
    ''' Reloads controls only when the screen is not initialised, the DataBinder is dirty or
    ''' SCREENDATA is invalid. It then always recomputes Save/Cancel permissions before RefreshState
    ''' and sets the initial focus. The critical error is raised only when IsNotValidation is also
    ''' true.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try
        If Not IsInitialised OrElse
        _dataBinder.IsDirty OrElse
        Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)
        _businessLogic.RefreshState()

        SelectInitialControl()

        If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As Common.Structures.ScreenDataException
        SetAbortAndClose(
        ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\Configuration.vb",
        "Refresh")
      Catch ex As Exception
        SetAbortAndClose(
        ex, Nothing, Nothing, Nothing, Nothing,
        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\Configuration.vb",
        "Refresh")
      Finally
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    ''' <summary>
    ''' Handle key stuff for this screen here
    ''' </summary>
    ''' <param name="key" />
    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' This method sets the initial focus
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Walks the form's tab order from currentControl, recursing past controls whose TabStop is
    ''' False. currentIndex counts calls and limit bounds them: with the defaults, the first call
    ''' makes it 1 and the 51st nested call returns Nothing, which ends the search when no tab stop
    ''' is found. Nothing is also returned when the form reports no further control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      End If

      Dim nextControl As Control

      nextControl = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If nextControl IsNot Nothing AndAlso
      Not nextControl.TabStop Then
        Return Me.GetNextControl(currentControl:=nextControl,
                                 isForward:=isForward,
                                 currentIndex:=currentIndex,
                                 limit:=limit)
      Else
        Return nextControl
      End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Considers tab stops only, including nested children, and wraps from last to first.
      Me.Screen.SelectNextControl(ctl:=currentControl,
                                  forward:=isForward,
                                  tabStopOnly:=True,
                                  nested:=True,
                                  wrap:=True)
    End Sub

    ''' <summary>
    ''' Set focus to first control on screen/tab
    ''' </summary>
    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects its first tab stop. If that control is a
      ' NonMaskedTextBox, its selection is then reset.
      Screen.SelectNextControl(ctl:=Screen,
                               forward:=True,
                               tabStopOnly:=True,
                               nested:=True,
                               wrap:=True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End Sub
  End Class
End Namespace
