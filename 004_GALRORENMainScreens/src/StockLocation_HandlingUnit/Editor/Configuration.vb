Namespace StockLocation_HandlingUnit.Editor

  ''' <summary>
  ''' Coordinates the batch-add handling unit screen. Fields, custom methods, data binder, business
  ''' logic, controller and view are each created once and then shared through this object.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view                  As View                 ' Layout
    Private _dataBinder            As DataBinder           ' Control <-> Data Interface
    Private _businessLogic         As BusinessLogic        ' Control Triggers
    Private _controller            As Controller           ' Event <-> Control Triggers
    Private _customMethods         As CustomMethods        ' Custom Methods
    Private _SpawnParameters As SpawnParameters ' Spawn Parameters
    Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
    Private _IsCloseOnSave As Boolean = True
    Private _IsResetOnSave As Boolean = False

    Public Property SpawnParameters() As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set
        _SpawnParameters = Value
      End Set
    End Property

    Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set
        _CustomMethodResult = Value
      End Set
    End Property

    Friend Property IsCloseOnSave As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set
        _IsCloseOnSave = Value
      End Set
    End Property

    Friend Property IsResetOnSave As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set
        _IsResetOnSave = Value
      End Set
    End Property

    ' Screen Class Property - NOTE: this returns type of Object so intellisense does NOT work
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
        Return _fields
      End Get
    End Property

    ' Internal Global property wrapper
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Screen is typed as Object, so this is late-bound. It is true only while the focused
        ' control's Name is exactly "CancelButton".
        Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

    ''' <summary>
    ''' initialise screen settings, data bindings and controls
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      ' Stored first because RefreshControls reads the client, location, parent stock location and
      ' internal flag from these parameters on first load.
      Me.SpawnParameters = spawnParameters

      ' reset abort and stop flag
      IsInitialised = False
      ' IsInitialised must be False here so the next RefreshControls clears every field and
      ' applies the spawn defaults.
      ClearAbortAndClose()

      ' set the screen properties
      DialogWidth = 620
      DialogHeight = 342
      ScreenName = "StockLocation_HandlingUnit.Editor"
      ScreenTitle = "Batch Add Handling Units"

      ' check permissions
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Handling Units") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        ' On denial no screen objects are created, so the rest of this class must not run for this
        ' user.
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Handling Units"), "You do not have permission to access to this screen")

      Else

        Try

          ' initialise screen objects (only create once per session)

          If _fields Is Nothing Then
            _fields = New GALROREN.Main.Screens.StockLocation_HandlingUnit.Editor.Fields(Me)
          End If

          If _customMethods Is Nothing Then
            _customMethods = New GALROREN.Main.Screens.StockLocation_HandlingUnit.Editor.CustomMethods(Me)
          End If

          If _dataBinder Is Nothing Then
            _dataBinder = New GALROREN.Main.Screens.StockLocation_HandlingUnit.Editor.DataBinder(Me)
          End If

          If _businessLogic Is Nothing Then
            _businessLogic = New GALROREN.Main.Screens.StockLocation_HandlingUnit.Editor.BusinessLogic(Me)
          End If

          If _controller Is Nothing Then
            _controller = New GALROREN.Main.Screens.StockLocation_HandlingUnit.Editor.Controller(Me)
          End If

          If _view Is Nothing Then
            _view = New GALROREN.Main.Screens.StockLocation_HandlingUnit.Editor.View(Me)
          End If

          ' initialise custom methods
          _customMethods.Initialise()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
          SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          SetAbortAndClose(ex)
        Finally
          ' Runs on every path, so a critical error is reported whenever either catch flagged an
          ' abort.
          If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try

      End If
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .IsInternalCheckBox.ControlPermissions.ApplyPermissionType()
        .IsInternalCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .HandlingUnitCountTextBox.ControlPermissions.ApplyPermissionType()
        .HandlingUnitCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .ParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' show a screen
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ShowScreen()

      ' clear up any existing screen data
      WFSV.IsSuppressEvents = True
      ' The cached item is cleared with events suppressed, so no handler reacts to the empty data.
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False

      ' force a refresh the auto-population data
      Refresh()
      ' Pressing Enter anywhere on the form triggers the save button.
      Screen.AcceptButton = Fields.MainSaveButton.ButtonControl
      DataBinder.SetControlInitialValues()
      IsInitialised = True
    End Sub

    ''' <summary>
    ''' refresh controls with row data (updates GUI display of data, aborts/closes screen if ScreenDataException thrown)
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Refresh()

      Try
        ' refresh controls with row data if we are loading data into controls the first time
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        ' set flag to indicate that the content is displayed
        IsContentShowing = True

        ' refresh control states
        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
        _businessLogic.RefreshState()

        ' select first control
        SelectInitialControl()

        ' refresh menu count
        If APSV.IsRefreshMenuCount Then
          My.Forms.MainForm.RefreshMenuItems()
        End If

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Unlike Initialise, an abort is reported here only when IsNotValidation is also true.
        If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try

    End Sub


    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      Return _view.CreateScreen()

    End Function

    ' note: sets up the keydown event on the Main Form to setup global hotkeys
    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ' note: default focus assigned to the first control in the control sequence, or the last control clicked
    Public Overrides Sub SelectInitialControl()
      ' The last clicked control takes precedence over the first control in the tab sequence.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' returns the next ENABLED tabstop control as set in the Screen
    ''' </summary>
    ''' <param name="currentControl">control to use as a starting point</param>
    ''' <param name="isForward">if true get the next tab index, else get the previous tab index</param>
    ''' <returns></returns>
    ''' <remarks>
    '''   this should really go in the FrameWork Screen base class as it does a simple traverse down the control sequence
    '''   If we need to use a method to change the tab sequence, then change the tab sequence (with SelectNextControl) rather than use this method
    ''' </remarks>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      ' Each step past a control with TabStop False recurses once. With the default limit of 50,
      ' the 51st step returns Nothing.
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      Else
        Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        ' A Nothing result from Screen.GetNextControl is returned as is, so the end of the
        ' sequence yields Nothing rather than wrapping.
        If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
          Return GetNextControl(ctl, isForward, currentIndex, limit)
        Else
          Return ctl
        End If
      End If

    End Function

    ''' <summary>
    ''' selects the next tabstop control after the current control
    ''' </summary>
    ''' <param name="currentControl">Control to represent the current control (the control we are moving off from)</param>
    ''' <param name="isForward">is being tabbed with the TAB key, which moves forward through the controls, or SHIFT-TAB which moves backwards</param>
    ''' <remarks></remarks>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' With wrap True, moving past the last tab stop returns to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()

      ' Starting from the form itself selects its first tab stop.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      ' In .NET the first control is always default zero so SELECT doesn't fire on an ENTER_KEY.Focus or First_Load event
      If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        ' The selection is reset because the first control does not raise its own select on the
        ' initial focus.
        CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If


    End Sub

  End Class

  ''' <summary>
  ''' Immutable pair of flags; both values are fixed by the constructor.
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
