' Holds the screen configuration for the client invoice group editor and owns its parts: fields,
' custom methods, data binder, business logic, controller and view. Initialise checks access, then
' creates each part once. Order matters, because the Controller's constructor wires events on
' Fields to BusinessLogic. ShowScreen clears cached combo data, refreshes, sets the Enter button
' and initial values, then marks the screen initialised. Refresh reloads controls only when
' uninitialised or dirty, then recomputes button permissions. Shared flags such as IsInitialised,
' the abort state and the close/reset-on-save pair are what BusinessLogic reads and changes to
' decide what happens after a save.
Namespace ClientInvoice_ClientInvoiceGroup.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Each part is created in Initialise only if still Nothing, so repeated Initialise calls reuse
    ''' the same instances and handlers.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ' Configuration objects

    Private _SpawnParameters As SpawnParameters

    ' Custom Method Result

    Private _CustomMethodResult As Common.Structures.ICustomMethodResult

    ' Close/ Reset on Save

    Private _IsCloseOnSave As Boolean
    Private _IsResetOnSave As Boolean

    ''' <summary>
    ''' By default a successful save closes the dialog rather than resetting and refreshing it.
    ''' </summary>
    Public Sub New()
        Me._IsCloseOnSave = True
        Me._IsResetOnSave = False
    End Sub

    'Properties

#Region "SpawnParameters"

    Public Property SpawnParameters() As SpawnParameters
        Get
            Return Me._SpawnParameters
        End Get
        Set(ByVal value As SpawnParameters)
            Me._SpawnParameters = value
        End Set
    End Property

#End Region 'SpawnParameters

#Region "CustomMethodResult"

    Friend Property CustomMethodResult() As GALROREN.Common.Structures.ICustomMethodResult
        Get
            Return Me._CustomMethodResult
        End Get
        Set(ByVal value As GALROREN.Common.Structures.ICustomMethodResult)
            Me._CustomMethodResult = value
        End Set
    End Property

#End Region 'CustomMethodResult

    Friend Property IsCloseOnSave() As Boolean
        Get
            Return Me._IsCloseOnSave
        End Get
        Set(ByVal value As Boolean)
            Me._IsCloseOnSave = value
        End Set
    End Property

    Friend Property IsResetOnSave() As Boolean
        Get
            Return Me._IsResetOnSave
        End Get
        Set(ByVal value As Boolean)
            Me._IsResetOnSave = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object, so calls such as ActiveControl and SelectNextControl on it are resolved
    ''' late, at run time, against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return Me.DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return Me._businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return Me._dataBinder
        End Get
    End Property

    Friend ReadOnly Property Fields() As Fields
        Get
            Return CType(Me._fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' True only when the focused control on the dialog is named "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return Me._customMethods
        End Get
    End Property

#Region "Overrides"

#Region "Initialise"

    Public Overrides Sub Initialise(ByVal parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        ' Parameters are stored first, so they are in place even when access is denied below.
        Me.SpawnParameters = parameters

        ' Clearing both flags lets a reused configuration start over: ShowScreen's Refresh then
        ' reloads all controls, and old abort state cannot trigger the critical error path.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        Me.DialogWidth = 420
        Me.DialogHeight = 255

        Me.ScreenName = "ClientInvoice_ClientInvoiceGroup.Editor"
        Me.ScreenTitle = "Add Invoice Group Invoice(s)"

        ' A "Client Invoices" permission of Access Denied stops here, before any screen parts are built.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then

            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"),
                            "You do not have permission to access to this screen",
                            "Initialise")

            ' After a denial no parts are created, so the Fields, DataBinder and BusinessLogic
            ' properties stay Nothing.
            Exit Sub

        End If

        Try

            ' Creation order matters: Controller's constructor reads Fields and BusinessLogic to
            ' attach handlers, and View is built last.
            If Me._fields Is Nothing Then Me._fields = New Fields(Me)
            If Me._customMethods Is Nothing Then Me._customMethods = New CustomMethods(Me)
            If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
            If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
            If Me._controller Is Nothing Then Me._controller = New Controller(Me)
            If Me._view Is Nothing Then Me._view = New View(Me)


            ' Custom initialisation runs only after every part exists.
            Me._customMethods.Initialise()

        Catch ex As Common.Structures.ScreenDataException

            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            Me.SetAbortAndClose(ex)
        Finally
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

#End Region 'Initialise

#Region "Apply Initial Permissions"

    ''' <summary>
    ''' Applies the stored permissions to the two combo boxes, their labels and the Save button; the
    ''' Cancel button is not in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientInvoiceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
            .ClientInvoiceGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

