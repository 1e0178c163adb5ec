Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace ExcelImport_DestructionApproval.Editor
''' <summary>
''' Coordinates the import dialog: builds the helper objects, checks the Destruction Approval
''' permission, and drives initialise, show and refresh for one client.
''' </summary>
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#Region "Screen Properties"

    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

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

    Friend ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Matches the Name given to MainCancelButton in Fields, so renaming either one breaks
            ' this check.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Overrides Sub Initialise(spawnParams As ISpawnParameters)

        ' Kept so that DataBinder can read ClientID from it on the first refresh.
        SpawnParameters = spawnParams

        'Prevents any unnecessary recalculations
        IsInitialised = False

        'Clear any errors that have occured from previous initialisation.
        ClearAbortAndClose()

        'Required explicitly for non-data Screens.
        DialogWidth = 420
        DialogHeight = 226

        'Set the ScreenName Identifier - this value appears in the screen heading.
        ScreenName = "ExcelImport_DestructionApproval.Editor"

        'Set the Screen Title - this value is used as the title of the message if a Critical Error Occurs
        ScreenTitle = "Import Destruction Approval File"

        'Test the Permissions and if no permission then raise AccessDenied Error and return (Don't terminate without raising AccessDenied Error).
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Destruction Approval", False) = PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Destruction Approval"), "You do not have permission to access to this screen", "Initialise")
            ' Returning before the Try means no helper objects are built on this call, so the
            ' screen is never shown.
            Exit Sub
        End If

        Try

            'Initialise Objects for a Screen only if they are not already initialised - this allows the screen to persist on the Docking Manager - So each screen will default to its last setting when restored by the User.
            If _fields Is Nothing Then _fields = New Fields(Me)
            'Note Initialise additional custom fields in the fields object.
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' Controller must come after Fields and BusinessLogic, because its constructor
            ' attaches handlers to both and would fail if either were still Nothing.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            'Initialise all the Custom methods here (if any) - make sure its AFTER all the above, but BEFORE the ViewForm Screen is generated.
            _customMethods.Initialise()

        Catch screenException As ScreenDataException
            ' ScreenDataException carries the user-facing message and parameter text. Any other
            ' exception is passed on with only the exception itself.
            SetAbortAndClose(screenException, screenException.Message, screenException.ParameterText, screenException.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Finally runs after success or failure, so a caught error still unloads the screen.
            If IsAbortAndClose Then
                'If a critical error is raised in the code above, we should not open the screen. Lets ask the parent Form to unload the screen gracefully.
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

#End Region

#Region "App Permissions"

    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

#End Region

#Region "Screen (View) Methods"

    Public Overrides Sub ShowScreen()

        ' Clearing the cache makes SCREENDATA.IsValid return False, so the Refresh below always
        ' reloads the client data. Events are suppressed so that the clear raises no data events.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False

        Refresh()

        'Set the Buttons FORM Properties
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        ' Replaces the "&Save" caption set in Fields, so this button acts as the file picker and
        ' Enter triggers it.
        Fields.MainSaveButton.Caption = "Select File"

        'Set the controls initial values in the underlying controls (only set cached data fields)
        DataBinder.SetControlInitialValues()

        'Set Configuration is initialised to true
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            'Refresh screen if not yet initialised OR Underlying DataBinder object is dirty OR screen cache is not valid
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
            IsContentShowing = True
            ' Runs only on the first refresh, because ShowScreen sets IsInitialised to True only
            ' after calling Refresh.
            If Not IsInitialised Then _businessLogic.PostInitialise_Action()

            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.View, Nothing)

            'Visible screen refresh actions below this line (screen title and subtitle data)

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

            _businessLogic.RefreshState()
            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch screenException As ScreenDataException
            SetAbortAndClose(screenException, screenException.Message, screenException.ParameterText, screenException.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Unlike Initialise, the screen is unloaded here only when IsNotValidation is also
            ' true.
            If IsAbortAndClose AndAlso IsNotValidation Then
                'If a critical error is raised in the code above, we should not open the screen. Lets ask the parent Form to unload the screen gracefully.
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function

#End Region

#Region "Form Events"

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region "Screen Administration Methods"

    Public Overrides Sub SelectInitialControl()

        'Override the default control selection for this screen
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If

    End Sub

    ''' <summary>
    ''' Skips controls whose TabStop is off by recursing. Each call adds one to currentIndex, so
    ''' with the default limit of 50 the 51st call returns Nothing instead of recursing further.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        currentIndex += 1

        If currentIndex > limit Then Return Nothing

        Dim retVal As Control = Screen.GetNextControl(currentControl, isForward)
        If retVal IsNot Nothing AndAlso Not retVal.TabStop Then
            retVal = GetNextControl(retVal, isForward, currentIndex, limit)
        End If

        Return retVal

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' The three True arguments are tabStopOnly, nested and wrap, so selection wraps from the
        ' last control back to the first.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()

        'Select the first Control
        Screen.SelectNextControl(Screen, True, True, True, True)

        ' Only NonMaskedTextBox has ResetSelection, so other kinds of control are left as they
        ' are.
        If TypeOf (Screen.ActiveControl) Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()

    End Sub

#End Region

End Class

#Region "Screen State"

Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
        ' Auto-implemented ReadOnly properties can only be set through their underscore backing
        ' fields, which is done here in the constructor.
        _Add = Add
        _Edit = Edit
    End Sub
End Structure

#End Region

End Namespace
