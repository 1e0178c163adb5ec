Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings

Namespace Login_TwoFactorValidate.Editor

    ''' <summary>
    ''' Last login step when two factor authentication is asked for: the access code is entered
    ''' and the login is checked again with it by the security web service.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each is created once by Initialise and kept for the life of the configuration.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property SpawnParameters() As SpawnParameters

        ''' <summary>
        ''' Typed as Object, so calls made through it, such as SelectNextControl, are bound at run
        ''' time.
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
        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' No permission check: nobody is logged in while this screen shows.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' MainForm.Login passes a new SpawnParameters each time it opens this dialog;
            ' DataBinder.RefreshControls copies its values into Fields.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Cleared so that the next Refresh loads the controls; ShowScreen sets it again
            ' afterwards.
            IsInitialised = False

            ClearAbortAndClose()

            DialogWidth = 480
            DialogHeight = 280
            ScreenName = "Login_TwoFactorValidate.Editor"
            ScreenTitle = "Two Factor Authentication"

            Try

                ' The order matters: Controller's constructor reads Fields and BusinessLogic to
                ' attach the button handlers, so both must exist first. Each object is made only
                ' when missing, so a second Initialise keeps the same objects and does not attach
                ' the handlers twice.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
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

        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .AccessCodeTextBox.ControlPermissions.ApplyPermissionType()
                .AccessCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsTrustDeviceCheckBox.ControlPermissions.ApplyPermissionType()
                .IsTrustDeviceCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' Refresh runs while IsInitialised is still False, so the controls are filled before
            ' the dialog shows. Setting it to True afterwards stops later Refresh calls from
            ' clearing a typed code. AcceptButton makes Enter run the Log In button.
            Refresh()
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()
            Try

                If Not IsInitialised Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True
                SelectInitialControl()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' The critical error is reported only when IsNotValidation is also True.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            Return _view.CreateScreen()

        End Function

        ''' <summary>
        ''' Keys go to BusinessLogic.KeyDown, which catches and reports its own errors.
        ''' </summary>
        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Falls back to the access code box. Main_Save also sets it there after a refused
            ' code, so focus returns to the emptied box.
            If InitialControl Is Nothing Then
                InitialControl = Fields.AccessCodeTextBox
            End If
            InitialControl.Focus()
            InitialControl.Select()
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            ' tabStopOnly and nested limit the move to tab stops, including those inside nested
            ' containers. Wrap lets F8 on the last control go to the first, and F7 on the first go
            ' to the last.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

    End Class

End Namespace
