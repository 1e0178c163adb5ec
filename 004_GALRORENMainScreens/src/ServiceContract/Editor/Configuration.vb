' Sets up the service contract editor screen on top of the base configuration. Initialise checks
' the user's permission and builds the helper objects, passing each one this configuration so they
' can reach one another through its properties. ShowScreen clears the cached data and calls
' Refresh. It then makes the save button the dialog's accept button and only afterwards marks the
' screen initialised, so the first Refresh loads the controls with their first-load defaults.
' Failures in either path go through SetAbortAndClose and, when that flag is set, through
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Structures

Namespace ServiceContract.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Kept from Initialise. For a new contract, the data binder reads AssetTypeID, ClientID and
    ''' ServiceTypeID from it to preselect the combos.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Holds the result of the last custom method that ran, such as the service type change handler
    ''' the data binder calls by hand.
    ''' </summary>
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed as Object, so every member used through it (ActiveControl, GetNextControl,
    ''' SelectNextControl) is resolved late, at run time.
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
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' Matches on the focused control's name only.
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

#Region "Configuration Methods"

    ''' <summary>
    ''' When permission is Access Denied, this returns before the Try block, so the
    ''' ScreenCriticalError call in Finally is not reached in that case.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      IsInitialised = False
      ClearAbortAndClose()
      DialogWidth = 470
      DialogHeight = 313

      ScreenName = "ServiceContract.Editor"
      ScreenTitle = "Add Service Contract"

      If Settings.CurrentUser.SecurityContext.GetPermissionType("Service Contracts", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied($"User has Access Denied permission for {"Service Contracts"} Security Group", "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try

        ' Each helper is created only when missing, so calling Initialise again keeps the existing
        ' instances and any state they hold.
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

        ' Called last, once all six helpers exist.
        _customMethods.Initialise()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Runs on both success and failure, but the main form is told only when abort was flagged
        ' after ClearAbortAndClose at the start.
        If IsAbortAndClose Then

          My.Forms.MainForm.ScreenCriticalError(Me)

        End If



      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .AssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .AssetTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
        .ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ServiceContractNameTextBox.ControlPermissions.ApplyPermissionType()
        .ServiceContractNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ServiceTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .ServiceTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()

      ' The record and the three lookup cache items are cleared with events suppressed before
      ' Refresh, and RefreshControls fills the lookup items again.
      Settings.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing
      SCREENDATA.AssetTypeIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ServiceTypeIDComboBox_CACHEITEM = Nothing

      Settings.IsSuppressEvents = False

      Refresh()

      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      DataBinder.SetControlInitialValues()

      ' Set only after Refresh, so that first Refresh sees IsInitialised False and RefreshControls
      ' applies its new-record defaults.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Controls are reloaded on first show, when IsDirty is set, or when SCREENDATA reports
        ' itself invalid; otherwise the values on screen are left as they are.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

        _businessLogic.RefreshState()

        SelectInitialControl()

        If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Validation failures stay away from the critical error handler; only other abort cases
        ' reach it.
        If IsAbortAndClose AndAlso IsNotValidation Then

          My.Forms.MainForm.ScreenCriticalError(Me)

        End If

      End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.[Select]()
      Else
        SelectFirstControl()
      End If

    End Sub

    ''' <summary>
    ''' Finds the next control in tab order, skipping any control whose TabStop is False by
    ''' recursing from it. currentIndex counts the calls and is raised before the check, so with the
    ''' default limit of 50 the 51st call returns Nothing, which stops a form with no tab stops from
    ''' looping forever. Nothing is also returned when there is no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      Dim found As Control
      currentIndex += 1

      If (currentIndex > limit) Then
        Return Nothing
      End If

      found = Screen.GetNextControl(currentControl, isForward)

      If found IsNot Nothing AndAlso Not found.TabStop Then
        found = GetNextControl(found, isForward, currentIndex, limit)
      End If

      Return found
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    ''' <summary>
    ''' Starting from the form itself selects the first tab-stop control, searching nested
    ''' containers and wrapping around; if that control is a NonMaskedTextBox, its selection is then
    ''' reset.
    ''' </summary>
    Friend Sub SelectFirstControl()
      Screen.SelectNextControl(Screen, True, True, True, True)

      If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then

        DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

      End If

    End Sub

#End Region

  End Class

End Namespace
