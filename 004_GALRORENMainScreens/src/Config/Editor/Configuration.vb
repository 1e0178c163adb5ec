Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Config.Editor

    ''' <summary>
    ''' Screen setup for the options editor (Tools menu, "Data Admin"). It creates the fields,
    ''' binder, logic, controller and view once, then handles showing, refresh and focus. Written
    ''' after Manufacturer.List's configuration.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Created once in Initialise, after the access check. GetScreenView calls its
        ''' CreateScreen, so that call needs a completed Initialise.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        ''' <summary>
        ''' Kept for the life of this Configuration. Its private dirty flag remembers the state last
        ''' pushed to the main form, and a new instance would lose it.
        ''' </summary>
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' The content panel is looked up by id on every read. The property is typed Object, so
        ''' IsCancelButtonActive's use of ActiveControl is resolved late-bound at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
        ''' Casts the base class's _fields, which Initialise fills with a Fields instance. Before
        ''' that it returns Nothing.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' True only while the focused control on the content panel has the Name "CancelButton",
        ''' which Fields gives to MainCancelButton.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            ' DirectCast sits outside the Try, so a different ISpawnParameters type raises
            ' InvalidCastException straight out of Initialise.
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

            ' Resetting this makes the next ShowScreen's Refresh reload the row, because Refresh
            ' loads whenever IsInitialised is False.
            IsInitialised = False
            ' Refresh and every Finally block test IsAbortAndClose, so abort state from an earlier
            ' run is cleared first.
            ClearAbortAndClose()

            ScreenName = "Config.Editor"
            ScreenTitle = "MI Smart Tech Options"

            ' The access check runs before anything is created.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Data Admin") = PermissionType.AccessDenied Then
                ' On denial the method returns before the Try. On a first call none of the
                ' screen's parts are created, and no critical error is raised.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Data Admin"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            ' A ScreenDataException passes its parameter text and user message on to
            ' SetAbortAndClose. Any other exception passes only itself.
            Try
                ' Controller attaches handlers to Fields and BusinessLogic, so both must exist
                ' first. The Nothing guards stop a second Initialise from adding handlers twice.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                ' View is created last. Its CreateScreen is only reached through GetScreenView.
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Applies the security-group permission to the three value controls, their labels and
        ''' Save. Cancel is not in the list.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .CurrentDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
                .CurrentDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .TestEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .TestEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsWebsiteOfflineCheckBox.ControlPermissions.ApplyPermissionType()
                .IsWebsiteOfflineCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' The cached row is cleared on every show, so nothing from an earlier showing is
            ' reused.
            WFSV.IsSuppressEvents = True
            ' Events are suppressed only around this assignment. RefreshControls suppresses them
            ' again while it fills the controls.
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            ' Straight after Initialise, IsInitialised is False, so this Refresh always calls
            ' RefreshControls.
            Refresh()

            ' This is set only after the first Refresh, so that Refresh always loads the row.
            IsInitialised = True

        End Sub

        ''' <summary>
        ''' Also reached from BusinessLogic after a successful Save and on Cancel. In both cases the
        ''' reload runs only if the binder is dirty or the cache is not valid.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try
                IsContentShowing = True

                ' Data is reloaded on first show, after edits (Cancel), or when the cached row is
                ' missing or expired.
                If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    ' Throws ScreenDataException when the fetch fails or does not return one row.
                    ' The Catch below turns that into abort and close.
                    DataBinder.RefreshControls()
                End If
                ' Exit Sub inside the Try still runs the Finally, so an abort set during the
                ' reload reaches the critical-error check.
                If IsAbortAndClose Then Exit Sub

                ' After a reload IsDirty is False. Save and Cancel are disabled, and a modal lock
                ' left from earlier edits is released.
                BusinessLogic.RefreshControlPermissions(UserInteractionType.Screen)

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Clearing dirty and re-running permissions first releases the main form's modal
                ' lock and menus before the critical error is reported. Otherwise a lock set by
                ' unsaved edits would stay on.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    DataBinder.IsDirty = False
                    BusinessLogic.RefreshControlPermissions(UserInteractionType.Screen)
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Each call asks the view to build its layout panel.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        ''' <summary>
        ''' BusinessLogic handles the keys: F12/F11 move focus, and Alt+S/Alt+C run Save/Cancel when
        ''' permitted.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()

            ' Does nothing when InitialControl is Nothing. Otherwise it both focuses and selects
            ' the control.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            End If

        End Sub

    End Class

End Namespace
