' Configures and drives a dialog for adding a consignment sales order, on top of a base screen
' configuration. Initialise checks the user's permission and then builds the Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View objects, each given this
' configuration so they can reach one another through its properties. ShowScreen clears the cached
' combo box items and runs Refresh, which rebinds controls and lets BusinessLogic recompute
' permissions and state; only then is the screen marked initialised. Failures in Initialise and
' Refresh are recorded through SetAbortAndClose and reported to MainForm as a critical screen
' error. The remaining members pass keys on, build the view and move focus between the dialog's
' controls.
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Structures.ScreenData

Namespace SalesOrder.Editor
''' <summary>
''' Read-only set of flags for the editor's mode and the kind of sales order; every value is fixed
''' by the constructor.
''' </summary>
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean

  Public ReadOnly Property IsNotInvoiceGroup As Boolean
  Public ReadOnly Property SalesOrderTypeID_IsNotRepatriationTransfer As Boolean
  Public ReadOnly Property SalesOrderTypeID_IsTransfer As Boolean


  ''' <summary>
  ''' Assigns the backing fields directly, because read-only auto properties can only be set inside
  ''' a constructor.
  ''' </summary>
  Public Sub New(Add As Boolean, Edit As Boolean, IsNotInvoiceGroup As Boolean, SalesOrderTypeID_IsNotRepatriationTransfer As Boolean, SalesOrderTypeID_IsTransfer As Boolean)
    _Add = Add
    _Edit = Edit

    _IsNotInvoiceGroup = IsNotInvoiceGroup
    _SalesOrderTypeID_IsNotRepatriationTransfer = SalesOrderTypeID_IsNotRepatriationTransfer
    _SalesOrderTypeID_IsTransfer = SalesOrderTypeID_IsTransfer
  End Sub
