' Runs the dispatch order import details screen. Initialise checks the "Dispatch Approval"
' permission, then builds the helper objects, each given this configuration so they can reach one
' another through its properties. ShowScreen clears the cached screen and grid data with events
' suppressed, then calls Refresh. Refresh reloads control data when needed, runs the
' post-initialise check on the first pass, refreshes the grids of the selected tab, and updates
' the header, state, focus and tab counts. Errors in Initialise and Refresh set abort-and-close
' and are reported to the main form as a critical error.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.DialogBars
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.ScreenPanels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Structures.DatastoreObjects

Namespace DispatchOrderImport.Details
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each helper object is created at most once by Initialise and reused on later Initialise
        ''' calls.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Sub New()

        End Sub

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Holds the result of the last custom method call; Refresh reads HasMessage and
        ''' IsValidation from it.
        ''' </summary>
        Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

        ''' <summary>
        ''' Looks up the content panel by id on every access, late-bound as Object;
        ''' IsCancelButtonActive, GetNextControl and SelectNextControl all go through it.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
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

        ''' <summary>
        ''' Compares the active control by name, so the check stops matching if the cancel button's
        ''' name changes.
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


        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            ' Resetting IsInitialised makes the next Refresh reload the controls and run
            ' PostInitialise again.
            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "DispatchOrderImport.Details"
            ScreenTitle = "Dispatch Order Import"

            ' The permission check runs before the Try, so an Access Denied user leaves without
            ' any helper object being built and without the critical-error report in the Finally.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Approval", False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Approval"),
                             "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                'Fields
                If _fields Is Nothing Then _fields = New Fields(Me)
                ' The Is Nothing guards keep existing instances when Initialise runs again, so
                ' Controller does not attach its handlers a second time.
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                'Classes
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' Controller must come after Fields and BusinessLogic, because its constructor
                ' reads both to attach event handlers.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Runs only after every helper exists, and before the default tab is selected and
                ' the view is initialised.
                _customMethods.Initialise()

                'Select the initial tabs
                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch x As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message on separately,
                ' while any other exception is aborted with the exception alone.
                SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Runs on every path through the Try, so an abort set by either Catch reaches the
                ' main form.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the permission type of each listed button and tab, so a new button or tab needs
        ''' its own line here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .CommitImportButton.ControlPermissions.ApplyPermissionType()
                .CancelImportButton.ControlPermissions.ApplyPermissionType()
                .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
                .ExportDispatchOrderImportButton.ControlPermissions.ApplyPermissionType()
                .EditDispatchOrderButton.ControlPermissions.ApplyPermissionType()

                .DispatchOrder_ValidImportTab.ControlPermissions.ApplyPermissionType()
                .DispatchOrder_InvalidImportTab.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()

            'Clear data and controls
            WFSV.IsSuppressEvents = True
            ' Items cached and grid rows loaded by an earlier showing are discarded while events
            ' are suppressed, so clearing does not fire handlers.
            SCREENDATA.CacheItem = Nothing
            DispatchOrder_ValidImportGrid_DATA.CacheItem = Nothing
            Fields.DispatchOrder_ValidImportGrid.Clear()

            DispatchOrder_InvalidImportGrid_DATA.CacheItem = Nothing
            Fields.DispatchOrder_InvalidImportGrid.Clear()

            ' Events are re-enabled before Refresh so that handlers run while the data is
            ' reloaded.
            WFSV.IsSuppressEvents = False

            ' Refresh runs while IsInitialised is still False, so it loads the controls and runs
            ' PostInitialise. Setting the flag afterwards makes later refreshes skip both unless
            ' the binder is dirty or the screen data is invalid.
            Refresh()

            'Set initial control values (if any)
            DataBinder.SetControlInitialValues()

            'Set flags
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                ' On a later refresh where the binder is clean and SCREENDATA is valid, the
                ' controls keep their current data.
                If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    'Get control data
                    DataBinder.RefreshControls()
                End If

                'This allows other screens to call refresh part way through a refresh
                IsContentShowing = True


                ' PostInitialise runs only on the first refresh after Initialise.
                If Not IsInitialised Then

                    'Perform any required business logic change to the controls based on the data loaded from the data store
                    CustomMethodResult = CustomMethods.PostInitialise()
                    ' A validation message is shown and the screen closes through
                    ' ValidateAndClose. Any other message is thrown and caught below as an abort.
                    ' No message lets the refresh continue.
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

                ' Only the selected tab's grids are refreshed here. The case strings must match
                ' the tab ids, and the abort check stops the refresh if the grid refresh set
                ' abort-and-close.
                Select Case Fields.Tabs.SelectedTab
                    Case "DispatchOrder_ValidImport"
                        If IsContentShowing Then _businessLogic.RefreshGrids_DispatchOrder_ValidImportTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub
                    Case "DispatchOrder_InvalidImport"
                        If IsContentShowing Then _businessLogic.RefreshGrids_DispatchOrder_InvalidImportTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub
                End Select


                'Always do these Current tab refreshes are 
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

                ' State, focus and tab counts are updated whichever tab is selected.
                _businessLogic.RefreshState()

                SelectInitialControl()

                _businessLogic.ApplyTabCount()
                ' The main menu counts are refreshed only when the application-level flag asks for
                ' it.
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                Fields.Tabs.ResumeDrawing()

            Catch x As ScreenDataException
                SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Aborts counted as validation are not reported as critical errors.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' The layout is built by the View created in Initialise.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        ''' <summary>
        ''' Key handling is passed straight to BusinessLogic.
        ''' </summary>
        Public Overrides Sub [KeyDown](key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' The guards cover calls made before Initialise has created Fields.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        ''' <summary>
        ''' Walks the tab order recursively, skipping controls whose TabStop is False. currentIndex
        ''' counts steps against limit: with the default limit of 50, the 51st step returns Nothing.
        ''' Nothing is also returned when the panel has no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1

            If currentIndex > limit Then Return Nothing


            Dim result As Control
            result = Screen.GetNextControl(currentControl, isForward)

            If result IsNot Nothing AndAlso Not result.TabStop Then
                Return GetNextControl(result, isForward, currentIndex, limit)
            Else
                Return result
            End If
        End Function

        ''' <summary>
        ''' Selects the next control with tabStopOnly, nested and wrap all set to True, so selection
        ''' wraps past the last control.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub
    End Class
End Namespace
'End of Class
