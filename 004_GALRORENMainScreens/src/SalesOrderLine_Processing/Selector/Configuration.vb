' Wires the selector dialog together and drives its lifecycle. Initialise resets the flags and
' sets the dialog size and title. It then creates fields, custom methods, data binder, business
' logic, controller and view, in that order, because the controller's constructor attaches field
' events to business-logic handlers. ShowScreen clears the cached grid data and calls Refresh. On
' first showing, Refresh loads the controls and runs PostInitialise. It then initialises the grid,
' reloads it when needed and puts focus on the first tab stop. Failures in Initialise and Refresh
' set the abort flag and raise a critical screen error.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Constants.SPX

Namespace SalesOrderLine_Processing.Selector

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each part is created only when still Nothing, so repeated Initialise calls keep the same
        ''' objects and the controller attaches its handlers once.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Property MainTab_IsInitialised As Boolean = False
        ''' <summary>
        ''' Decides whether Refresh_Grid queries when there is no search text and no ID;
        ''' PostInitialise sets it False when auto-select is on.
        ''' </summary>
        Public Property IsDisplayOnLoad As Boolean = True

        Public Shadows Property SpawnParameters As SpawnParameters

        Public Shadows ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        Friend Shadows Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

        Friend Shadows ReadOnly Property Screen As Object
            Get
                Return DialogForm
            End Get
        End Property

        Friend Shadows ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend Shadows ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return CType(MyBase.Fields, Fields)
            End Get
        End Property

        Friend Shadows ReadOnly Property View As View
            Get
                Return _view
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' The caller must pass this screen's SpawnParameters type; this cast runs before the
            ' Try block.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Clearing IsInitialised makes the next Refresh reload the controls from the spawn
            ' parameters and rerun PostInitialise.
            IsInitialised = False

            MainTab_IsInitialised = False

            ClearAbortAndClose()

            DialogWidth = 993
            DialogHeight = 476

            ScreenName = "SalesOrderLine_Processing.Selector"
            ScreenTitle = "Consignment Asset for Processing"

            Try

                If _fields Is Nothing Then

                    _fields = New Fields(Me)

                End If

                If _customMethods Is Nothing Then

                    _customMethods = New CustomMethods(config:=Me)

                End If

                If _dataBinder Is Nothing Then

                    _dataBinder = New DataBinder(configuration:=Me)

                End If

                If _businessLogic Is Nothing Then

                    _businessLogic = New BusinessLogic(config:=Me)

                End If

                If _controller Is Nothing Then

                    _controller = New Controller(config:=Me)

                End If

                If _view Is Nothing Then

                    _view = New View(config:=Me)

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

                .SearchTextBox.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
                .MainClearButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' Clearing the cache and the grid keeps data from a previous showing off screen before
            ' Refresh queries again.
            Grid_DATA.CacheItem = Nothing

            Fields.Grid.Clear()

            Refresh()

            ' Set only after Refresh, so that first Refresh still sees IsInitialised False and
            ' runs its first-time branches.
            IsInitialised = True

            ' With the form's CancelButton assigned, Escape clicks Cancel, which sets DialogResult
            ' to Cancel.
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        End Sub

        Public Overrides Sub Refresh()

            Try

                IsContentShowing = True

                If Not IsInitialised Then

                    _dataBinder.RefreshControls()

                    _customMethods.PostInitialise()

                End If

                If Not Fields.Grid.IsInitialised Then

                    Fields.Grid.Initialise()

                End If

                ' On first showing IsInitialised is False, so the grid always loads. Later Refresh
                ' calls reload only when the grid is dirty or the cached data is no longer valid.
                If Not IsInitialised OrElse
                  Fields.Grid.IsDirty OrElse
                  Not Grid_DATA.IsValid() Then

                    If IsContentShowing Then

                        _dataBinder.Refresh_Grid()

                    End If

                End If

                SelectInitialControl()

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

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            Return _view.CreateScreen()

        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectInitialControl()

            SelectFirstControl()

        End Sub

        Friend Sub SelectFirstControl()

            ' Screen is typed Object, so this call is late bound; this file does not turn Option
            ' Strict on.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

    End Class

End Namespace