End Structure
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods
  Private _SpawnParameters As SpawnParameters

  ''' <summary>
  ''' Initialise assigns an ISpawnParameters value here, so it is narrowed to SpawnParameters at run
  ''' time.
  ''' </summary>
  Public Property SpawnParameters As SpawnParameters
    Set(value As SpawnParameters)
      _SpawnParameters = value
    End Set
    Get
      Return _SpawnParameters
    End Get
  End Property

  Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
  Friend Property IsCloseOnSave As Boolean
  Friend Property IsResetOnSave As Boolean

  ''' <summary>
  ''' Sets the save flags to their starting values: close on save is on and reset on save is off.
  ''' </summary>
  Public Sub New()
    IsCloseOnSave = True
    IsResetOnSave = False
  End Sub

  ''' <summary>
  ''' Typed as Object, so the ActiveControl, GetNextControl and SelectNextControl calls below are
  ''' resolved at run time against the dialog form.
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

  Friend ReadOnly Property Fields As Editor.Fields
    Get
      Return _fields
    End Get
  End Property

  ''' <summary>
  ''' Compares the focused control's Name with "CancelButton"; the control's type plays no part.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#Region " Initialise "
  Public Overrides Sub Initialise(spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    Me.SpawnParameters = spawnParams

    ' Cleared first so that Refresh treats the screen as not yet initialised until ShowScreen
    ' finishes.
    IsInitialised = False
    ClearAbortAndClose()
    DialogWidth = 520
    DialogHeight = 487
    ScreenName = "SalesOrder.Editor"
    ScreenTitle = "Add Consignment Order"


    'We need to check if the security group is denied access
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Order Add", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      ' Returns before any helper object is created, so a denied user gets no fields and no event
      ' handlers.
      AccessDenied($"User has Access Denied permission for {"Consignment Order Add"} Security Group", "You do not have permission to access to this screen", "Initialise")
      Exit Sub
    End If

    Try
      ' Fields is created first and Controller after BusinessLogic because the Controller
      ' constructor reads config.Fields and config.BusinessLogic to attach its handlers. Each
      ' object is created only when missing, so a repeated Initialise reuses them and handlers are
      ' not attached a second time.
      If _fields Is Nothing Then _fields = New Editor.Fields(Me)

      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      ' Called only after all six helper objects exist.
      _customMethods.Initialise()

    Catch scrEx As ScreenDataException
      ' A ScreenDataException passes on its parameter text and its message for the user; any other
      ' exception is recorded with only the exception itself.
      SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      ' Escalates to MainForm whenever either catch block has set the abort flag during this run.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub
#End Region

#Region " ApplyInitialPermissions "
  Public Overrides Sub ApplyInitialPermissions()
    ' Each input control and its label apply their own permission type; the save button is
    ' included, the cancel button is not.
    With Fields
      .ConsignmentClientIDComboBox.ControlPermissions.ApplyPermissionType()
      .ConsignmentClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ExpectedPalletCountTextBox.ControlPermissions.ApplyPermissionType()
      .ExpectedPalletCountTextBox_Label.ControlPermissions.ApplyPermissionType()
      .IsChargeableCheckBox.ControlPermissions.ApplyPermissionType()
      .IsChargeableCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
      .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .OriginatorClientIDComboBox.ControlPermissions.ApplyPermissionType()
      .OriginatorClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .RepatriatedFromClientIDComboBox.ControlPermissions.ApplyPermissionType()
      .RepatriatedFromClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .SalesOrderTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .SalesOrderTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

      .ClientInvoiceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceGroupTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .CollectionAddressIDComboBox.ControlPermissions.ApplyPermissionType()
      .CollectionAddressIDComboBox_Label.ControlPermissions.ApplyPermissionType()

      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
#End Region

#Region " ShowScreen "
  Public Overrides Sub ShowScreen()
    ' Events stay suppressed while the cached combo items are cleared, and are enabled again
    ' before Refresh so that later changes raise events.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing

    SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM = Nothing

    SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
    SCREENDATA.OriginatorClientIDComboBox_CACHEITEM = Nothing
    SCREENDATA.RepatriatedFromClientIDComboBox_CACHEITEM = Nothing
    SCREENDATA.SalesOrderTypeIDComboBox_CACHEITEM = Nothing

    SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.CollectionAddressIDComboBox_CACHEITEM = Nothing

    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False at this point, so this Refresh always rebuilds the controls on
    ' first show.
    Refresh()

    ' Pressing Enter in the dialog activates the save button.
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

    ' Initial values are set after Refresh has bound the controls, and IsInitialised is raised
    ' only once that is done.
    _dataBinder.SetControlInitialValues()

    IsInitialised = True
  End Sub
#End Region

#Region " Refresh "
  Public Overrides Sub Refresh()
    Try
      ' Controls are rebuilt only before initialisation, when the binder holds unsaved changes, or
      ' when SCREENDATA is not valid. For example, an initialised, unchanged and valid screen goes
      ' straight on to permissions and state.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
        _dataBinder.RefreshControls()
      End If
      IsContentShowing = True
      ' Permissions are recomputed before state, and focus moves only after both are done.
      _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
      _businessLogic.RefreshState()

      SelectInitialControl()

      ' APSV.IsRefreshMenuCount decides whether the main form's menu items are refreshed as well.
      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch scrEx As ScreenDataException
      SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(ex)

    Finally
      ' Unlike Initialise, a recorded abort is escalated only when IsNotValidation is also true.
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub
#End Region

#Region " GetScreenView "
  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function
#End Region

#Region " KeyDown "
  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub
#End Region

#Region " SelectInitialControl "
  Public Overrides Sub SelectInitialControl()
    ' A preset InitialControl receives both focus and selection; without one, the first tab-stop
    ' control on the form is chosen.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

  ''' <summary>
  ''' Returns the next control in tab order that has TabStop set, recursing past controls without
  ''' it. currentIndex counts the calls: the first call raises it to 1, and once it passes limit (50
  ''' by default) the search gives up and returns Nothing. Nothing is also returned when the form
  ''' reports no further control.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then Return Nothing
    Dim ctl = Screen.GetNextControl(currentControl, isForward)
    If ctl IsNot Nothing AndAlso Not ctl.TabStop Then Return GetNextControl(ctl, isForward, currentIndex, limit)
    Return ctl
  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' Moves by tab-stop controls only, includes nested containers and wraps around after the last
    ' control.
    Screen.SelectNextControl(currentControl, isForward, True, True, True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself puts focus on the form's first tab-stop control.
    Screen.SelectNextControl(Screen, True, True, True, True)

    ' When that first control is a NonMaskedTextBox, its text selection is reset after it gains
    ' focus.
    If TypeOf (Screen.ActiveControl) Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
  End Sub

#End Region
End Class
End Namespace
