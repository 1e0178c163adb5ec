' Sets up and coordinates the foreign-asset import dialog. Initialise checks the user's permission
' for Foreign Asset Handling and then builds the screen's components, with Controller created
' after the BusinessLogic it wires to. ShowScreen clears cached data, refreshes, and only then
' marks the screen initialised. Because IsInitialised is still False during that first Refresh,
' the controls load and the buttons get their runtime permissions. Later refreshes reload the
' controls only when the data is dirty or invalid. Keyboard handling is passed to BusinessLogic,
' and focus movement helpers work against the dialog form.
Imports RalnoRo.WinForms.Settings
Imports Security = RalnoRo.WinForms.Security

Namespace ExcelImport_ForeignAssetAction.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#Region " Start Parameters "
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

#Region " End Parameters "
    Private _CustomMethodResult As Common.Structures.ICustomMethodResult
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(value As Common.Structures.ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property
#End Region

    ''' <summary>
    ''' By default a successful import closes the dialog instead of reloading or resetting it; see
    ''' BusinessLogic.MainSaveButton_Click.
    ''' </summary>
    Public Sub New()
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub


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

#Region " Configuration Override Methods "
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = spawnParameters

      ' Nothing makes IsInitialised False, and ClearAbortAndClose drops any earlier abort flag, so
      ' this start behaves like a first load.
      IsInitialised = Nothing
      ClearAbortAndClose()
      DialogWidth = 420
      DialogHeight = 226
      ScreenName = "ExcelImport_ForeignAssetAction.Editor"
      ScreenTitle = "Import Foreign Assets Action File"

      'SET SECURITY
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Foreign Asset Handling") = Security.PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Foreign Asset Handling"), "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try

        ' Each component is created only if missing, so calling Initialise again reuses the
        ' existing instances.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        _customMethods.Initialise()

      Catch sde As Common.Structures.ScreenDataException
        SetAbortAndClose(sde)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()

      ' Clear the cache so Refresh reloads the data, since SCREENDATA.IsValid is checked there.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False

      Refresh()
      ' As the form's AcceptButton, Save (captioned "Select File") is clicked when Enter is
      ' pressed.
      CType(DialogForm, System.Windows.Forms.Form).AcceptButton = Fields.MainSaveButton.ButtonControl

      Fields.MainSaveButton.Caption = "Select File"
      Fields.MainCancelButton.Caption = "Close"

      DataBinder.SetControlInitialValues()

      ' Set initialised flag after binding controls so binding changes are not logged
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
      Try

        ' Controls are reloaded on the first load, when IsDirty is set, or when the cached screen
        ' data is no longer valid.
        If IsInitialised = False OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          DataBinder.RefreshControls()
        End If

        IsContentShowing = True

        If IsInitialised = False Then
          BusinessLogic.PostInitialise_Action()
        End If

        BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle
        BusinessLogic.RefreshState()
        SelectInitialControl()

        If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

      Catch sde As Common.Structures.ScreenDataException
        SetAbortAndClose(sde)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' A critical error is reported only when the abort flag is set and IsNotValidation holds.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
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

#End Region

    ''' <summary>
    ''' Typed Object, so the GetNextControl, SelectNextControl and ActiveControl calls on it are
    ''' resolved at run time against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return MyBase.DialogForm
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
    ''' Steps past controls whose TabStop is False by calling itself, counting each step. Starting
    ''' from 0, the first call makes currentIndex 1; with the default limit of 50, the 51st call
    ''' returns Nothing rather than searching further.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex = currentIndex + 1
      If (currentIndex > limit) Then
        Return Nothing
      End If
      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If (nextControl IsNot Nothing AndAlso nextControl.TabStop = False) Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      End If
      Return nextControl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub
    Friend Sub SelectFirstControl()

      ' Starting from the form itself and allowing wrap makes this pick the first tab-stop
      ' control, including controls nested in containers.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If

    End Sub
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' True only when the focused control's Name is exactly "CancelButton".
        If Screen.ActiveControl.Name = "CancelButton" Then Return True Else Return False
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

  End Class
End Namespace
