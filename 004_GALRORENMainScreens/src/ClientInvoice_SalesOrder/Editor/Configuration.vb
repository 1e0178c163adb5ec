' Sets up and drives the client invoice sales-order editor dialog, owning the collaborators that
' the other screen classes reach through it. Initialise checks the user's access to the client
' invoice security group and creates the fields, custom methods, data binder, business logic,
' controller and view once each. ShowScreen then loads the controls, makes Enter trigger Save and
' marks the screen initialised. Refresh reloads controls when the screen is new or dirty and
' recomputes button permissions, while small wrappers over the dialog form handle focus movement
' for the key handler.
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers

Namespace ClientInvoice_SalesOrder.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods
  Private _SpawnParameters As SpawnParameters
  Private _CustomMethodResult As ICustomMethodResult
  Friend Property CustomMethodResult() As GALROREN.Common.Structures.ICustomMethodResult
    Get
      Return _CustomMethodResult
    End Get
    Set(ByVal value As GALROREN.Common.Structures.ICustomMethodResult)
      _CustomMethodResult = value
    End Set
  End Property

  ''' <summary>
  ''' Shadows the base property so that callers get the editor's own spawn parameter type;
  ''' Initialise sets it from the interface-typed argument.
  ''' </summary>
  Public Shadows Property SpawnParameters() As GALROREN.Main.Screens.ClientInvoice_SalesOrder.Editor.SpawnParameters 'Shadows
    Get
      Return _SpawnParameters
    End Get
    Set(ByVal value As GALROREN.Main.Screens.ClientInvoice_SalesOrder.Editor.SpawnParameters)
      _SpawnParameters = value
    End Set
  End Property

  Private _IsCloseOnSave As Boolean
  Friend Property IsCloseOnSave() As Boolean
    Get
      Return _IsCloseOnSave
    End Get
    Set(ByVal value As Boolean)
      _IsCloseOnSave = value
    End Set
  End Property

  Private _IsResetOnSave As Boolean
  Friend Property IsResetOnSave() As Boolean
    Get
      Return _IsResetOnSave
    End Get
    Set(ByVal value As Boolean)
      _IsResetOnSave = value
    End Set
  End Property

  ''' <summary>
  ''' Typed as Object, so members used through it, such as ActiveControl and GetNextControl, are
  ''' resolved at run time.
  ''' </summary>
  Friend ReadOnly Property Screen() As Object
    Get
      Return DialogForm
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic() As GALROREN.Main.Screens.ClientInvoice_SalesOrder.Editor.BusinessLogic
    Get
      Return _businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder() As DataBinder
    Get
      Return _dataBinder
    End Get
  End Property

  ''' <summary>
  ''' Casts the base field store, which Initialise creates, to this screen's Fields type.
  ''' </summary>
  Friend Shadows ReadOnly Property Fields() As Fields 'Shadows response to BC29 warning
    Get
      Return CType(_fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods() As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

  Public Sub New()
    MyBase.New()
    ' By default a successful save closes the dialog with OK rather than reloading it.
    IsCloseOnSave = True
    IsResetOnSave = False
  End Sub

  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

    ' Each call starts uninitialised, so client combo changes made during loading do not clear the
    ' sales order until ShowScreen sets the flag again.
    IsInitialised = False 'Comment this out to continue even if we get repeated calls to this method

    ClearAbortAndClose()
    DialogWidth = 420
    DialogHeight = 255

    ScreenName = "ClientInvoice_SalesOrder.Editor"
    ScreenTitle = "Add Consignment Order Invoice(s)"

    ' A user denied access to the client invoice group is stopped before any collaborator is
    ' created.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices") = PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"), "You do not have permission to access to this screen")
      Exit Sub
    End If

    Try
      ' Collaborators are created once and reused on later calls. Controller must come after
      ' Fields and BusinessLogic because its constructor attaches handlers from both, and every
      ' collaborator receives this configuration to reach the others.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      _customMethods.Initialise()

     Catch abortEx As GALROREN.Common.Structures.ScreenDataException
      SetAbortAndClose(abortEx, abortEx.Message, abortEx.ParameterText, abortEx.UserErrorMessage, Nothing)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .ConsignmentClientIDComboBox.ControlPermissions.ApplyPermissionType()
      .ConsignmentClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .SalesOrderIDSelector.ControlPermissions.ApplyPermissionType()
      .SalesOrderIDSelector_Label.ControlPermissions.ApplyPermissionType()
      .SalesOrderIDSelector_Button.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
     End With
  End Sub

  Public Overrides Sub ShowScreen()
    WFSV.IsSuppressEvents = True
    ' The cached combo item is cleared with events suppressed so that no change handler fires
    ' during the reset.
    SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM = Nothing
    WFSV.IsSuppressEvents = False
    Refresh()
    ' Enter on the dialog now clicks Save, whose handler still checks Save's permission first.
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    DataBinder.SetControlInitialValues()
    ' Set last, after the initial values are in place, so that only later client changes clear the
    ' sales order.
    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()

    Try
      ' Controls are reloaded from the data binder on a first load, after a save has cleared
      ' IsInitialised, or when there are unsaved changes; otherwise the current values are kept.
      If Not IsInitialised OrElse _dataBinder.IsDirty Then _dataBinder.RefreshControls()
      IsContentShowing = True

       _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Retrieve)

      SelectInitialControl()

      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

     Catch abortEx As GALROREN.Common.Structures.ScreenDataException
      SetAbortAndClose(abortEx, abortEx.Message, abortEx.ParameterText, abortEx.UserErrorMessage, Nothing)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      ' Unlike the other handlers, this one shows the critical error screen only when
      ' IsNotValidation is also true.
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)

    End Try

  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

  'Wrapper functions to extend Device Functionality
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Int32 = 0, Optional limit As Int32 = 50) As Control
    ' Each recursive step counts one lookup and skips controls without TabStop; with the default
    ' limit, a run of 50 non-tab-stop controls makes the 51st call return Nothing instead of
    ' recursing further.
    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
    If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
      Return GetNextControl(nextControl, isForward, currentIndex, limit)
    End If
    Return nextControl
  End Function

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Moves to the next tab-stop control, looking into nested containers and wrapping around
        ' past the last control.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab-stop control, and a NonMaskedTextBox
    ' that lands there also has its selection reset.
    Screen.SelectNextControl(Screen, True, True, True, True)
        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
  End Sub

End Class
End Namespace
