' Owns the Event Log editor's lifetime and wires its parts together. Initialise checks the Data
' Admin permission and builds Fields, DataBinder, BusinessLogic, Controller and View. ShowScreen
' clears the shared screen data and forces a first load, and Refresh reloads controls only when
' needed before re-applying focus and traffic-light colours. Errors in these steps are recorded
' with SetAbortAndClose and reported through MainForm.ScreenCriticalError. It also offers
' tab-order helpers that work on the dialog form.
Option Explicit On

Imports GALROREN.Common.Debug
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Structures.Public
Imports GALROREN.Common.WinForms.Base
Imports GALROREN.Common.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security.Helpers
Imports GALROREN.Common.WinForms.Controls.Grids.Base
Imports GALROREN.Common.WinForms.Forms
Imports GALROREN.Common.WinForms.Security.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Controls.Interfaces

Namespace EventLog.Editor

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#Region "Configuration Properties"

    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False


    ''' <summary>
    ''' Typed as Object, so members such as ActiveControl and GetNextControl are resolved at run
    ''' time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return DialogForm ' cast to screen instance if required to access screen members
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
            Return CType(_fields, Fields)
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' "CancelButton" is the Name that Fields gives MainCancelButton, so this is true when
            ' the close button has focus.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
#End Region


    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' Clearing IsInitialised here makes the next Refresh reset the fields and reload from
        ' SpawnParameters.
        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 705
        ScreenName = "EventLog.Editor"
        ScreenTitle = "Event Log"


        ' does user have access to this screen?
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Data Admin") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            ' Returns before any component is created, so on access denial Fields, DataBinder and
            ' the rest stay Nothing.
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Data Admin"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try

            ' instantiate screen components
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If IsAbortAndClose() Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub
    Public Overrides Sub ApplyInitialPermissions()

        'apply user design permissions
        With Fields
            .CompositeEventStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            .CompositeEventStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .JobDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
            .JobDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        End With

    End Sub
    Public Overrides Sub ShowScreen()

        ' bind data to controls, set initial values, populate dropdowns etc
        WFSV.IsSuppressEvents = True
        ' Events are suppressed while the shared cache is cleared; with the cache empty and
        ' IsInitialised still False, the Refresh below always runs RefreshControls, so the first
        ' display loads fresh data.
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False
        Refresh()

        DataBinder.SetControlInitialValues()
        ' Set only after the first load, so later refreshes reload only when the data is dirty or
        ' the cache is no longer valid.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        ' refresh screen and related data bindings
        Try

            ' Example: on a later refresh with IsDirty False and an expired cache, IsValid clears
            ' the cache and returns False, so the controls are reloaded; with a live cache nothing
            ' is reloaded.
            If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                DataBinder.RefreshControls()
            End If
            IsContentShowing = True
            SelectInitialControl()
            BusinessLogic.ApplyTrafficLight()


            If APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Unlike Initialise, the critical-error screen is shown here only when IsNotValidation
            ' also holds.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub
    Public Overrides Function GetScreenView() As LayoutPanel
        ' return instance of main screen panel
        Return _view.CreateScreen()
    End Function
    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub
    Public Overrides Sub SelectInitialControl()
        ' set focus on the initial control
        If Not InitialControl Is Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub
    ''' <summary>
    ''' Skips controls without a tab stop by recursing. After limit steps, 50 by default, it returns
    ''' Nothing, so a chain with no tab stops cannot recurse forever. Every step moves in the
    ''' direction given by isForward.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control
        currentIndex += 1
        ' With the default limit of 50, the first call raises currentIndex to 1, so up to 50
        ' lookups run and the 51st call returns Nothing without asking the form.
        If currentIndex > limit Then Return Nothing
        Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        ' A Nothing result from the form ends the chain and is returned as is.
        If Not nextControl Is Nothing AndAlso nextControl.TabStop = False Then
            Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
        Else
            Return nextControl
        End If
    End Function
    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        ' Unlike GetNextControl, this leaves tab-stop skipping to the form and wraps from the last
        ' control back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub


End Class
End Namespace
