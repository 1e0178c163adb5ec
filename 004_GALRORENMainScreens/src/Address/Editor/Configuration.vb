' Sets up and runs the address editor dialog. Initialise checks the "Clients" permission, sets the
' size and titles, and builds the Fields, DataBinder, BusinessLogic, Controller and View helpers,
' each handed this configuration. ShowScreen clears the cached screen data and calls Refresh.
' Refresh reloads the controls through the DataBinder when needed and then has BusinessLogic
' recompute permissions and state. Exceptions in Initialise and Refresh are routed to
' SetAbortAndClose and reported through MainForm.ScreenCriticalError.
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Namespace Address.Editor

  Public Class Configuration

    Inherits RalnoRo.WinForms.Base.Configuration


#Region "Private Instance Variables"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller


#End Region

    Public Sub New()
      ' By default a successful save closes the dialog rather than resetting its fields.
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

    Public Overrides Sub Initialise(ByVal parameters As ISpawnParameters)
      Me.SpawnParameters = CType(parameters, SpawnParameters)
      ' Cleared so that the next Refresh counts as a first load, and the DataBinder blanks the
      ' fields and takes AddressID from SpawnParameters.
      Me.IsInitialised = False

      Me.ClearAbortAndClose()

      Me.DialogWidth = 470
      Me.DialogHeight = 371
      Me.ScreenName = "Address.Editor"
      Me.ScreenTitle = "Address"

      ' A denied "Clients" permission returns before the Try, so on a first call none of the
      ' helpers below are created.
      Dim accessType = WFSV.CurrentUser.SecurityContext.GetPermissionType("Clients")
      If accessType = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Clients"), "You do not have permission to access to this screen")
        Exit Sub
      End If


      Try

        ' Order matters: the Controller constructor attaches handlers through config.Fields and
        ' config.BusinessLogic, so both must exist first. The Nothing checks keep existing
        ' helpers, and their attached handlers, when Initialise runs again.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

      Catch sdEx As ScreenDataException
        SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Runs whether or not an exception occurred, so an abort flag set by either Catch above
        ' always reaches the critical error report.
        If Me.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Each text box and its label get their permission type applied once at start, as do the
    ''' postcode map, Save and Delete buttons; Cancel is not included.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      Dim f = Me.Fields
      f.Address1TextBox.ControlPermissions.ApplyPermissionType()
      f.Address1TextBox_Label.ControlPermissions.ApplyPermissionType()
      f.Address2TextBox.ControlPermissions.ApplyPermissionType()
      f.Address2TextBox_Label.ControlPermissions.ApplyPermissionType()
      f.Address3TextBox.ControlPermissions.ApplyPermissionType()
      f.Address3TextBox_Label.ControlPermissions.ApplyPermissionType()
      f.CountyTextBox.ControlPermissions.ApplyPermissionType()
      f.CountyTextBox_Label.ControlPermissions.ApplyPermissionType()
      f.PostCodeTextBox.ControlPermissions.ApplyPermissionType()
      f.PostCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
      f.TownTextBox.ControlPermissions.ApplyPermissionType()
      f.TownTextBox_Label.ControlPermissions.ApplyPermissionType()
      f.Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()

      f.MainSaveButton.ControlPermissions.ApplyPermissionType()
      f.MainDeleteButton.ControlPermissions.ApplyPermissionType()
    End Sub

    Public Overrides Sub ShowScreen()

      ' Events are off only around the cache reset; Refresh turns them off again itself while it
      ' fills the controls.
      WFSV.IsSuppressEvents = True
      ' The screen data object is cleared here so that the data binder is forced to reload;
      ' for this screen it must be set to Nothing prior to calling Refresh().
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False
      Me.Refresh()
      ' Pressing Enter triggers Save. DialogForm must be a Form or DirectCast throws.
      DirectCast(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
      ' Only the caption changes; the button still runs BusinessLogic.DeleteButton_Click as wired
      ' by the Controller.
      Me.Fields.MainDeleteButton.Caption = "Clear"
      Me.DataBinder.SetControlInitialValues()
      ' Set last, so the Refresh call above still takes the first-load path.
      Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Reloads on first show, when IsDirty is set, or when the screen data is no longer valid.
        ' For example, if the screen is initialised, IsDirty is False and SCREENDATA is valid, the
        ' controls keep their values and only permissions and state are recomputed.
        If Not (Me.IsInitialised) OrElse Me._dataBinder.IsDirty Then
          _dataBinder.RefreshControls()
        ElseIf Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If
        Me.IsContentShowing = True
        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Load)
        _businessLogic.RefreshState()
        SelectInitialControl()
        If APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

      Catch sdEx As ScreenDataException
        SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Unlike Initialise, the critical error is raised here only for a non-validation abort.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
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
    ''' Falls back to the first tab-stop control when no InitialControl is set.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Not Me.InitialControl Is Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Skips controls whose TabStop is False. Every step searches in the requested direction. The
    ''' counter ends the search: with the default limit of 50, the 51st call returns Nothing instead
    ''' of recursing forever.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      ' Screen has no declared type, so this call is resolved late-bound on DialogForm at run
      ' time.
      Dim nextControl As Control = Me.Screen.GetNextControl(currentControl, isForward)

      ' Nothing means the form found no further control, and it is returned as is.
      If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
        Return Me.GetNextControl(nextControl, isForward, currentIndex, limit)
      End If

      Return nextControl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
      ' Only tab-stop controls are considered, nested controls are included, and the search wraps
      ' around the end.
      Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself picks its first tab-stop control; a NonMaskedTextBox then
      ' gets its selection reset.
      Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
      If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        DirectCast(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

    Public Property SpawnParameters As SpawnParameters
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Matches by name, so any active control named "CancelButton" counts.
        Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

    ''' <summary>
    ''' Declared without a type, so it is typed Object and callers use it late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen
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
  End Class
End Namespace
