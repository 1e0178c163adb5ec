' Written for StockLocation_MoveDispatchPallet.Editor (this file stands nowhere for it), following the
' Configuration of its twin screen StockLocation_MoveDeliveryPallet.Editor, whose Fields, DataBinder,
' CustomMethods and View match this screen's member for member.
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Methods
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers

Namespace StockLocation_MoveDispatchPallet.Editor

  ''' <summary>
  ''' The screen's hub. It owns the fields, custom methods, data binder, business logic, controller
  ''' and view, and it drives initialise, show and refresh in order. It also supplies the focus
  ''' helpers used by the business logic's key handling.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


  Private _view As StockLocation_MoveDispatchPallet.Editor.View
  Private _dataBinder As StockLocation_MoveDispatchPallet.Editor.DataBinder
  Private _businessLogic As StockLocation_MoveDispatchPallet.Editor.BusinessLogic
  Private _controller As StockLocation_MoveDispatchPallet.Editor.Controller
  Private _customMethods As StockLocation_MoveDispatchPallet.Editor.CustomMethods
  Private _IsInitialised As Boolean = False
  Private _SpawnParameters As SpawnParameters
  ''' <summary>
  ''' Holds the last result returned by a custom method. Each call overwrites it, and the caller
  ''' reads it immediately afterwards.
  ''' </summary>
  Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
  ''' <summary>
  ''' With these defaults a successful save closes the dialog rather than resetting it;
  ''' MainSaveButton_Click reads both flags.
  ''' </summary>
  Private _IsCloseOnSave As Boolean = True
  Private _IsResetOnSave As Boolean = False
  Public Property IsInitialised() As Boolean
    Get
      Return _IsInitialised
    End Get
    Set(ByVal value As Boolean)
      _IsInitialised = value
    End Set
  End Property
  Public Property SpawnParameters() As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set(ByVal value As SpawnParameters)
      _SpawnParameters = value
    End Set
  End Property
  Friend Property CustomMethodResult() As GALROREN.Common.Structures.ICustomMethodResult
    Get
      Return _CustomMethodResult
    End Get
    Set(ByVal value As GALROREN.Common.Structures.ICustomMethodResult)
      _CustomMethodResult = value
    End Set
  End Property
  Friend Property IsCloseOnSave() As Boolean
    Get
      Return _IsCloseOnSave
    End Get
    Set(ByVal value As Boolean)
      _IsCloseOnSave = value
    End Set
  End Property
  Friend Property IsResetOnSave() As Boolean
    Get
      Return _IsResetOnSave
    End Get
    Set(ByVal value As Boolean)
      _IsResetOnSave = value
    End Set
  End Property
  ''' <summary>
  ''' The dialog form, typed as Object, so calls such as ActiveControl and SelectNextControl on it
  ''' bind late at run time.
  ''' </summary>
  Friend ReadOnly Property Screen() As Object
    Get
      Return DialogForm
    End Get
  End Property
  '------------------------------------------------------------------------
  Friend ReadOnly Property BusinessLogic() As StockLocation_MoveDispatchPallet.Editor.BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property
  Friend ReadOnly Property DataBinder() As StockLocation_MoveDispatchPallet.Editor.DataBinder
    Get
      Return _DataBinder
    End Get
  End Property
  '------------------------------------------------------------------------
  Friend ReadOnly Property Fields() As StockLocation_MoveDispatchPallet.Editor.Fields
    Get
      Return _fields
    End Get
  End Property
  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      ' Compares the focused control's name with the literal "CancelButton".
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property
  '------------------------------------------------------------------------
  Friend ReadOnly Property CustomMethods() As StockLocation_MoveDispatchPallet.Editor.CustomMethods
    Get
      Return _customMethods
    End Get
  End Property
  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    '------------------------------------------------------------------------
    IsInitialised = False
    '------------------------------------------------------------------------
    Me.ClearAbortAndClose()
    '------------------------------------------------------------------------
    'Dialog Height and width
    '------------------------------------------------------------------------
    Me.DialogWidth = 420
    Me.DialogHeight = 313
    '------------------------------------------------------------------------
    'Screen Name and description -
    '------------------------------------------------------------------------
    Me.ScreenName = "StockLocation_MoveDispatchPallet.Editor"
    Me.ScreenTitle = "Move Dispatch Pallet"
    '===========================================================================    
    Try
      ' Each part is created only once, so a second Initialise reuses the existing ones. Fields
      ' comes first because the others read it from this object. Controller must follow Fields and
      ' BusinessLogic because its constructor attaches handlers to both.
      If Me._fields Is Nothing Then _fields = New Fields(Me)
      If Me._customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      If Me._DataBinder Is Nothing Then _DataBinder = New DataBinder(Me)
      If Me._BusinessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If Me._controller Is Nothing Then _controller = New Controller(Me)
      If Me._view Is Nothing Then _view = New View(Me)

      ' Custom initialisation runs only after every part exists, so it can use any of them.
      _customMethods.Initialise()

    Catch ex As GALROREN.Common.Structures.ScreenDataException
      ' Failures are tagged "Initialise" and set the abort flag. The Finally block then reports a
      ' critical screen error.
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,,, "Initialise")

    Catch ex As Exception
      Me.SetAbortAndClose(ex,,,,,, "Initialise")

    Finally
      If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)

    End Try

  End Sub
  ''' <summary>
  ''' Applies the stored permission to each name box, its label and the save button. The cancel
  ''' button's permission is set by Main_RefreshControlPermissions during Refresh instead.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
      .ParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
      .ParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
      .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CurrentLocationNameTextBox.ControlPermissions.ApplyPermissionType()
      .CurrentLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CurrentParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
      .CurrentParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
  Public Overrides Sub ShowScreen()
    ' Events are suppressed while the cached screen data is cleared, so no change handler runs
    ' during the reset.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    WFSV.IsSuppressEvents = False

    'Then we refresh the controls for the screen
    Me.Refresh()

    'Then we set the Accept and Cancel buttons -
    Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    ' Enter and Esc on the dialog now trigger the save and cancel buttons.
    Me.DialogForm.CancelButton = Me.fields.MainCancelButton.ButtonControl

    'Set the initial values -
    Me.DataBinder.SetControlInitialValues()

    ' Set last, because Initialise left it False. That way the Refresh above reloads the controls
    ' and runs PostInitialise, while later refreshes skip PostInitialise.
    Me.IsInitialised = True
  End Sub
  Public Overrides Sub Refresh()
    Try
      ' Controls are reloaded on the first showing, after edits, or when the cached screen data is
      ' no longer valid. Otherwise the current values stay.
      If Me.IsInitialised = False OrElse Me._DataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
        Me._DataBinder.RefreshControls()
      End If

      Me.IsContentShowing = True

      If Me.IsInitialised = False Then

        ' Any PostInitialise message is treated as fatal here. It is thrown as a
        ' ScreenDataException, so the screen aborts and closes instead of just showing the
        ' message.
        Me.CustomMethodResult = _customMethods.PostInitialise()
        If Me.CustomMethodResult.HasMessage Then
          Throw New GALROREN.Common.Structures.ScreenDataException(Me.CustomMethodResult)
        End If

      End If
      '------------
      'First we refresh the control permissions
      '------------
      Me._businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
      '------------

      'Then we refresh the state of the controls - this calls the Business Logic screen specific event handlers
      Me._businessLogic.RefreshState()
      '------------
      'If there is no InitialControl the first control on the screen is selected
      Me.SelectInitialControl()

      ' Menu items are rebuilt only when the application-wide flag asks for a menu count refresh.
      If APSV.IsRefreshMenuCount Then
        My.Forms.MainForm.RefreshMenuItems()
      End If

    Catch ex As GALROREN.Common.Structures.ScreenDataException
      ' Refresh failures are tagged "Refresh". As in Initialise, the abort flag leads to a
      ' critical screen error in Finally.
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,,, "Refresh")

    Catch ex As Exception
      Me.SetAbortAndClose(ex,,,,,, "Refresh")

    Finally
      If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)

    End Try
  End Sub
  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function
  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
    ' Keys go straight to the business logic, which maps F7, F8, F11, F12, Alt+S and Alt+C.
    Me._businessLogic.KeyDown(key)
  End Sub
  Public Overrides Sub SelectInitialControl()
    ' A configured InitialControl wins. Otherwise focus goes to the first tab stop through
    ' SelectFirstControl.
    If Not Me.InitialControl Is Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
      Return
    End If
    Me.SelectFirstControl()
  End Sub
  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

    ' Because wrap is True, moving forward from the last tab stop returns to the first and moving
    ' backward from the first goes to the last. Nested includes controls inside containers.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

  End Sub
  ''' <summary>
  ''' Starting the search from the dialog itself selects its first tab stop in tab order without
  ''' altering any TabIndex.
  ''' </summary>
  Friend Sub SelectFirstControl()

    'We don't want to change the TabIndex so we need to set it First
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

    'If this is a text box, then select all the text
    If TypeOf Me.Screen.ActiveControl Is NonMaskedTextBox Then
      DirectCast(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End If
  End Sub ' SelectFirstControl
End Class

  ''' <summary>
  ''' GetState builds this so that Add is True when the record has no StockLocationID and Edit is
  ''' True when it has one. The default value has both False.
  ''' </summary>
  Public Structure State
    Private _Add As Boolean
    Private _Edit As Boolean
    Public ReadOnly Property Add() As Boolean
      Get
        Return _Add
      End Get
    End Property
    Public ReadOnly Property Edit() As Boolean
      Get
        Return _Edit
      End Get
    End Property
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
      _Add = Add
      _Edit = Edit
    End Sub
  End Structure
End Namespace
