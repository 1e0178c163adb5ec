' Sets up and drives the repat asset contact list, a screen with one grid tab. Initialise first
' checks the user's Client Contacts permission. It then creates whichever helper objects are
' missing, picks the default tab and builds the view. ShowScreen drops the shared grid cache and
' calls Refresh with events suppressed, and only afterwards marks the screen initialised. Refresh
' sends the selected tab to BusinessLogic, which reloads the grid when the screen is
' uninitialised, the grid is dirty or its cache is invalid. Failures at each stage are recorded
' with SetAbortAndClose and reported through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers

Namespace Contact_RepatAssetAllOwnerRecipient.List
    ''' <summary>
    ''' Owns the screen's Fields, DataBinder, BusinessLogic, Controller and View. Each is created
    ''' once and reused when Initialise runs again.
    ''' Written after DestructionPermit.List's Configuration (a list with one grid and no filters).
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Fields "

        ''' <summary>
        ''' Built in Initialise; GetScreenView asks it for the layout.
        ''' </summary>
        Private _view As View

        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region "Properties"

        Private _SpawnParameters As Screens.Contact_RepatAssetAllOwnerRecipient.List.SpawnParameters

        Public Property SpawnParameters() As Screens.Contact_RepatAssetAllOwnerRecipient.List.SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(ByVal Value As Screens.Contact_RepatAssetAllOwnerRecipient.List.SpawnParameters)
                _SpawnParameters = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' The content panel found by id, typed as Object so its members are late-bound;
        ''' IsCancelButtonActive and the focus-navigation methods below work through it.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
                ' _fields belongs to the base class and is cast here to this screen's own Fields
                ' type.
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' True only when the content panel's active control is named CancelButton.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, Screens.Contact_RepatAssetAllOwnerRecipient.List.SpawnParameters)
            ' Cleared so the next Refresh reloads the grid, since the grid refresh treats an
            ' uninitialised screen as needing data.
            IsInitialised = False

            ' An abort left over from an earlier run must not stop this one.
            ClearAbortAndClose()

            ScreenName = "Contact_RepatAssetAllOwnerRecipient.List"
            ScreenTitle = "Repat Asset Industry List"

            ' A denied user leaves before any helper object is created, so on a first call Fields
            ' and View stay Nothing.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Contacts") = PermissionType.AccessDenied Then
                AccessDenied("User has Access Denied permission for Client Contacts Security Group")
                Exit Sub

            End If

            Try
                ' *** Initialise the FIELDS OBJECT ***
                If _fields Is Nothing Then
                    ' Fields is built first because the tab selection and view setup below read
                    ' it.
                    _fields = New Screens.Contact_RepatAssetAllOwnerRecipient.List.Fields(Me)

                End If

                ' *** Initialise the DATABINDER OBJECT ***
                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)

                End If

                ' *** Initialise the BUSINESSLOGIC OBJECT ***
                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)

                End If

                ' *** Initialise the CONTROLLER OBJECT ***
                If _controller Is Nothing Then
                    _controller = New Controller(Me)

                End If

                ' *** Initialise the VIEW OBJECT ***
                If _view Is Nothing Then
                    _view = New View(Me)

                End If

                ' -- Set the initial tab
                Fields.Tabs.SelectDefaultTab(True)

                ' *** CREATE THE SCREEN ***
                _view.Initialise()

            Catch sdex As GALROREN.Common.Structures.ScreenDataException
                ' *** NOTIFY USER OF SCREEN DATA ERROR(S) ***
                Me.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

            Catch ex As Exception
                ' *** PROCESSING WILL BE ABORTED - NOTIFY USER OF CRITICAL ERROR ***
                Me.SetAbortAndClose(ex)

            Finally
                ' *** CHECK FOR & PROCESS CRITICAL ERRORS (ABORT PROCESSING) ***
                If IsAbortAndClose Then
                    ' **** CFG function sets the IsAbortAndClose flag ****
                    MainForm.ScreenCriticalError(Me)                         '<-- Finally code block

                End If

            End Try
        End Sub

        ''' <summary>
        ''' Only the grid tab's permissions are applied at start.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            Fields.GridTab.ControlPermissions.ApplyPermissionType()
        End Sub

        Public Overrides Sub ShowScreen()

            ' Grid_DATA is shared by every open copy, so clearing its item forces this copy to
            ' load fresh rows.
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear
            Fields.Tabs.SuspendDrawing

            ' Handlers stay quiet while the grid fills; Refresh catches its own exceptions, so the
            ' reset below is always reached.
            WFSV.IsSuppressEvents = True
            Refresh()
            WFSV.IsSuppressEvents = False

            ' Set only after Refresh, so that first Refresh still saw an uninitialised screen and
            ' loaded the grid.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                Fields.Tabs.SuspendDrawing()

                ' Set just before the check below, so the grid branch always runs.
                IsContentShowing = True

                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

                        End If

                        ' Stops before focus and menu work when the grid refresh has aborted the
                        ' screen.
                        If IsAbortAndClose Then Exit Sub

                End Select

                SelectInitialControl()

                ' Menu counts are refreshed only when the application-wide flag asks for it.
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()

                End If

                Fields.Tabs.ResumeDrawing()

            Catch sdex As GALROREN.Common.Structures.ScreenDataException
                ' *** NOTIFY USER OF SCREEN DATA ERROR(S) ***
                SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

            Catch ex As Exception
                ' *** PROCESSING WILL BE ABORTED - NOTIFY USER OF CRITICAL ERROR ***
                SetAbortAndClose(ex)

            Finally
                ' *** CHECK FOR & PROCESS CRITICAL ERRORS (ABORT PROCESSING) ***
                If IsAbortAndClose AndAlso IsNotValidation Then
                    ' **** CFG function sets the IsAbortAndClose flag ****
                    MainForm.ScreenCriticalError(Me)                         '<-- Finally code block

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Relies on Initialise having already created _view.
        ''' </summary>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()

        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectNext()

            ' Guards against calls before Initialise has built Fields, such as after access was
            ' denied.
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

            ' InitialControl comes from the base class and may be unset, in which case focus is
            ' left alone.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()

            End If

        End Sub

        ''' <summary>
        ''' Skips controls that are not tab stops by recursing, counting each step. For example, two
        ''' non-tab-stop controls followed by a tab stop return the third control at count 3. Past
        ''' the limit (50 by default) it returns Nothing, and it also returns Nothing when the panel
        ''' has no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim ctrl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If ctrl IsNot Nothing AndAlso Not ctrl.TabStop Then
                Return GetNextControl(ctrl, True, currentIndex, limit)
            Else
                Return ctrl
            End If

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            ' Unlike GetNextControl, this lets WinForms skip non-tab-stop controls, search nested
            ' containers and wrap around at the end.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

    End Class
End Namespace
