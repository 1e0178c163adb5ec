' Composition root and lifecycle for the asset pre-check-in editor dialog. Initialise checks
' access and creates the collaborators once: fields, custom methods, data binder, business logic,
' controller and view. It then exposes them to each other through read-only properties. ShowScreen
' clears cached data, runs the first Refresh and only then marks the screen initialised. Refresh
' reloads controls when needed, runs post-initialise custom logic once, and re-derives
' permissions, state and focus. Keyboard input is forwarded to BusinessLogic. The navigation
' helpers move focus across tab-stop controls on the dialog form. The State structure records
' whether the record is being added or edited.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace AssetPreCheckIn.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' By default a successful save closes the dialog instead of reloading or resetting it.
        ''' </summary>
        Public Sub New()
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

        Friend Property IsCloseOnSave As Boolean

        Friend Property IsResetOnSave As Boolean

        ''' <summary>
        ''' Typed as Object, so calls such as ActiveControl and SelectNextControl on it are
        ''' late-bound and resolved against the dialog form at run time.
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

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        ''' <summary>
        ''' The security check runs before any collaborator is created. On access denied the method
        ''' returns early, leaving all of them unset. Each collaborator is created only when
        ''' missing, so calling Initialise again reuses the existing instances instead of rebuilding
        ''' them.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 470
            DialogHeight = 284
            ScreenName = "AssetPreCheckIn.Editor"
            ScreenTitle = "Add Packet"
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Pre Check In", False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Pre Check In"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If
            Try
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
                ' Runs after every collaborator exists, since the custom methods receive this
                ' configuration and can reach any of them through it.
                _customMethods.Initialise()
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\Configuration.vb", "Initialise")
            Catch ex As Exception
                SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\Configuration.vb", "Initialise")
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Applies permissions to the editable controls, their labels and the save button; the
        ''' cancel button is not part of this list.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ReturnReasonIDComboBox.ControlPermissions.ApplyPermissionType()
                .ReturnReasonIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .TrackingCodeTextBox.ControlPermissions.ApplyPermissionType()
                .TrackingCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the cached items are cleared, so the clearing does not
            ' fire the screen's change handlers.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.ReturnReasonIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            Refresh()
            ' Makes Enter trigger the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            ' Set last, so the first Refresh still sees the screen as uninitialised and both loads
            ' the controls and runs PostInitialise.
            IsInitialised = True
        End Sub

        Public Overrides Sub ScreenClosed()
            Try
                CustomMethodResult = _customMethods.ScreenClosed()
                If CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
                End If
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\Configuration.vb", "ScreenClosed")
            Catch ex As Exception
                SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\Configuration.vb", "ScreenClosed")
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Controls are reloaded when the screen is not yet initialised, has unsaved changes, or
        ''' has invalid screen data. For example, an initialised, clean screen with valid data keeps
        ''' its current control values. After that, permissions, add/edit state and focus are always
        ''' recomputed in that order.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                If Not IsInitialised Then
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        ' A validation message is shown to the user and the screen closes
                        ' normally. Any other message is turned into a ScreenDataException, which
                        ' the Catch below converts into abort-and-close.
                        If CustomMethodResult.IsValidation Then
                            MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                            ValidateAndClose()
                            ' Leaving the Try still runs the Finally block.
                            Exit Sub
                        Else
                            Throw New GALROREN.Common.Structures.ScreenDataException(CustomMethodResult)
                        End If
                    End If
                End If
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refreshed, Nothing)
                _businessLogic.RefreshState()
                SelectInitialControl()
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\Configuration.vb", "Refresh")
            Catch ex As Exception
                SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\Configuration.vb", "Refresh")
            Finally
                ' The IsNotValidation check keeps a validation close from being reported as a
                ' critical error.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                ' Focus gives the control input focus, and Select makes it the active control
                ' within its container.
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Skips controls whose TabStop is False, up to limit lookups. With the default of 50, the
        ''' first call counts as 1 and the 51st returns Nothing. Skipped controls are walked in the
        ''' direction given by isForward.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                ' Control.GetNextControl returns Nothing at the end of the tab order, and that
                ' Nothing is returned as it is.
                Dim ctrl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If ctrl IsNot Nothing AndAlso Not ctrl.TabStop Then
                    Return GetNextControl(currentControl:=ctrl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
                Else
                    Return ctrl
                End If
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' With wrap enabled, moving forward from the last tab stop goes back to the first, and
            ' moving backward from the first goes to the last.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects the first tab-stop control in its tab order. A
            ' NonMaskedTextBox that receives focus has its text selection reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End Sub

    End Class

    ''' <summary>
    ''' Add/edit snapshot built by BusinessLogic.GetState from whether the record has an ID; the two
    ''' flags are always set as opposites.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean

        Public ReadOnly Property Edit As Boolean
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
            ' Read-only auto-properties can only be set through their hidden backing fields _Add
            ' and _Edit, which is why the constructor assigns those.
            _Add = Add
            _Edit = Edit
        End Sub

    End Structure

End Namespace
