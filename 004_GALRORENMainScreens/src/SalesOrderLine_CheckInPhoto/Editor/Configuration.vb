' Runs a check-in photo editor dialog. Configuration creates and owns the Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View objects, each built with a reference back to it,
' and then drives the screen through Initialise, ShowScreen and Refresh. Any failure sets the
' abort-and-close flag, which is then reported as a critical screen error. State is an immutable
' set of flags. Controller only routes control events to BusinessLogic handlers, so it must be
' built after both Fields and BusinessLogic exist.
Imports System.Windows.Forms
Imports System.Drawing
Imports RalnoRo.WinForms.Settings.WFSV
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Namespace SalesOrderLine_CheckInPhoto.Editor

Public Class Configuration
   Inherits RalnoRo.WinForms.Base.Configuration

   'Screens
   Private _view As View
   ''' <summary>
   ''' These collaborators are created lazily in Initialise and shared by all screen logic through
   ''' the read-only properties below.
   ''' </summary>
   Private _dataBinder As DataBinder
   Private _businessLogic As BusinessLogic
   Private _controller As Controller
   Private _customMethods As CustomMethods

   Public Property SpawnParameters As SpawnParameters

   ''' <summary>
   ''' Holds the last result from the custom methods; Refresh reads it after PostInitialise to
   ''' decide whether to close the dialog or abort.
   ''' </summary>
   Friend Property CustomMethodResult As ICustomMethodResult
   ''' <summary>
   ''' ShowScreen sets this back to False every time the screen is shown.
   ''' </summary>
   Friend Property IsCloseOnSave As Boolean = False
   Friend Property IsResetOnSave As Boolean = True

   ''' <summary>
   ''' Typed as Object, so calls made through it, such as ActiveControl or GetNextControl, are
   ''' resolved at run time against the dialog form.
   ''' </summary>
   Friend ReadOnly Property [Screen] As Object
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
   Friend Overloads ReadOnly Property Fields As Fields
      Get
         Return _fields
      End Get
   End Property
   ''' <summary>
   ''' True only when the focused control's name is exactly "CancelButton".
   ''' </summary>
   Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
         Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
   End Property
   Friend ReadOnly Property CustomMethods As CustomMethods
      Get
         Return _customMethods
      End Get
   End Property
   ''' <summary>
   ''' The permission check runs before any collaborator is created, so a denied user leaves every
   ''' collaborator unset. The Is Nothing guards make repeat calls reuse existing instances.
   ''' Controller must come after Fields and BusinessLogic because its constructor subscribes to
   ''' both.
   ''' </summary>
   Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      IsInitialised = False
      ClearAbortAndClose()

      ' THIS MUST BE THE SAME FORM SIZE THAT IS IN THE DEFAULTS TABLE
      ' EditorHeight And EditorWidth

      DialogWidth = 1020
      DialogHeight = 516

      ScreenName = "SalesOrderLine_CheckInPhoto.Editor"
      ScreenTitle = "Check In Photo"

      ' INITIAL PERMISSION RULE
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Check In", False) = PermissionType.AccessDenied Then
         AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Check In"), $"You do not have permission to access to this screen", "Initialise")
         Exit Sub
      End If

      Try
         If _fields Is Nothing Then _fields = New Fields(Me)
         If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
         If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
         If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
         If _controller Is Nothing Then _controller = New Controller(Me)
         If _view Is Nothing Then _view = New View(Me)

         _customMethods.Initialise()
      Catch ex As ScreenDataException
         ' ScreenDataException passes its parameter text and user-facing message through, while
         ' other exceptions pass only the exception itself.
         SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         SetAbortAndClose(ex)
      Finally
         ' Runs whether or not an exception occurred, so an abort set by either catch block is
         ' reported as a critical error.
         If IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
         End If
      End Try

   End Sub
   ''' <summary>
   ''' Applies the stored permission type to each text box and its label separately;
   ''' MainCancelButton is not in the list, so its state is left as it is.
   ''' </summary>
   Public Overrides Sub ApplyInitialPermissions()
      With Fields
         .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
         .AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
         .ReturnReasonNameTextBox.ControlPermissions.ApplyPermissionType()
         .ReturnReasonNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .StockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
         .StockCageStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .StockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
         .StockLayerStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .HasCheckInPhotoCheckBox.ControlPermissions.ApplyPermissionType()
         .HasCheckInPhotoCheckBox_Label.ControlPermissions.ApplyPermissionType()
         .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
         .LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
         .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
         .SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .SuggestedStockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
         .SuggestedStockCageStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .CriticalFailureCategoryNameTextBox.ControlPermissions.ApplyPermissionType()
         .CriticalFailureCategoryNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .AssetModelNameTextBox.ControlPermissions.ApplyPermissionType()
         .AssetModelNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .AssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
         .AssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
         .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .ModelGroupNameTextBox.ControlPermissions.ApplyPermissionType()
         .ModelGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .OwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
         .OwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .ServiceContractFullRefTextBox.ControlPermissions.ApplyPermissionType()
         .ServiceContractFullRefTextBox_Label.ControlPermissions.ApplyPermissionType()
         .WorkflowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
         .WorkflowTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
         .AssetStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
         .Main_AddPhotoButton.ControlPermissions.ApplyPermissionType()
         .Main_ClearPhotoButton.ControlPermissions.ApplyPermissionType()
         .Main_ViewPhotoButton.ControlPermissions.ApplyPermissionType()
         .Main_AddStockCageButton.ControlPermissions.ApplyPermissionType()
         .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
   End Sub
   Public Overrides Sub ShowScreen()
      ' Events are suppressed only while the cached item is cleared, so clearing it fires no
      ' handlers; they are re-enabled before Refresh so changes made during refresh raise events
      ' normally.
      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing

      WFSV.IsSuppressEvents = False
      ' IsInitialised is still False here, so Refresh rebinds every control and runs
      ' PostInitialise once before the flag is set below.
      Refresh()

      ' Pressing Enter in the dialog clicks the save button.
      CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl

      DataBinder.SetControlInitialValues()

      IsCloseOnSave = False
      IsInitialised = True
   End Sub
   Public Overrides Sub Refresh()
      Try
         'DO NOT SHOW LOADING SCREEN UNLESS YOU NEED TO SHOW A MESSAGEBOX()
         'CAUSE MESSAGEBOX WILL CREATE CLONE LOADING SCREEN BEHIND THE MESSAGEBOX

         If Not IsInitialised OrElse (_dataBinder.IsDirty) OrElse (Not SCREENDATA.IsValid) Then _dataBinder.RefreshControls()
         IsContentShowing = True

         ' Only the first refresh runs PostInitialise. A validation message is shown and the
         ' dialog is closed; any other message becomes a ScreenDataException, which the catch
         ' below turns into an abort.
         If Not IsInitialised Then
            CustomMethodResult = _customMethods.PostInitialise()
            If CustomMethodResult.HasMessage Then
               If CustomMethodResult.IsValidation Then
                  MessageBoxHelper.ShowOK(CustomMethodResult.Message)
                  ValidateAndClose()
                  Exit Sub
               Else
                  Throw New ScreenDataException(CustomMethodResult)
               End If
            End If
         End If

         ' Permissions and state are refreshed before focus is placed, so the initial control
         ' reflects its enabled state; the traffic light is applied last.
         _businessLogic.Main_RefreshControlPermissions(UserInteractionType.None)
         _businessLogic.RefreshState()

         SelectInitialControl()
         _businessLogic.ApplyTrafficLight()

         If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
         SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         SetAbortAndClose(ex)
      Finally
         ' Aborts caused by validation close quietly; only other aborts are reported as critical
         ' errors.
         If IsAbortAndClose AndAlso IsNotValidation Then
            MainForm.ScreenCriticalError(Me)
         End If
      End Try

   End Sub
   Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
   End Function
   Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
   End Sub
   ''' <summary>
   ''' Uses the configured initial control when one is set, and falls back to the first tab stop
   ''' otherwise.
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
   ''' Walks the tab order recursively, skipping controls whose TabStop is off. currentIndex counts
   ''' the calls: the first call raises it from 0 to 1, and once it would pass the limit (51 with
   ''' the default 50) the method returns Nothing. It also returns Nothing when the form has no next
   ''' control.
   ''' </summary>
   Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
         Return Nothing
      End If

      Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
         Return Me.GetNextControl(currentControl:=ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
      Else
         Return ctl
      End If

   End Function
   Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Wraps around at the ends of the tab order and considers nested child controls, unlike
      ' GetNextControl, which stops when no next control is found.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
   End Sub
   Friend Sub SelectFirstControl()
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True) ' necessary to give Focus() to initial control
      ' When the first control is a NonMaskedTextBox, its selection is reset so that any preset
      ' text is not left highlighted.
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
   End Sub
