' Coordinates the Client SIM IMEI import screen. Initialise checks the Clients permission, then
' creates the fields, custom methods, data binder, business logic, controller and view, building
' each only once and reusing it on later calls. ShowScreen clears the cached screen and grid data
' and then calls Refresh. Refresh reloads the controls when needed, runs PostInitialise on the
' first pass, refreshes the grids of the selected tab and updates the state and the tab counts.
' Errors in either path end in SetAbortAndClose, and MainForm is told of a critical error.
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Base

Namespace ClientSIMIMEI.Details
    Partial Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#Region "Properties"

        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

        ''' <summary>
        ''' Looks up the content panel by its id in the screen window each time it is read. Because
        ''' it is typed Object, the members used on it, such as ActiveControl and GetNextControl,
        ''' are bound late at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        ''' True only when the focused control inside the content panel is named CancelButton.
        ''' </summary>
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

#End Region

#Region "Public Methods"

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' Cleared first so that the Refresh called from ShowScreen treats the screen as new:
            ' it forces a control reload and runs PostInitialise. ShowScreen sets it back to True
            ' afterwards.
            Me.IsInitialised = False
            Me.ClearAbortAndClose()
            Me.ScreenName = "ClientSIMIMEI.Details" 'do not change this value, it must match IDB
            Me.ScreenTitle = "Client SIM IMEI Number Import" 'do not change this value, it must match IDB

            ' The Clients security group gates the whole screen. On Access Denied the method
            ' returns before any helper object is built.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Clients", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Clients"),
                                "You do not have permission to access to this screen",
                                "Initialise")
                Exit Sub
            End If


            Try
                _fields = If(_fields Is Nothing, New Fields(Me), _fields) ' only create the class if it has not already been

                _customMethods = If(_customMethods Is Nothing, New CustomMethods(Me), _customMethods)
                _dataBinder = If(_dataBinder Is Nothing, New DataBinder(Me), _dataBinder)
                _businessLogic = If(_businessLogic Is Nothing, New BusinessLogic(Me), _businessLogic)
                _controller = If(_controller Is Nothing, New Controller(Me), _controller)
                _view = If(_view Is Nothing, New View(Me), _view)

                _customMethods.Initialise()

                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Runs whether or not an exception was caught, so any abort flagged by
                ' SetAbortAndClose is reported to MainForm as a critical error.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies the configured permission to each import action button and to both import tabs.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            Dim f = Fields

            f.CommitImportButton.ControlPermissions.ApplyPermissionType()
            f.CancelImportButton.ControlPermissions.ApplyPermissionType()
            f.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
            f.ExportClientSIMIMEI_InvalidImportButton.ControlPermissions.ApplyPermissionType()
            f.ClientSIMIMEI_ValidImportTab.ControlPermissions.ApplyPermissionType()
            f.ClientSIMIMEI_InvalidImportTab.ControlPermissions.ApplyPermissionType()
        End Sub

        Public Overrides Sub ShowScreen()
            ' any final checks/ business rules applied here before rendering the screen

            Fields.Tabs.SuspendDrawing() 'This needs to get resumed in Configuration.Refresh

            ' Events are suppressed while the cached screen data and both grids are emptied, so
            ' clearing them does not raise screen event handlers partway through.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing 'invalidate the screendata cache object
            ClientSIMIMEI_ValidImportGrid_DATA.CacheItem = Nothing 'invalidate the grid cache object
            Fields.ClientSIMIMEI_ValidImportGrid.Clear()


            ClientSIMIMEI_InvalidImportGrid_DATA.CacheItem = Nothing 'invalidate the grid cache object
            Fields.ClientSIMIMEI_InvalidImportGrid.Clear()

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            ' Refresh runs while IsInitialised is still False, so the controls are reloaded and
            ' PostInitialise runs. The screen is marked initialised only after
            ' SetControlInitialValues.
            Me.Refresh()
            Me.DataBinder.SetControlInitialValues()
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            ' any last minute, or after selection of something changes things
            Try
                Me.Fields.Tabs.SuspendDrawing()

                'only refresh the controls with data if the screen is not Initialised,  The minute it is refreshed everything must be in sync with the database
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    ' Reloads the controls when the screen is new, when the binder holds unsaved
                    ' changes, or when SCREENDATA no longer reports itself valid.
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                If Not Me.IsInitialised Then
                    CustomMethodResult = _customMethods.PostInitialise()
                    ' A PostInitialise message of the validation kind is shown to the user and the
                    ' screen is closed. Any other message is raised as a ScreenDataException,
                    ' which ends in SetAbortAndClose.
                    If CustomMethodResult.HasMessage Then
                        If CustomMethodResult.IsValidation Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                            Me.ValidateAndClose()
                            Exit Sub
                        Else
                            Throw New Common.Structures.ScreenDataException(CustomMethodResult)
                        End If
                    End If
                End If

                ' Only the grids of the selected tab are reloaded. An abort raised while loading
                ' them stops the refresh before the subtitle, state and tab counts are updated.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "ClientSIMIMEI_ValidImport"
                        If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientSIMIMEI_ValidImportTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                    Case "ClientSIMIMEI_InvalidImport"
                        If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientSIMIMEI_InvalidImportTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                End Select

                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState()

                Me.SelectInitialControl()
                _businessLogic.ApplyTabCount()

                If Common.Helpers.APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, this reports the critical error only when IsNotValidation
                ' also holds.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub


        Public Overrides Sub SelectInitialControl()

            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            End If

        End Sub

        ''' <summary>
        ''' Walks the content panel's tab order recursively, skipping controls whose TabStop is
        ''' False. currentIndex counts the calls, and the walk returns Nothing once it passes limit.
        ''' With the defaults, if three non-tab-stop controls follow currentControl, the fourth call
        ''' returns the next one with currentIndex at 4. A run of 50 such controls returns Nothing.
        ''' </summary>
        Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
            'this method will skip over controls that have no TabStop
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If
            Dim ctrl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If ctrl IsNot Nothing AndAlso Not ctrl.TabStop Then
                Return GetNextControl(ctrl, isForward, currentIndex, limit)
            End If
            Return ctrl
        End Function

        ''' <summary>
        ''' Unlike GetNextControl, this lets the panel itself skip non-tab-stops, descend into
        ''' nested containers and wrap around at the end.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

#End Region

    End Class
End Namespace
