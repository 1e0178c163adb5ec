' Sets up and runs the service contract copy dialog: it holds spawn parameters and save-behaviour
' flags, owns the fields, data binder, business logic, controller and view objects, and carries
' out the screen lifecycle. Initialise checks the user's permission and creates the sub-objects
' once. ShowScreen clears cached screen data, refreshes and records initial control values, and
' Refresh rebinds controls only when needed before recomputing permissions, subtitle and button
' state. Key presses go to BusinessLogic, focus helpers wrap the form's tab-order methods, and
' exceptions become the abort-and-close state reported as a critical screen error.
Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Enums
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces.Dictionaries
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports APSW = RalnoRo.WinForms.Settings.WFSV
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace ServiceItem_Copy.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " FRAMEWORK "

#Region " Sub-Screens "
  '-: cnd:noEmit
  '+: cnd:noComment

  Private _view As View
  ''' <summary>
  ''' The sub-objects each receive this configuration and are created only once, in Initialise.
  ''' </summary>
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  '-: cnd:noComment
  '-: cnd:noEmit
#End Region

#Region " SpawnParameters "
  '-: cnd:noEmit
  '+: cnd:noComment

  Public Overloads Property SpawnParameters As Global.GALROREN.Main.Screens.ServiceItem_Copy.Editor.SpawnParameters

  ''' <summary>
  ''' With the default True, a successful save closes the dialog with OK instead of reloading it.
  ''' </summary>
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  '-: cnd:noComment
  '-: cnd:noEmit
#End Region

#Region "Standard Properties"

  ''' <summary>
  ''' Typed as Object, so calls such as ActiveControl and GetNextControl on it are late-bound
  ''' against the dialog form at run time.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
    Get
      Return DialogForm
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

  Friend Overloads ReadOnly Property Fields As Fields
    Get
      ' The base class stores the fields untyped, and this cast exposes this screen's Fields type.
      Return CType(_fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

#Region " Initialise "

  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
    ' This cast happens outside the Try, so a parameter object of another type throws straight to
    ' the caller.
    Me.SpawnParameters = CType(spawnParameters, Global.GALROREN.Main.Screens.ServiceItem_Copy.Editor.SpawnParameters)

    '   Set IsInitialised = False whenever we re-initialise a screen
    IsInitialised = False

    ' Clears any abort left from a previous run so the Finally below reports only new failures.
    ClearAbortAndClose()

    DialogWidth = 520
    DialogHeight = 226

    ScreenName = "ServiceItem_Copy.Editor"
    ScreenTitle = "Copy Service Steps"

    ' Access Denied skips creating the sub-objects entirely.
    If APSW.CurrentUser.SecurityContext.GetPermissionType(SCREENDATA.SecurityContextName, False) = PermissionType.AccessDenied Then

      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", SCREENDATA.SecurityContextName),
                   "You do not have permission to access to this screen",
                   "Initialise")

    Else

      Try

        '   Only create the sub-screens once. The sub-screen object are recreated togther so any class that checks only needs to check one object
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

      Catch s_ex As Common.Structures.ScreenDataException
        SetAbortAndClose(s_ex,
                         s_ex.Message,
                         s_ex.ParameterText,
                         s_ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End If

  End Sub


#End Region

#Region " ApplyInitialPermissions "

  ''' <summary>
  ''' Only the combo, its label and Save get their initial permissions applied here.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()

    With Fields

      .FromServiceContractIDComboBox.ControlPermissions.ApplyPermissionType()
      .FromServiceContractIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()

    End With

  End Sub

#End Region


  Public Overrides Sub ShowScreen()

    ' Cached lists from a previous showing are dropped, so the next Refresh rebinds from fresh
    ' data.
    APSW.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.FromServiceContractIDComboBox_CACHEITEM = Nothing
    APSW.IsSuppressEvents = False

    ' Because Initialise left IsInitialised False, this Refresh always rebinds the controls.
    Refresh()

    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

    ' Initial values are recorded after the rebind, and IsInitialised then lets later refreshes
    ' skip rebinding unless the screen is dirty or SCREENDATA is invalid.
    DataBinder.SetControlInitialValues()
    IsInitialised = True

  End Sub

#Region " Refresh The Screen (Bind the screen controls to the data) "

  Public Overrides Sub Refresh()

    Try

      '   Split the screen refresh into screen initialisation and screen refresh with data.
      '   IsInitialised is set to False on screen startup or when the Type is modified or when the screen is reset.
      If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

        DataBinder.RefreshControls()

      End If

      IsContentShowing = True

      BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefreshComplete)
      Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

      '   Refresh the Save, Refresh, etc button states
      BusinessLogic.RefreshState()

      SelectInitialControl()

      If APSV.IsRefreshMenuCount Then
        My.Forms.MainForm.RefreshMenuItems()
      End If

    Catch s_ex As Common.Structures.ScreenDataException
      SetAbortAndClose(s_ex,
                       s_ex.Message,
                       s_ex.ParameterText,
                       s_ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Unlike the other handlers, the critical error is raised only when IsNotValidation is also
      ' True.
      If IsAbortAndClose AndAlso IsNotValidation Then
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If

    End Try

  End Sub

#End Region

#Region " GetScreenView "

  Public Overrides Function GetScreenView() As LayoutPanel

    ' Requires Initialise to have created _view first.
    Return _view.CreateScreen()

  End Function

#End Region

#Region " KeyDown "

  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

    _businessLogic.KeyDown(key)

  End Sub


#End Region

#Region " GetNextControl "

  '+:cnd:noEmit
  '+:cnd:noComment
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

    ' Recursion skips controls whose TabStop is False. The call counter stops the search: call k
    ' carries index k, so the 51st call returns Nothing under the default limit of 50.
    currentIndex += 1

    If currentIndex > limit Then

      Return Nothing
    Else
      Dim ctrl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If ctrl IsNot Nothing AndAlso ctrl.TabStop = False Then

        Return GetNextControl(ctrl, isForward, currentIndex, limit)
      Else
        Return ctrl
      End If

    End If

  End Function
  '-:cnd:noComment
  '-:cnd:noEmit

#End Region

#Region " SelectNextControl "

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

    ' With wrap and tabStopOnly, focus cycles from the last tab stop back to the first, which the
    ' F7 and F8 keys rely on.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

  End Sub

#End Region

#Region " SelectFirstControl "

  Friend Sub SelectFirstControl()

    ' Starting from the form itself selects its first tab stop, and a NonMaskedTextBox that gets
    ' focus then has its selection reset.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

    If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
      CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End If

  End Sub

#End Region

#Region " SelectInitialControl "

  Public Overrides Sub SelectInitialControl()

    ' A set InitialControl takes priority and gets both Focus and Select. Otherwise the first tab
    ' stop is chosen.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If

  End Sub

#End Region

#End Region

End Class
End Namespace
