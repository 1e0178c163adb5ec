' Configuration drives the Destruction Approval Import details screen. Initialise checks the
' user's permission for the "Destruction Approval" group, then creates the Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View helpers, each given this Configuration, and runs
' custom setup, default tab selection and view setup. ShowScreen clears cached screen and grid
' data with events suppressed, then calls Refresh. Refresh binds data when needed, runs the
' post-initialise custom method on first load, refreshes the grids of the selected tab and
' recomputes control state and focus. Failures in both Initialise and Refresh go to
' SetAbortAndClose and are reported through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports CS = RalnoRo.WinForms.Constants
Imports GALROREN.Main.Screens.DestructionApprovalImport.Details.Constants.FieldNames

Namespace DestructionApprovalImport.Details

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Helper objects are created in Initialise and reused on later Initialise calls; each
        ''' holds this Configuration, so they all share its state.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' The content panel is returned as Object, so calls on it such as ActiveControl,
        ''' GetNextControl and SelectNextControl are bound at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(CS.View.CONTENT_PANEL, Nothing)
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
        ''' Casts the base class's _fields to this screen's Fields type; it is Nothing until
        ''' Initialise has created it.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' True only when the screen's focused control is named exactly "CancelButton".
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

        Public Overloads Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' Resetting IsInitialised makes the next ShowScreen and Refresh treat the screen as a
            ' first load, so controls are rebound and PostInitialise runs again.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            Me.IsInitialised = False
            ' Clears any abort flag left by an earlier run so it does not close this one.
            ClearAbortAndClose()
            ScreenName = "DestructionApprovalImport.Details"
            ScreenTitle = "Destruction Approval Import"

            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Destruction Approval", False) = PermissionType.AccessDenied Then
                ' On this branch none of the helper objects are created.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Destruction Approval"), "You do not have permission to access to this screen", "Initialise")
            Else
                Try

                    ' Fields and BusinessLogic must exist before Controller, whose constructor
                    ' attaches Fields control events to BusinessLogic handlers. The Nothing checks
                    ' keep existing instances when Initialise runs again, so no second Controller
                    ' attaches the same handlers twice.
                    If _fields Is Nothing Then _fields = New Fields(Me)
                    If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                    If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                    If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                    If _controller Is Nothing Then _controller = New Controller(Me)
                    If _view Is Nothing Then _view = New View(Me)

                    _customMethods.Initialise()

                    Fields.Tabs.SelectDefaultTab(True)

                    _view.Initialise()

                Catch ex As ScreenDataException
                    ' ScreenDataException supplies its message, parameter text and user-facing
                    ' message; any other exception passes only the exception itself.
                    SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    ' Runs after success or after either catch, so an abort raised anywhere in
                    ' setup is reported.
                    If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
                End Try

            End If

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .CommitImportButton.ControlPermissions.ApplyPermissionType()
                .CancelImportButton.ControlPermissions.ApplyPermissionType()
                .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
                .ExportDestructionApproved_InvalidImportButton.ControlPermissions.ApplyPermissionType()
                .DestructionApproval_ValidImportTab.ControlPermissions.ApplyPermissionType()
                .DestructionApproval_InvalidImportTab.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()                               ' Avoid flickering when loading a new screen.

            ' Keeps control event handlers from firing while the grids are cleared.
            WFSV.IsSuppressEvents = True                               ' Suppress events whilst clearing initial values

            ' The screen cache and both grid caches are emptied, so the Refresh that follows
            ' starts without data cached from an earlier showing.
            SCREENDATA.CacheItem = Nothing                                          ' Clear screen level cache item
            DestructionApproval_ValidImportGrid_DATA.CacheItem = Nothing
            Fields.DestructionApproval_ValidImportGrid.Clear()
            DestructionApproval_InvalidImportGrid_DATA.CacheItem = Nothing
            Fields.DestructionApproval_InvalidImportGrid.Clear()

            WFSV.IsSuppressEvents = False                              ' Enable events

            Refresh()                                                  ' Perform business logic

            ' Runs after Refresh while IsInitialised is still False.
            DataBinder.SetControlInitialValues()                       ' Set initial values

            IsInitialised = True                                       ' Flag the screen is initialised
            ' Note: this is required because when a control value is set (as above) it fires events for the control, and the flowchart is executed
            ' during events, so setting the IsFormInitialised property after setting the default values prevents the flowchart being executed until
            ' entries have been made manually by the user
        End Sub

        Public Overrides Sub Refresh()
            Try

                Fields.Tabs.SuspendDrawing()

                ' Controls are rebound on first load, when the DataBinder reports unsaved changes,
                ' or when the screen data is not valid; otherwise the existing bindings are kept.
                If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    DataBinder.RefreshControls()                                    ' Bind datasources to controls, set data access method for grids
                End If

                ' Set before the tab refresh below, which runs grid refreshes only while this is
                ' True.
                IsContentShowing = True


                ' PostInitialise runs only on first load, because ShowScreen sets IsInitialised to
                ' True after Refresh returns.
                If Not IsInitialised Then
                    CustomMethodResult = CustomMethods.PostInitialise                  ' Process using Post Initialise Custom Method
                    If CustomMethodResult.HasMessage Then
                        ' A validation message is shown to the user and the screen closes
                        ' normally. Any other message becomes a ScreenDataException, which the
                        ' catch below turns into an abort and critical error.
                        If CustomMethodResult.IsValidation Then
                            MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                            ValidateAndClose()
                            Exit Sub
                        Else
                            Throw New ScreenDataException(CustomMethodResult)
                        End If
                    End If

                End If

                ' Only the two named tabs refresh their grids; any other selected tab skips
                ' straight to the subtitle and state updates.
                Select Case Fields.Tabs.SelectedTab
                    Case "DestructionApproval_ValidImport"
                        If IsContentShowing Then
                            BusinessLogic.RefreshGrids_DestructionApproval_ValidImportTab(Nothing, Nothing)
                        End If
                        ' If the grid refresh set the abort flag, the subtitle, state, focus and
                        ' tab-count updates are skipped.
                        If IsAbortAndClose Then
                            Exit Sub
                        End If

                    Case "DestructionApproval_InvalidImport"
                        If IsContentShowing Then BusinessLogic.RefreshGrids_DestructionApproval_InvalidImportTab(Nothing, Nothing)
                        If IsAbortAndClose Then
                            Exit Sub
                        End If
                End Select

                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle
                BusinessLogic.RefreshState()                 ' Set Active / background colour, Forecolour to Grey if control is disabled, Shortcut text (underline 1st alpha character (Access Key)
                '   underline if control with initial focus, enable / disable controls (when tabs are used)
                SelectInitialControl()                       ' Select control with initial focus if set
                BusinessLogic.ApplyTabCount()

                ' The menu item counts are refreshed only when the application-level flag asks for
                ' it.
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Unlike Initialise, an abort is reported here only when IsNotValidation also
                ' holds.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' Depends on _view, which is created in Initialise, so Initialise must run first.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            BusinessLogic.KeyDown(key)
        End Sub


        Public Overrides Sub SelectNext()
            ' Guards cover calls that arrive before Initialise has created Fields and its tabs.
            If Fields Is Nothing Then Exit Sub
            If Fields.Tabs Is Nothing Then Exit Sub
            Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields Is Nothing Then Exit Sub
            If Fields.Tabs Is Nothing Then Exit Sub
            Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Selects the control with the initial focus.  This is set in the View.vb, and corresponds to the control on the screen where
            ' the mouse cursor should be placed when the screen is first displayed

            If InitialControl Is Nothing Then Exit Sub
            InitialControl.Focus()
            InitialControl.Select()
        End Sub

        ''' <summary>
        ''' Walks the tab order from currentControl without moving focus, recursively skipping
        ''' controls whose TabStop is False. currentIndex counts the calls, and past limit the
        ''' result is Nothing. Example with defaults: if the next two controls have TabStop False
        ''' and the third True, the calls run with index 1, 2 and 3 and return the third. A Nothing
        ''' from the screen ends the search and is returned as is.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            Dim result As Control
            currentIndex += 1
            If currentIndex > limit Then
                result = Nothing
            Else
                Dim nextControl As Control = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
                If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                    result = GetNextControl(nextControl, isForward, currentIndex, limit)
                Else
                    result = nextControl
                End If
            End If
            Return result
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Unlike GetNextControl, this moves focus. It considers only tab-stop controls,
            ' includes controls inside child containers, and wraps to the start after the last
            ' control.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
    End Class

    ''' <summary>
    ''' Holds four read-only flags, set only through the constructor.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoDestructionApprovalImport As Boolean
        Public ReadOnly Property HasNoDestructionApprovalImport_InvalidImport As Boolean
        Public ReadOnly Property HasNoDestructionApprovalImport_ValidImport As Boolean
        Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean

        Public Sub New(HasNoDestructionApprovalImport As Boolean, HasNoDestructionApprovalImport_InvalidImport As Boolean, HasNoDestructionApprovalImport_ValidImport As Boolean, HasNoValidImportOrInvalidImport As Boolean)
            ' Each assignment targets the backing field of the read-only auto property, because
            ' the constructor parameters share the property names.
            _HasNoDestructionApprovalImport = HasNoDestructionApprovalImport
            _HasNoDestructionApprovalImport_InvalidImport = HasNoDestructionApprovalImport_InvalidImport
            _HasNoDestructionApprovalImport_ValidImport = HasNoDestructionApprovalImport_ValidImport
            _HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport
        End Sub
    End Structure

End Namespace
