' Sets up the sales order load selector dialog and drives its refresh cycle. Initialise fixes the
' dialog size and title and builds each collaborator once, in an order where later ones can use
' earlier ones. ShowScreen clears the cached grid data and runs Refresh while IsInitialised is
' still False, so first-time setup happens, and only then marks the screen initialised. Refresh
' loads the controls and filters, applies the spawn options, and re-queries the grid when needed.
' Errors in Initialise and Refresh set the abort flag and raise a critical screen error from
' Finally.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports GALROREN.Common.Structures

Namespace SalesOrderLoad.Selector
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' True only while RefreshTabFilters_MainTab runs inside Refresh.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        Public Property MainTab_IsInitialised As Boolean = False
        ''' <summary>
        ''' Set by CustomMethods.PostInitialise when the spawn parameters ask for active loads; it
        ''' makes Refresh_Grid search even with no ID or text.
        ''' </summary>
        Public Property IsDisplayOnLoad As Boolean = False
        Public Property SpawnParameters As SpawnParameters

        Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = parameters
            IsInitialised = False
            MainTab_IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 1220
            DialogHeight = 476
            ScreenName = "SalesOrderLoad.Selector"
            ScreenTitle = "Select Consignment Load"

            Try

                ' Fields, CustomMethods and DataBinder are created before BusinessLogic, and
                ' BusinessLogic before Controller, because the Controller constructor wires Fields
                ' events to BusinessLogic methods through this object's properties. The null
                ' checks keep existing instances on a second Initialise.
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

            Catch ex As ScreenDataException

                SetAbortAndClose(ex)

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
                .SearchTextBox.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
                .MainClearButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Clearing the cache item makes Grid_DATA invalid, so Refresh re-queries. IsInitialised is
        ''' set only after Refresh, so the first Refresh runs the one-time setup. Assigning
        ''' CancelButton makes the Escape key click the main cancel button.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            Refresh()
            IsInitialised = True
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
        End Sub

        Public Overrides Sub Refresh()
            Try

                IsContentShowing = True

                ' The order matters here. RefreshControls copies the spawn load ID, the tab filter
                ' refresh sets the active filter, and PostInitialise sets IsDisplayOnLoad, all
                ' before Refresh_Grid reads them below.
                If Not IsInitialised Then ' BL1
                    DataBinder.RefreshControls()
                    IsScreenTabFilterRefreshInProgress = True
                    DataBinder.RefreshTabFilters_MainTab() ' BL15 (Main Tab)
                    IsScreenTabFilterRefreshInProgress = False
                    CustomMethods.PostInitialise()
                End If

                If Not Fields.Grid.IsInitialised Then
                    Fields.Grid.Initialise()
                End If

                ' On first show the grid is always queried. Later refreshes re-query only when the
                ' grid is dirty or the cached data is no longer valid.
                If Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                    If IsContentShowing Then
                        DataBinder.Refresh_Grid()
                    End If
                End If

                SelectInitialControl()

            Catch ex As ScreenDataException

                SetAbortAndClose(ex)

            Catch ex As Exception

                SetAbortAndClose(ex)

            Finally

                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try
        End Sub

        Public ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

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
        ''' Shadows the base Fields so callers get this screen's Fields type with its own members,
        ''' while the instance itself is still held by the base class.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return MyBase.Fields
            End Get
        End Property

        Friend ReadOnly Property View As View
            Get
                Return _view
            End Get
        End Property

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            SelectFirstControl()
        End Sub

        Friend Sub SelectFirstControl()
            ' Moves focus to the first tab-stop control in the dialog, searching nested containers
            ' and wrapping around.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

    End Class

End Namespace