#End Region 'Apply Initial Permissions

#Region "Show Screen"

    Public Overrides Sub ShowScreen()

        ' Cached combo data from an earlier showing is dropped with events suppressed, before
        ' Refresh loads the controls.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still False at this point, so Refresh reloads every control.
        Me.Refresh()

        ' Makes Enter press the Save button on this dialog.
        Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        Me.DataBinder.SetControlInitialValues()

        ' Set last, so later Refresh calls reload controls only when the data is dirty or a save
        ' path has cleared this flag again.
        Me.IsInitialised = True

    End Sub

#End Region 'Show Screen

#Region "Refresh"

    Public Overrides Sub Refresh()

        ' HOW TO DETERMINE WHETHER A CONTROL NEEDS CHECKING:
        ' -------------------------------------------------

        ' All controls are checked when switching to the form (Refresh)
        ' To keep with our DB ethic and User Experience, code a search for every user interaction that
        '   alters the information you need to check during form stagnation (without clicking)

        ' So if you don't cause control needing to check during form stagnation, no need to check it when switching to the form (Refresh)

        ' Basically, do we need to check a control when switching to the form (Refresh)?
        ' A: Does this control change relative to controls other than itself?
        ' B: Do other controls change relative to this control or itself?

        ' IF (A) - then check it when switching to the form (Refresh)
        ' IF (B) - DO NOT check it when switching to the form (Refresh)

        Try


            ' For example: the first show has IsInitialised False, so controls reload; a later
            ' refresh of a clean screen skips the reload; after a save that clears IsInitialised,
            ' controls reload again.
            If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty Then

                Me._dataBinder.RefreshControls()

            End If

            Me.IsContentShowing = True

            ' Permissions are recomputed on every refresh, whether or not the controls were
            ' reloaded.
            Me._businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Started)


            Me.SelectInitialControl()

            ' Refreshes the main menu items only when the shared IsRefreshMenuCount setting is on.
            If Common.Helpers.APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As Common.Structures.ScreenDataException

            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            Me.SetAbortAndClose(ex)
        Finally

            ' Unlike the other handlers, this one reports the abort only when IsNotValidation is
            ' also true.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If

        End Try

    End Sub

#End Region 'Refresh

#Region "GetScreenView"

    ''' <summary>
    ''' The layout panel comes from the View part built in Initialise.
    ''' </summary>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return Me._view.CreateScreen

    End Function

#End Region 'GetScreenView

#Region "KeyDown"

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

        Me._businessLogic.KeyDown(key)

    End Sub

#End Region 'KeyDown

#Region "SelectInitialControl"

    ''' <summary>
    ''' A set InitialControl gets focus; otherwise the first tab stop on the screen is selected.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        If Not Me.InitialControl Is Nothing Then

            Me.InitialControl.Focus()
            Me.InitialControl.Select()

        Else

            Me.SelectFirstControl()

        End If

    End Sub

#End Region 'SelectInitialControl

#End Region 'Overrides

#Region "Generic Subroutines"

#Region "Tab Scrolling"

#Region "GetNextControl"

    ''' <summary>
    ''' Walks from currentControl in the given direction and skips controls whose TabStop is False
    ''' through recursion. currentIndex counts the steps: a call starting at 0 becomes step 1, and
    ''' step 51 returns Nothing, so a long run of non-tab-stop controls ends without an answer.
    ''' Nothing is also returned when the form has no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control

        currentIndex = currentIndex + 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim nextControl As System.Windows.Forms.Control = CType(Me.Screen.GetNextControl(currentControl, isForward),
                                                                System.Windows.Forms.Control)

        If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
            Return nextControl
        End If

    End Function

#End Region 'GetNextControl

    ''' <summary>
    ''' The three True arguments limit the move to tab stops, include nested child controls and wrap
    ''' from the last control to the first, or the reverse.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)

        Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the form itself selects its first tab stop; a NonMaskedTextBox landed on
        ' then has its selection reset.
        Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
        If TypeOf (Me.Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region 'Tab Scrolling

#End Region 'Generic Subroutines

End Class
End Namespace
