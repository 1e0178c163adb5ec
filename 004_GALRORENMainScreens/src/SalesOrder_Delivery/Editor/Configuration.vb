Imports GALROREN.Common.Structures
Imports GALROREN.Common.CacheItems
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Settings.WFSV
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Helpers

Namespace SalesOrder_Delivery.Editor

  ''' <summary>
  ''' Screen configuration for the dialog. Owns the fields, data binder, business logic, controller
  ''' and view, and drives initialisation, refresh and focus.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Reference to the current user interface
    ''' </summary>
    Private _view As View

    ''' <summary>
    ''' Reference to the current screen's data binder
    ''' </summary>
    ''' <remarks>Brings data from the database to the form fields and vice versa. Injected during Initialize</remarks>
    Private _dataBinder As DataBinder

    ''' <summary>
    ''' Reference to the current screen's business logic
    ''' </summary>
    ''' <remarks>Contains screen specific code (formulas, determine permissions, etc)</remarks>
    Private _businessLogic As BusinessLogic

    ''' <summary>
    ''' Reference to the current screen's control logic
    ''' </summary>
    ''' <remarks>Contains subscriptions to events</remarks>
    Private _controller As Controller

    ''' <summary>
    ''' Reference to the Spawn Parameters for the current screen
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' With these defaults, a successful save closes the dialog with OK instead of refreshing it.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True

    Friend Property IsResetOnSave As Boolean = False

    Friend ReadOnly Property Screen
      Get
        Return DialogForm
      End Get
    End Property

    ''' <summary>
    ''' Reference to the business logic of the current screen
    ''' </summary>
    ''' <value>The BusinessLogic injected during Initializer</value>
    ''' <returns>The BusinessLogic object that contains screen specific code</returns>
    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    ''' <summary>
    ''' Reference to the data binder of the current screen
    ''' </summary>
    ''' <value>The DataBinder injected during Initializer</value>
    ''' <returns>The DataBinder object that brings data from the database to the form fields and vice versa</returns>
    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    ''' <summary>
    ''' Reference to the current screen's UI elements
    ''' </summary>
    ''' <returns>The current screen's UI elements</returns>
    Friend Shadows ReadOnly Property Fields() As Fields
      Get
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Matches by control name, so any control named "CancelButton" counts.
        Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    ''' <summary>
    ''' Initializes the current screen with its parent Form
    ''' </summary>
    ''' <param name="spawnParams">The parameters sent when MainForm spawns this screen</param>
    ''' <remarks>Sets default Dialog dimension. Instantiates screen-specific components (UI, logic, etc)</remarks>
    Public Overrides Sub Initialise(ByVal spawnParams As ISpawnParameters)
      Me.SpawnParameters = spawnParams
      IsInitialised = False
      ClearAbortAndClose()
      DialogWidth = 420
      DialogHeight = 284

      ScreenName = "SalesOrder_Delivery.Editor"
      ScreenTitle = "Receive Consignment"

      ' The permission is checked before any component is built. On denial, Exit Sub leaves
      ' fields, binder, logic, controller and view uncreated.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Order Receive", False) = PermissionType.NoAccess Then
        AccessDenied($"User has Access Denied permission for {"Consignment Order Receive"} Security Group", "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try
        ' Each component is created only once, so repeated Initialise calls reuse them. Controller
        ' must follow Fields and BusinessLogic, because it subscribes to controls on the first and
        ' handlers on the second.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
      Catch ex As Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' Disable permissions unless explicitly enabled inside Main_RefreshControlPermissions
    ''' </summary>
    ''' <remarks>Used internally</remarks>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .DeliveryPalletCountTextBox.ControlPermissions.ApplyPermissionType()
        .DeliveryPalletCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .UnloadedWeightTextBox.ControlPermissions.ApplyPermissionType()
        .UnloadedWeightTextBox_Label.ControlPermissions.ApplyPermissionType()
        .WeighbridgeTicketNoTextBox.ControlPermissions.ApplyPermissionType()
        .WeighbridgeTicketNoTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With

    End Sub

    Public Overrides Sub ShowScreen()
      ' Events are suppressed so that clearing the cache item does not fire change handlers.
      IsSuppressEvents = True
      ''Clear cache if the screen requests data from the cache item that can be only be retrieved in certain condition
      ''in case that some screen has previously requested the data from this CacheItem
      SCREENDATA.CacheItem = Nothing
      IsSuppressEvents = False

      ' IsInitialised is still False here, so Refresh loads the data from the database.
      Me.Refresh()

      ' Pressing Enter triggers the Save button, which only saves while Save has Edit permission.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      DataBinder.SetControlInitialValues()

      ''Declare the screen as initialized
      IsInitialised = True
    End Sub

    ''' <summary>
    ''' Refreshes the current screen so that it syncs with the MainForm, maintaining the data it currently has on cache
    ''' </summary>
    ''' <remarks>It is used when the MainForm screen is re-activated</remarks>
    Public Overrides Sub Refresh()
      Try
        ' Reloads when the screen is not yet initialised, has unsaved data, or its cached data is
        ' invalid. Otherwise the current values are kept.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          ''If the screen is yet to be created OR it has unsaved data OR its data is corrupted, get data from the database
          _dataBinder.RefreshControls()
        End If
        IsContentShowing = True
        ' NotValueChanged, because this refresh comes from the screen rather than from user input.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.NotValueChanged)
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
        _businessLogic.RefreshState()

        ''Give focus to the corresponding control on the screen
        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If
      Catch ex As Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Unlike the other handlers, only non-validation aborts are reported as a critical screen
        ' error.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Configures the current screen's user interface elements, including all the screen properties (font, width, etc)
    ''' </summary>
    ''' <returns>A LayoutPanel with the fields that will display the content of the current screen</returns>
    ''' <remarks>Note that the LayoutPanel allows a flexible way of controlling how the UI elements and the screen are displayed (width, height) depending on the user screen's resolution</remarks>
    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      If Not InitialControl Is Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Skips controls that are not tab stops by recursing. Returns Nothing once more than limit
    ''' (default 50) steps have been taken, so a screen without tab stops cannot recurse endlessly.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      End If
      Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If Not ctl Is Nothing AndAlso Not ctl.TabStop Then
        Return GetNextControl(ctl, isForward, currentIndex:=currentIndex, limit:=limit)
      Else
        Return ctl
      End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Wrapping means F8 on the last tab stop moves to the first, and F7 on the first moves to
      ' the last.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' For a NonMaskedTextBox, ResetSelection is called after it gains focus.
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If
    End Sub

  End Class

End Namespace
