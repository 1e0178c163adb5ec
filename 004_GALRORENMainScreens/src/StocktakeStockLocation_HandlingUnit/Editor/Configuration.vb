' Builds and runs the dialog that adds a handling-unit stock location to a stocktake. Initialise
' checks the Stocktake permission, then creates Fields, DataBinder, BusinessLogic, Controller and
' View, each handed this configuration. The order matters because the Controller constructor reads
' Fields and BusinessLogic to attach handlers. ShowScreen clears the cached screen data, calls
' Refresh and only then marks the screen initialised. Refresh reloads controls through the
' DataBinder on first show, when the binder is dirty or when the screen data is invalid, and then
' refreshes permissions, state and focus. Any failure during set-up or refresh is passed to
' SetAbortAndClose.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Framework
Imports GALROREN.Common.Helpers


Namespace StocktakeStockLocation_HandlingUnit.Editor

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder

    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ' Screen Parameters
    Public Property SpawnParameters As SpawnParameters

    ' Screen Parameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' DialogForm is returned as Object, so the ActiveControl, GetNextControl and SelectNextControl
    ''' calls made on Screen are resolved at run time.
    ''' </summary>
    Friend Overloads ReadOnly Property Screen() As Object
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

    Friend ReadOnly Property Fields As Fields
        Get
            ' Initialise stores a New Fields(Me) in the base _fields, so this cast gives the
            ' screen-specific controls; any other stored type would make DirectCast throw.
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control's Name is exactly "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal SpawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = SpawnParameters
        ' Clearing the flag makes the next Refresh reload the controls and makes RefreshControls
        ' reset every field to its default.
        IsInitialised = False

        ClearAbortAndClose()

        DialogWidth = 420
        DialogHeight = 284
        ScreenName = "StocktakeStockLocation_HandlingUnit.Editor"
        ScreenTitle = "Add Stock Cages to Stocktake"

        'Permission Security Check
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for {"Stocktake"} Security Group", "You do not have permission to access to this screen")
            ' Returns before any helper objects are built, so a denied user never gets Fields,
            ' binder or handlers.
            Return
        End If

        Try
            ' Each helper is created only when it is still Nothing, so a repeat Initialise reuses
            ' the instances and the Controller does not attach its handlers a second time.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' Must follow Fields and BusinessLogic, whose members the Controller constructor wires
            ' together.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Runs after either catch, so both kinds of set-up failure report a critical screen
            ' error.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .HandlingUnitStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .HandlingUnitStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockCageCountTextBox.ControlPermissions.ApplyPermissionType()
            .StockCageCountTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StocktakeIDComboBox.ControlPermissions.ApplyPermissionType()
            .StocktakeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            ' BUTTONS
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' Events are suppressed while the cached record and the combo list cache are cleared.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.StocktakeIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so Refresh always runs RefreshControls on first show.
        Refresh()

        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

        _dataBinder.SetControlInitialValues()
        ' Set last, so that later refreshes skip the default reset and reload only when dirty or
        ' invalid.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

        Try
            ' Reloads when the screen is not yet initialised, when the binder is dirty or when
            ' SCREENDATA is not valid; otherwise the loaded values are kept.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            ' SHOW SCREEN CONTENT CONTROLS
            IsContentShowing = True
            'Incorporating checking for dependency validation status before refreshing the permission
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataBinding)
            _businessLogic.RefreshState()
            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Unlike Initialise, a critical error is raised only when IsNotValidation also holds.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Finds the next control in tab order and skips any control without TabStop by calling itself
    ''' again. currentIndex counts the calls: the first call makes it 1, and a call that pushes it
    ''' past limit (51 with the default) returns Nothing. This stops an endless search when no tab
    ''' stop is reachable.
    ''' </summary>
    Friend Function GetNextControl(
                                ByVal currentControl As Control, ByVal isForward As Boolean,
                                Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return Me.GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
        End If

        Return nextControl

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Wrap is on, so moving past the last tab stop returns to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            ' A text box that receives focus this way has its selection reset.
            DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

End Class

End Namespace
