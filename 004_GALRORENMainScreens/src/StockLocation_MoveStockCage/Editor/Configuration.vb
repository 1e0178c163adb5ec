' Builds and holds the Move Stock Cage editor's shared pieces: fields, custom methods, data
' binder, business logic, controller and view. Each piece receives this object and reaches the
' others through its properties. Initialise must run before ShowScreen, since ShowScreen uses the
' Fields and DataBinder that Initialise creates. ShowScreen's Refresh reloads controls, runs
' PostInitialise, recomputes permissions and state, and sets focus. IsInitialised separates that
' first refresh from later ones, and the inherited abort flags turn failures into a critical
' screen error. State records whether the editor is adding or editing a stock location.
Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Main

Namespace StockLocation_MoveStockCage.Editor
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Properties"
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Private _IsInitialised As Boolean
    Public Property IsInitialised As Boolean
      Get
        Return _IsInitialised
      End Get
      Set(value As Boolean)
        _IsInitialised = value
      End Set
    End Property

    Private _SpawnParameters As SpawnParameters
    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

#End Region
    Private _CustomMethodResult As ICustomMethodResult
    Friend Property CustomMethodResult As ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(value As ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property

    Private _IsCloseOnSave As Boolean
    Friend Property IsCloseOnSave As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set(value As Boolean)
        _IsCloseOnSave = value
      End Set
    End Property

    Private _IsResetOnSave As Boolean
    Friend Property IsResetOnSave As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set(value As Boolean)
        _IsResetOnSave = value
      End Set
    End Property

#Region "Get Methods"
    ''' <summary>
    ''' This is typed As Object, so members used through it, such as ActiveControl and
    ''' SelectNextControl, are resolved at run time against the dialog form.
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

    Friend ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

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

#End Region

    ''' <summary>
    ''' Components are created only when they are still Nothing, so calling Initialise again reuses
    ''' them. Fields and BusinessLogic must exist before the Controller, whose constructor attaches
    ''' their event handlers.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      IsInitialised = False
      ClearAbortAndClose()

      DialogWidth = 420
      DialogHeight = 342

      ScreenName = "StockLocation_MoveStockCage.Editor"
      ScreenTitle = "Move Stock Cage"

      Try
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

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
      Dim Efrm = Fields
      Efrm.ParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
      Efrm.ParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      Efrm.StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
      Efrm.StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      Efrm.CurrentHandlingUnitStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
      Efrm.CurrentHandlingUnitStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      Efrm.CurrentLocationNameTextBox.ControlPermissions.ApplyPermissionType()
      Efrm.CurrentLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      Efrm.CurrentStockLocationStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
      Efrm.CurrentStockLocationStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      Efrm.MainSaveButton.ControlPermissions.ApplyPermissionType()
    End Sub
    ''' <summary>
    ''' Refresh runs while IsInitialised is still False, so it reloads controls and runs
    ''' PostInitialise. Setting the form's AcceptButton and CancelButton makes Enter and Escape
    ''' click Save and Cancel. IsInitialised becomes True only at the end.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False

      Refresh()
      CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
      CType(DialogForm, Form).CancelButton = Fields.MainCancelButton.ButtonControl
      DataBinder.SetControlInitialValues()
      IsInitialised = True
    End Sub
    ''' <summary>
    ''' Controls reload when the screen is not yet initialised, the binder is dirty, or the screen
    ''' data reports invalid. A PostInitialise result carrying any message is thrown as a
    ''' ScreenDataException and aborts the screen in the catch. Permissions are recomputed before
    ''' RefreshState reapplies the Save button's permission.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try
        If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then _dataBinder.RefreshControls()
        IsContentShowing = True

        If IsInitialised = False Then
          CustomMethodResult = _customMethods.PostInitialise()
          If CustomMethodResult.HasMessage Then Throw New ScreenDataException(CustomMethodResult)
        End If

        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)
        _businessLogic.RefreshState()
        SelectInitialControl()
        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' These defaults make a successful save close the dialog with OK rather than reset the form.
    ''' </summary>
    Public Sub New()
      MyBase.New
      IsInitialised = False
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

    ''' <summary>
    ''' Focus and Select both run on a configured initial control; without one, the first tab stop
    ''' is chosen.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Wrap is on, so moving forward from the last tab stop returns to the first, and moving
    ''' backward from the first goes to the last.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control,
         isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl,
         forward:=isForward,
         tabStopOnly:=True,
         nested:=True,
         wrap:=True)
    End Sub

    ''' <summary>
    ''' Starting from the form itself and moving forward lands on its first tab stop, including
    ''' controls nested in containers. A NonMaskedTextBox landed on has its selection reset.
    ''' </summary>
    Friend Sub SelectFirstControl()
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Add and Edit are read-only auto-properties filled through their backing fields in the
  ''' constructor; GetState in BusinessLogic sets exactly one of them.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean)
      _Add = Add
      _Edit = Edit
    End Sub
  End Structure
End Namespace
