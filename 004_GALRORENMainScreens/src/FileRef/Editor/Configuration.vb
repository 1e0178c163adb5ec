' Builds and drives a modal editor dialog for a file reference record, plugging this screen's
' parts into the shared RalnoRo configuration base. Initialise checks the user's permission, then
' creates the fields, custom methods, data binder, business logic, controller and view, each
' receiving this object as their common hub. ShowScreen then runs the first Refresh, which binds
' controls, runs the post-initialise custom step and recomputes button permissions and state
' through BusinessLogic; later Refresh calls repeat only what the flags require. Failures are
' routed to SetAbortAndClose and, when that flag is set, to the main form's critical error
' handler.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Browses.Base
Imports GALROREN.Common.Helpers

Namespace FileRef.Editor
    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Fields "

        ''' <summary>
        ''' Screen parts owned by this configuration; each is created at most once in Initialise and
        ''' is handed this object so the parts reach one another through it.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Property SpawnParameters As SpawnParameters

#End Region

#Region " Properties "

        ''' <summary>
        ''' Holds the result of the latest custom method call, overwritten by PostInitialise in
        ''' Refresh and by Main_PostSave after a save, so it must be read right after the call that
        ''' set it.
        ''' </summary>
        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

        ''' <summary>
        ''' Flag to close the screen on save (successful or not?)
        ''' </summary>
        ''' <remarks>property is defaulted to true</remarks>
        Friend Property IsCloseOnSave As Boolean = True

        ''' <summary>
        ''' Flag to reset the editor screen on successful save
        ''' </summary>
        ''' <remarks>default is false</remarks>
        Friend Property IsResetOnSave As Boolean = False

#End Region

#Region " Screen Fundamental Overrides "

        ''' <summary>
        ''' Typed as Object, so members such as ActiveControl, GetNextControl and SelectNextControl
        ''' are resolved at run time against the dialog form.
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

        ''' <summary>
        ''' Downcasts the base class's field holder to this screen's Fields; it stays Nothing until
        ''' Initialise has created it.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares by control name, so it is true only when the focused control is named
                ' exactly "CancelButton".
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 226

            ScreenName = "FileRef.Editor"
            ScreenTitle = "Save Photo / Video File"

            ' A denied result for the universal security group stops initialisation here, so none
            ' of the screen parts are created.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Universal Full Access", False) = PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {"Universal Full Access"} Security Group",
                "You do not have permission to access to this screen")
            Else

                Try

                    ' Creation order matters: Controller's constructor attaches handlers through
                    ' Fields and BusinessLogic, so both must already exist; the Nothing checks let
                    ' a repeated Initialise reuse existing parts.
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

                    ' Runs on every Initialise call, even when the parts above were reused.
                    _customMethods.Initialise()

                Catch ex As Common.Structures.ScreenDataException
                    SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    SetAbortAndClose(ex)
                Finally
                    If IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(Me)
                    End If
                End Try

            End If

        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields

                .FileExtensionTextBox.ControlPermissions.ApplyPermissionType()
                .FileNameTextBox.ControlPermissions.ApplyPermissionType()
                .FileNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .FileSizeTextTextBox.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' Events are suppressed only while the cached item is cleared, so clearing it triggers
            ' no handlers.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False from Initialise, so this first Refresh binds all
            ' controls and runs PostInitialise.
            Refresh()

            ' Makes the Enter key press the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            DataBinder.SetControlInitialValues()

            ' Screen initialised and ready for Refresh message loop
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                ' Controls are rebound on the first pass, after edits mark the binder dirty (as
                ' FileNameTextBox_TextChanged does), or when the screen data is invalid; otherwise
                ' bound values are left as they are.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                ' Handle Screen Initialisations Stage
                If Not IsInitialised Then

                    CustomMethodResult = _customMethods.PostInitialise()

                    If CustomMethodResult.HasMessage Then
                        ' A validation message is shown and the screen closes through
                        ' ValidateAndClose; any other message becomes a ScreenDataException,
                        ' caught below and turned into an abort.
                        If CustomMethodResult.IsValidation Then
                            MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                            ValidateAndClose()
                            Return
                        Else
                            Throw New Common.Structures.ScreenDataException(CustomMethodResult)
                        End If
                    End If

                End If

                ' Handle Screen Initialisations and Handle Refresh Stage
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refreshed)

                _businessLogic.RefreshState()

                SelectInitialControl()

                ' Unnecessary refreshing of menus will cause perf as each item is looped in Refesh. 
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' The critical error handler runs only for aborts that are not validation closes.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            Return _view.CreateScreen()

        End Function

#End Region

#Region " Delegate Methods "

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

            ' F7/F8 move focus backward/forward, F11/F12 highlight the cancel and save buttons,
            ' and Alt+C / Alt+S press them when their permission is Modify.
            _businessLogic.KeyDown(key)

        End Sub

#End Region

        Public Overrides Sub SelectInitialControl()

            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

        ''' <summary>
        ''' Recursively skips controls that are not tab stops; currentIndex counts calls, so with
        ''' the default limit of 50 the search gives up and returns Nothing on the 51st call.
        ''' Nothing is also returned when the form reports no next control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
            currentIndex += 1

            ' Prevent Spin Lock if all controls are not enabled or visible
            If currentIndex > limit Then Return Nothing

            ' Use GetNextControl from Managed Framework to do the Work
            Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            ' Check if the control is a Tab Stop...and if not call again recursively
            If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then

                Return GetNextControl(nextControl, isForward, currentIndex, limit)

            Else
                ' Return next control
                Return nextControl

            End If

        End Function

        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' Wraps past the last control and descends into containers, so repeated F7/F8 presses
            ' cycle through every tab stop.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop; if that is a non-masked
            ' text box, its text selection is then reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class

End Namespace