End Class
End Namespace


Namespace SalesOrderLine_CheckInPhoto.Editor

''' <summary>
''' An immutable snapshot of screen conditions. Values can be set only through the constructor,
''' which calls Me.New() to zero every member and then assigns each auto-property backing field from
''' the argument of the same name.
''' </summary>
Public Structure State
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property AssetStatusID_NotCheckedInPhotoReq As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property HasNoFileRefID As Boolean
	Public ReadOnly Property HasNoSalesOrderLineID As Boolean
	Public ReadOnly Property HasSuggestedStockCageStockLocationID As Boolean
	Public ReadOnly Property IsGasRegulator As Boolean
	Public ReadOnly Property IsGasRegulatorAndNotStockCageStockLocationName_IsInternal As Boolean
	Public Sub New(ByVal Add As Boolean, ByVal AssetStatusID_NotCheckedInPhotoReq As Boolean, ByVal Edit As Boolean, ByVal HasNoFileRefID As Boolean, ByVal HasNoSalesOrderLineID As Boolean, ByVal HasSuggestedStockCageStockLocationID As Boolean, ByVal IsGasRegulator As Boolean, ByVal IsGasRegulatorAndNotStockCageStockLocationName_IsInternal As Boolean)
	Me.New()
	_Add = Add
	_AssetStatusID_NotCheckedInPhotoReq = AssetStatusID_NotCheckedInPhotoReq
	_Edit = Edit
	_HasNoFileRefID = HasNoFileRefID
	_HasNoSalesOrderLineID = HasNoSalesOrderLineID
	_HasSuggestedStockCageStockLocationID = HasSuggestedStockCageStockLocationID
	_IsGasRegulator = IsGasRegulator
	_IsGasRegulatorAndNotStockCageStockLocationName_IsInternal = IsGasRegulatorAndNotStockCageStockLocationName_IsInternal
	End Sub
End Structure
End Namespace

Namespace SalesOrderLine_CheckInPhoto.Editor

''' <summary>
''' The constructor only subscribes handlers and keeps no reference to the configuration. Every
''' handler lives in BusinessLogic, so behaviour changes belong there. Only the serial number and
''' stock cage boxes also react to Validated; the other text boxes react only to TextChanged.
''' </summary>
Public Class Controller
   Public Sub New(ByVal config As Configuration)
      With config
         ' Main
         AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
         AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
         AddHandler .Fields.Main_AddPhotoButton.Click, AddressOf .BusinessLogic.Main_AddPhotoButton_Click
         AddHandler .Fields.Main_ClearPhotoButton.Click, AddressOf .BusinessLogic.Main_ClearPhotoButton_Click
         AddHandler .Fields.Main_ViewPhotoButton.Click, AddressOf .BusinessLogic.Main_ViewPhotoButton_Click
         AddHandler .Fields.Main_AddStockCageButton.Click, AddressOf .BusinessLogic.Main_AddStockCageButton_Click
         AddHandler .Fields.AssetSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoTextBox_TextChanged
         AddHandler .Fields.AssetSerialNoTextBox.Validated, AddressOf .BusinessLogic.AssetSerialNoTextBox_Validated
         AddHandler .Fields.StockCageStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameTextBox_TextChanged
         AddHandler .Fields.StockCageStockLocationNameTextBox.Validated, AddressOf .BusinessLogic.StockCageStockLocationNameTextBox_Validated
         AddHandler .Fields.StockLayerStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockLayerStockLocationNameTextBox_TextChanged
         AddHandler .Fields.LayerCountTextBox.TextChanged, AddressOf .BusinessLogic.LayerCountTextBox_TextChanged
         AddHandler .Fields.SuggestedParentStockLocationFullNameTextBox.TextChanged, AddressOf .BusinessLogic.SuggestedParentStockLocationFullNameTextBox_TextChanged
      End With
   End Sub
End Class
End Namespace
