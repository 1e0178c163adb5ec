' Owns the editor screen's shared state and builds its collaborators: fields, custom methods, data
' binder, business logic, controller and view, each of which takes this object and reaches the
' others through it. Initialise creates them once and runs the custom initialisation. ShowScreen
' then refreshes, binds Enter and Escape to Save and Cancel, sets initial values and marks the
' screen initialised. Refresh reloads controls when needed, reapplies permissions and state, and
' picks the focused control; errors in these steps set the abort flag and trigger
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common.Structures
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace StockLocation_MoveHandlingUnit.Editor
Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

#Region " Property Fields "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Stays False until ShowScreen finishes; while it is false, Refresh reloads the controls and
    ''' runs PostInitialise.
    ''' </summary>
    Public Property IsInitialised As Boolean

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult


    ''' <summary>
    ''' The constructor sets close-on-save; BusinessLogic.MainSaveButton_Click reads both flags to
    ''' choose between closing and reloading after a save.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

#End Region

#Region " Constructors "

    Public Sub New()
        IsInitialised = False

        IsCloseOnSave = True
        IsResetOnSave = False
    End Sub

#End Region

#Region " Screen Accessors "

    ''' <summary>
    ''' Typed as Object, so members such as ActiveControl and SelectNextControl are resolved at run
    ''' time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return DialogForm
        End Get
    End Property
#End Region

#Region " Property Accessors "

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

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares the focused control's name with the literal CancelButton.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Stores the spawn parameters, clears any earlier abort, sets the fixed dialog size and names,
    ''' then builds any collaborators that do not exist yet.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters
        IsInitialised = False

        MyBase.ClearAbortAndClose()


        DialogWidth = 420
        DialogHeight = 313
        ScreenName = "StockLocation_MoveHandlingUnit.Editor"
        ScreenTitle = "Move Handling Unit"

        Try
            ' The order matters: the Controller constructor wires events from Fields to
            ' BusinessLogic, so both must exist before it is built.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
            _customMethods.Initialise()         'Here to catch the custom resources that are needed from initialisation

        Catch csException As ScreenDataException
            SetAbortAndClose(csException, csException.Message, csException.ParameterText, csException.UserErrorMessage)
            Exit Sub
        Catch ex As Exception
            SetAbortAndClose(ex)
            Exit Sub
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .ParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .ParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CurrentLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .CurrentLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CurrentParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .CurrentParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()


        End With

    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed while the cached item is cleared, so no handlers fire for that
        ' change.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False

        Refresh()
        ' Setting AcceptButton and CancelButton lets Enter and Escape press Save and Cancel.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        DataBinder.SetControlInitialValues()
        ' This is set last, so the Refresh above still performed the full first-time reload.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

        Try


            ' Controls are reloaded on first show, when there are unsaved edits, or when
            ' SCREENDATA is not valid; otherwise the existing values stay.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

            Me.IsContentShowing = True
            If Not IsInitialised Then
                CustomMethodResult = _customMethods.PostInitialise()
                ' The field handlers only show a message, but any message from PostInitialise is
                ' treated as fatal and closes the screen.
                If CustomMethodResult.HasMessage Then
                    Throw New ScreenDataException(CustomMethodResult)
                End If

            End If

            ' Permissions are refreshed before RefreshState, which then resets and reapplies the
            ' Save button's permission after its modal type has been set.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)
            _businessLogic.RefreshState()


            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch csException As ScreenDataException
            SetAbortAndClose(csException, csException.Message, csException.ParameterText, csException.UserErrorMessage)
            Exit Sub

        Catch ex As Exception
            SetAbortAndClose(ex)
            Exit Sub

        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Focuses InitialControl when it is set; otherwise focus goes to the first tab stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        ' Uses Control.SelectNextControl with tab stops only, nested controls included, and
        ' wrap-around at both ends.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control; if that control is a
        ' NonMaskedTextBox, its selection is reset.
        Screen.SelectNextControl(Screen, True, True, True, True)

        If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

End Class
End Namespace
