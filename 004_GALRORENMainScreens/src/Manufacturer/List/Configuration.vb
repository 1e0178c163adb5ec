' Sets up and drives the Manufacturers list screen. Initialise checks the "Data Admin" permission,
' then creates Fields, DataBinder, BusinessLogic, Controller and View once each, in that order,
' because Controller wires Fields events to BusinessLogic handlers. ShowScreen clears the cached
' grid data and calls Refresh, which reloads the Grid tab and recomputes permissions. Errors
' during initialisation or refresh are turned into an abort-and-close, which is reported through
' the main form as a critical error.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace Manufacturer.List

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' The screen's content panel, looked up by id each time. Tab-order navigation below runs
        ''' against it.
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

        Friend ReadOnly Property Fields As Fields
            Get
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "Manufacturer.List"
            ScreenTitle = "Manufacturers"

            ' A user denied access to the "Data Admin" group leaves before any screen parts are
            ' built.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Data Admin") = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Data Admin"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                ' Each part is created only if missing, so calling Initialise again reuses the
                ' existing instances and their event wiring.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)


                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .GridTab.ControlPermissions.ApplyPermissionType()
                .GridSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()
            ' Events are suppressed while the cached data and grid are cleared, so clearing does
            ' not trigger the grid change handlers.
            WFSV.IsSuppressEvents = True

            Grid_DATA.CacheItem = Nothing
            Grid_DATA.ManufacturerClientID_CACHEITEM = Nothing

            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            Refresh()

            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try
                Fields.Tabs.SuspendDrawing()
                IsContentShowing = True

                Select Case Fields.Tabs.SelectedTab

                    Case "Grid"
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        ' Stops if loading the grid flagged the screen for abort, without
                        ' recomputing permissions.
                        If IsAbortAndClose Then Exit Sub
                        _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.Screen)

                End Select

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Always resumes the drawing suspended at the start of the Try. On abort, it
                ' clears the binder's dirty flag and recomputes permissions before reporting the
                ' critical error.
                Fields.Tabs.ResumeDrawing()
                If IsAbortAndClose AndAlso IsNotValidation Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.Screen)
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try


        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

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
        ''' Moves from control to control, skipping those that are not tab stops. It gives up and
        ''' returns Nothing after limit steps: with the defaults, the 51st step returns Nothing.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If (nextControl IsNot Nothing) AndAlso (Not nextControl.TabStop) Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Unlike GetNextControl, this wraps around and stops only on tab-stop controls,
            ' including nested ones.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
    End Class

End Namespace
