' Configures the API test screen by creating its fields, custom methods, data binder, business
' logic, controller and view, each handed this object, and by driving the screen's lifecycle.
' Initialise must run first: it checks the user's permission on the System group, builds any
' missing collaborators, then initialises the custom methods, the default tab and the view.
' ShowScreen calls Refresh, sets the controls' initial values and only then marks the screen as
' initialised. As a result, the first Refresh is the one that binds controls and runs
' PostInitialise. Failures go through SetAbortAndClose and are reported as critical screen errors,
' and the class also provides helpers for moving between tabs and focusable controls.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ConveyorTestHarness.Details
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' These collaborators are built lazily in Initialise, and the same instances are reused if
    ''' Initialise runs again.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Property SpawnParameters As SpawnParameters


    ''' <summary>
    ''' Holds the latest custom-method outcome, written both by the business-logic handlers and by
    ''' the first Refresh.
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult

    Friend ReadOnly Property Screen As Object
        Get
            ' Looks up the content panel each time it is read. It is typed as Object, so
            ' ActiveControl, GetNextControl and SelectNextControl are resolved late-bound at run
            ' time.
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the control that has focus is named exactly "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property


    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property


    Public Overrides Sub Initialise(parameters As ISpawnParameters)
        ' The parameters are stored before the permission check, so they are kept even when access
        ' is denied.
        Me.SpawnParameters = parameters

        'Set Initialising flag to prevent SetValue from setting screen Dirty
        IsInitialised = False
        ' Clears any abort left over from an earlier run, so that a re-initialised screen is not
        ' reported as failed by the Finally block.
        ClearAbortAndClose()
        ScreenName = "ConveyorTestHarness.Details"
        ScreenTitle = "API Testing"
        ' Users with no access leave before any collaborator is built, so Fields and the view stay
        ' unset for them.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("System", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            Call AccessDenied($"User has Access Denied permission for {"System"} Security Group", "You do not have permission to access to this screen")
            Exit Sub
        End If
        Try
            ' The Nothing checks make Initialise repeatable: a second call keeps the existing
            ' objects, and with them any state they already hold.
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
            ' The custom methods are initialised before the default tab is selected and the view
            ' is built.
            _customMethods.Initialise()
            Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()
            ' On success this exits, but the Finally block still runs; it reports nothing because
            ' the abort flag is clear.
            If Not IsAbortAndClose Then
                Exit Sub
            End If
        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        ' Each listed control applies its own permission type, covering the inputs, their labels,
        ' the buttons and the four tabs. A control left out of this list keeps its default state.
        With Me.Fields

            .LoginResponseTextBox.ControlPermissions.ApplyPermissionType()
            .PasswordTextBox.ControlPermissions.ApplyPermissionType()
            .PasswordTextBox_Label.ControlPermissions.ApplyPermissionType()
            .UsernameTextBox.ControlPermissions.ApplyPermissionType()
            .UsernameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ConveyorModeResponseTextBox.ControlPermissions.ApplyPermissionType()
            .AssetCheckInResponseTextBox.ControlPermissions.ApplyPermissionType()
            .AssetModelTextBox.ControlPermissions.ApplyPermissionType()
            .AssetModelTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
            .AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .BadgeTextBox.ControlPermissions.ApplyPermissionType()
            .BadgeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .HasAttachedAssetCheckBox.ControlPermissions.ApplyPermissionType()
            .HasAttachedAssetCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .LabelTextBox.ControlPermissions.ApplyPermissionType()
            .LabelTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ManufacturerTextBox.ControlPermissions.ApplyPermissionType()
            .ManufacturerTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ManufacturerSerialNoTextBox.ControlPermissions.ApplyPermissionType()
            .ManufacturerSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ManufactureYearTextBox.ControlPermissions.ApplyPermissionType()
            .ManufactureYearTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ModuleSerialNoTextBox.ControlPermissions.ApplyPermissionType()
            .ModuleSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .UniqueIdentifierTextBox.ControlPermissions.ApplyPermissionType()
            .UniqueIdentifierTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ReSortAssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
            .ReSortAssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ReSortResponseTextBox.ControlPermissions.ApplyPermissionType()
            .ReSortUniqueIdentifierTextBox.ControlPermissions.ApplyPermissionType()
            .ReSortUniqueIdentifierTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ViewAssetCheckInButton.ControlPermissions.ApplyPermissionType()
            .ViewConveyorAssetButton.ControlPermissions.ApplyPermissionType()
            .Login_PostButton.ControlPermissions.ApplyPermissionType()
            .Login_ClearButton.ControlPermissions.ApplyPermissionType()
            .ConveyorMode_GetButton.ControlPermissions.ApplyPermissionType()
            .ConveyorMode_ClearButton.ControlPermissions.ApplyPermissionType()
            .AssetCheckIn_PostButton.ControlPermissions.ApplyPermissionType()
            .AssetCheckIn_ClearButton.ControlPermissions.ApplyPermissionType()
            .ConveyorLane_ByAssetSerialNo_PostButton.ControlPermissions.ApplyPermissionType()
            .ConveyorLane_ByAssetSerialNo_ClearButton.ControlPermissions.ApplyPermissionType()

            .LoginTab.ControlPermissions.ApplyPermissionType()
            .ConveyorModeTab.ControlPermissions.ApplyPermissionType()
            .AssetCheckInTab.ControlPermissions.ApplyPermissionType()
            .ConveyorLane_ByAssetSerialNoTab.ControlPermissions.ApplyPermissionType()
        End With

    End Sub
    Public Overrides Sub ShowScreen()
        ' Drawing is resumed at the end of Refresh on its normal path.
        Fields.Tabs.SuspendDrawing()
        WFSV.IsSuppressEvents = True
        WFSV.IsSuppressEvents = False

        Refresh()
        ' Control values are set after Refresh has bound them.
        DataBinder.SetControlInitialValues()
        ' The flag is set last, so the Refresh above still sees an uninitialised screen and runs
        ' the first-time work.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            ' On the first call IsInitialised is False, so the controls are refreshed. On a later
            ' tab change they are refreshed only if the binder reports unsaved changes.
            If Not IsInitialised OrElse _dataBinder.IsDirty Then
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True
            If Not IsInitialised Then
                ' A validation message is shown and the screen is closed through ValidateAndClose.
                ' Any other message is raised as a ScreenDataException and leads to an abort.
                CustomMethodResult = CustomMethods.PostInitialise()
                If CustomMethodResult.HasMessage Then
                    If CustomMethodResult.IsValidation Then
                        MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                        ValidateAndClose()
                        Exit Sub
                    Else
                        Throw New ScreenDataException(CustomMethodResult)
                    End If

                End If
            End If


            ' Every tab case is empty, so the selected tab does not yet change what Refresh does.
            Select Case Fields.Tabs.SelectedTab
                Case "Login"

                Case "ConveyorMode"

                Case "AssetCheckIn"

                Case "ConveyorLane_ByAssetSerialNo"

            End Select


            SelectInitialControl()
            If APSV.IsRefreshMenuCount Then
                ' The main form's menu items are rebuilt only when the global flag asks for it.
                MainForm.RefreshMenuItems()
            End If
            Fields.Tabs.ResumeDrawing()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' IsNotValidation stops a close caused by a validation message from also being
            ' reported as a critical error.
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        ' The layout comes from the view that Initialise built, so this must be called after
        ' Initialise.
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        ' All key handling is delegated, including its own abort handling.
        BusinessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' Guards against navigation before Initialise has built Fields, or after an access-denied
        ' exit left it unset.
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectNext()
        End If
    End Sub
    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectPrevious()
        End If
    End Sub

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            ' Focus is given first, then Select moves the selection to the control.
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub

    ''' <summary>
    ''' Skips controls that are not tab stops by recursing, with a depth guard. Starting at index 0,
    ''' the first call uses index 1. A chain of non-tab-stop containers makes each step add one, and
    ''' on the 51st call the index exceeds the default limit of 50, so Nothing is returned. Nothing
    ''' is also returned when the screen has no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1   'Prevent endless recursion
        If currentIndex > limit Then
            Return Nothing
        End If
        Dim result As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If result IsNot Nothing AndAlso Not result.TabStop Then
            ' If the control is not a TabStop then recurse to get the next control.
            ' for example the inner containers of Grid controls are not tabStops
            Return GetNextControl(result, isForward, currentIndex, limit)
        End If
        Return result

    End Function

    'this is for WINCONTROLS usage
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Wraps from the last tab stop back to the first and searches inside nested containers,
        ' visiting only tab stops.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
