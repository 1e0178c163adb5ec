' Builds and drives the sales order selector dialog, owning the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View objects that all share this instance. Initialise creates
' them, ShowScreen resets the cached grid data and runs Refresh, and Refresh loads control values
' and filters on the first pass, then reloads the grid when it is stale. IsInitialised stays False
' through that first Refresh, which lets DataBinder and CustomMethods tell the first load from
' later refreshes.
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Structures
Imports GALROREN.Main
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base

Namespace SalesOrder.Selector
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Raised only for the duration of RefreshTabFilters_MainTab inside Refresh. That method traps
    ''' its own exceptions, so the flag is lowered again even when the filter load fails.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
    Public Property MainTab_IsInitialised As Boolean = False
    ''' <summary>
    ''' Set True by CustomMethods.PostInitialise; it makes Refresh_Grid enable the grid and query
    ''' even with no search text or order ID.
    ''' </summary>
    Public Property IsDisplayOnLoad As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    Public ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    Friend Property CustomMethodResult As ICustomMethodResult

    Friend Overloads ReadOnly Property Screen As Object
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

    Friend Overloads ReadOnly Property Fields As Fields
        Get
            Return CType(MyBase.Fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property View As View
        Get
            Return _view
        End Get
    End Property

    ''' <summary>
    ''' The collaborators are created in a fixed order: Fields, CustomMethods, DataBinder and
    ''' BusinessLogic all exist before Controller, whose constructor attaches handlers to Fields
    ''' controls and BusinessLogic methods, and View comes last. Each is created only when missing,
    ''' so a repeat Initialise reuses the same objects and does not attach handlers a second time.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParams As ISpawnParameters)
        Me.SpawnParameters = spawnParams

        IsInitialised = False
        MainTab_IsInitialised = False

        ClearAbortAndClose()

        DialogWidth = 920
        DialogHeight = 476

        ScreenName = "SalesOrder.Selector"
        ScreenTitle = "Select Consignment Order"
        Try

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
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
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
    ''' The cached grid data and the grid rows are emptied before Refresh, so Grid_Data is invalid
    ''' and the grid gets reloaded. IsInitialised turns True only after this first Refresh, so the
    ''' control and filter load runs once per showing. Assigning CancelButton makes the Escape key
    ''' click the cancel button.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        Grid_Data.CacheItem = Nothing
        Fields.Grid.Clear()
        Refresh()
        IsInitialised = True

        DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl


    End Sub

    Public Overrides Sub Refresh()

        Try

            IsContentShowing = True
            '--------------------------------------------
            ' Load Control Data Sources
            '--------------------------------------------
            If Not IsInitialised Then
                ' The order matters: controls take the spawn order ID first, then filters, and
                ' then PostInitialise sets IsDisplayOnLoad, which Refresh_Grid reads below. The
                ' result of PostInitialise is not checked.
                _dataBinder.RefreshControls()
                IsScreenTabFilterRefreshInProgress = True
                _dataBinder.RefreshTabFilters_MainTab()
                IsScreenTabFilterRefreshInProgress = False

                _customMethods.PostInitialise()

            End If

            If Not Fields.Grid.IsInitialised Then
                Fields.Grid.Initialise()
            End If
            '-----------------------------------------------
            ' Reload Grid Data as required
            '-----------------------------------------------
            If Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_Data.IsValid Then
                ' The grid is reloaded on the first pass, when the grid is marked dirty, or when
                ' the cached data is no longer valid. Refresh_Grid may throw ScreenDataException,
                ' which the handlers below catch.
                If IsContentShowing Then
                    _dataBinder.Refresh_Grid()
                End If
            End If

            SelectInitialControl()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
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
        ' Passing the dialog itself as the starting control, with wrap on, focuses the first
        ' tab-stop control in the dialog, nested controls included.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
