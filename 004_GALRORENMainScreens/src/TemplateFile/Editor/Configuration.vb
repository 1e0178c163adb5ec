' Holds the template-file editor screen's settings and owns its parts. Initialise sets size and
' titles, checks the user's System group permission, and then creates the fields, custom methods,
' data binder, business logic, controller and view, each given this configuration. The creation
' order matters because the Controller's constructor reads Fields and BusinessLogic to attach
' handlers. ShowScreen clears cached screen data, runs Refresh, makes Save the Enter-key button,
' records initial values and only then marks the screen initialised. Refresh reloads controls when
' needed and reapplies permissions, state and focus.
Namespace TemplateFile.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Assigned in Initialise and updated by MainSaveButton_Click with the saved TemplateFileID.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Last result returned by a custom method, written by
    ''' BusinessLogic.Main_SelectFileButton_Click.
    ''' </summary>
    Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

    Public Sub New()
      MyBase.New()
    End Sub

    ' CUSTOMISATION START 
    Friend Property IsCloseOnSave As Boolean = True
    ''' <summary>
    ''' Read by MainSaveButton_Click after a successful save. When True, the screen is reinitialised
    ''' and refreshed; when False and IsCloseOnSave is also False, the saved ID is carried into
    ''' SpawnParameters before refreshing.
    ''' </summary>
    Friend Property IsResetOnSave As Boolean = False

    ' CUSTOMISATION END

    Public Overrides Sub Initialise(ByVal spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      ' Clears the initialised and abort flags first, so a reused configuration starts again from
      ' Refresh's full reload path.
      Me.SpawnParameters = spawnParams
      IsInitialised = False
      ClearAbortAndClose()

      DialogWidth = 620
      DialogHeight = 284

      Me.ScreenName = "TemplateFile.Editor"
      Me.ScreenTitle = "Template File"
      ' A Disable permission on the System security group denies access and exits before any parts
      ' are created.
      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("System", False) = RalnoRo.WinForms.Security.PermissionType.Disable Then
        Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "System"), "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try
        ' Each part is created only when missing, so a repeat Initialise reuses them. Controller
        ' comes after Fields and BusinessLogic because its constructor attaches handlers to them.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        Me.CustomMethods.Initialise()

      Catch ex As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Returns the dialog form typed as Object, so members such as ActiveControl and
    ''' SelectNextControl are reached through late binding.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
      Get
        Return DialogForm
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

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

    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .FileNameTextBox.ControlPermissions.ApplyPermissionType()
        .FileNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TemplateDescTextBox.ControlPermissions.ApplyPermissionType()
        .TemplateDescTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TemplateNameTextBox.ControlPermissions.ApplyPermissionType()
        .TemplateNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .Main_SelectFileButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With

    End Sub

    Public Overrides Sub ShowScreen()
      ' The suppress-events flag is on only while SCREENDATA.CacheItem is cleared and is off again
      ' before Refresh runs.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
      ' IsInitialised is still False from Initialise at this point, so this Refresh always reloads
      ' the controls; it becomes True only after the initial values are recorded.
      Me.Refresh()
      'sets the Default Button i.e. which button is automatically pressed when the ENTER key is pressed
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      DataBinder.SetControlInitialValues()
      IsInitialised = True
    End Sub

    ''' <summary>
    ''' Controls are reloaded when the screen is not initialised, the binder is dirty, or SCREENDATA
    ''' reports invalid; otherwise the current values stay. Permissions are computed before
    ''' RefreshState reapplies them, and focus is chosen last.
    ''' </summary>
    Public Overrides Sub Refresh() ' This proc is called on every screen show
      Try

        If Not Me.IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          DataBinder.RefreshControls()
        End If
        IsContentShowing = True
        BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Focus)
        BusinessLogic.RefreshState()
        SelectInitialControl()

        ' Add Extra customisations here 
        If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' A critical error is raised only when the abort flag is set and IsNotValidation holds,
        ' whereas the BusinessLogic handlers check the abort flag alone.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      BusinessLogic.KeyDown(key)
    End Sub

    ' CUSTOMISATION START
    Public Overrides Sub SelectInitialControl()
      ' Prefers InitialControl when one is set, giving it both focus and selection; otherwise it
      ' falls back to the first tab stop.
      If Not InitialControl Is Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        Me.SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Steps from currentControl in the given direction and recurses past controls whose TabStop is
    ''' False. It returns Nothing when the form has no next control or the step count passes limit.
    ''' Example: with limit 50, the call that raises currentIndex to 51 returns Nothing, so at most
    ''' 50 steps are taken.
    ''' </summary>
    Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean _
                               , Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing
      Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      End If
      Return nextControl
    End Function

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
      ' Wraps around and considers nested tab-stop controls only, so F7 and F8 cycle through the
      ' whole form.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects its first tab-stop control.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

    ' CUSTOMISATION END

  End Class
End Namespace
