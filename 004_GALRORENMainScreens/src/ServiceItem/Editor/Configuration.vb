' Drives a dialog for editing a service step. Initialise checks the user's access to the "Service
' Contracts" security group. It then creates the screen's fields, data binder, business logic,
' controller and view, handing each this configuration. ShowScreen must follow Initialise: it
' clears the cached data items, refreshes, wires the save button and sets initial values. Refresh
' reloads controls only when needed, then reapplies permissions, the subtitle, the state and the
' focus. Any failure goes through SetAbortAndClose, and an abort is reported to
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace ServiceItem.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Kept from Initialise so the other components can read what the screen was opened with.
    ''' </summary>
    Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean = True

    Friend Property IsResetOnSave As Boolean = False

    Friend ReadOnly Property Screen
        Get
            Return Me.DialogForm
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

    Friend ReadOnly Property Fields() As Fields
        Get
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' True when the control holding focus is named "CancelButton", whatever its type.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' Reset so that the first Refresh after Initialise always reloads the controls. ShowScreen
        ' sets it back to True at the end.
        Me.IsInitialised = False

        ' Clears any abort flag left over from an earlier run, so the Finally block below reacts
        ' only to failures in this call.
        Me.ClearAbortAndClose()

        Me.DialogWidth = 520
        Me.DialogHeight = 429
        Me.ScreenName = "ServiceItem.Editor"
        Me.ScreenTitle = "Service Step"

        ' A denied user leaves before the Try block, so none of the components are built and the
        ' Finally block never runs.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Service Contracts") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then

            Me.AccessDenied(
                logMessage:=($"User has Access Denied permission for {"Service Contracts"} Security Group"),
                userMessage:="You do not have permission to access to this screen",
                caller:="Initialise"
            )

            Exit Sub

        End If

        Try

            ' Each component is built only if it does not exist yet. Calling Initialise again
            ' reuses the existing instances instead of replacing them.
            If _fields Is Nothing Then _fields = New Fields(Me)

            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

            If _controller Is Nothing Then _controller = New Controller(Me)

            If _view Is Nothing Then _view = New View(Me)

        Catch ex As Common.Structures.ScreenDataException

            Me.SetAbortAndClose(ex:=ex, message:=ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage, NAME_OF_METHOD:="Initialise")

        Catch ex As Exception

            Me.SetAbortAndClose(ex:=ex, NAME_OF_METHOD:="Initialise")

        Finally

            ' The Finally block runs after success too, but it reports only when one of the Catch
            ' blocks set the abort flag.
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    ''' <summary>
    ''' Applies the stored permission type to every editable control and its label, and to the save
    ''' and delete buttons.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            .HasSoftwareCodeCheckBox.ControlPermissions.ApplyPermissionType()
            .HasSoftwareCodeCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsAutoDestructionApprovedOnCriticalFailCheckBox.ControlPermissions.ApplyPermissionType()
            .IsAutoDestructionApprovedOnCriticalFailCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsTestResultDiffCheckBox.ControlPermissions.ApplyPermissionType()
            .IsTestResultDiffCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .MaxTestResultDiffTextBox.ControlPermissions.ApplyPermissionType()
            .MaxTestResultDiffTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MinTestResultDiffTextBox.ControlPermissions.ApplyPermissionType()
            .MinTestResultDiffTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ServiceItemNameTextBox.ControlPermissions.ApplyPermissionType()
            .ServiceItemNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ServiceItemTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .ServiceItemTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoiceLineTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .InvoiceLineTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' The cached items are cleared while the shared suppress-events flag is raised. The flag
        ' is lowered before Refresh, so the refresh's own updates run normally.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.ServiceItemTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        Refresh()

        ' Makes the Enter key on the dialog press the save button.
        DirectCast(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        _dataBinder.SetControlInitialValues()

        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            ' Controls are reloaded when any one of three holds: the screen is not yet
            ' initialised, the binder has unsaved changes, or the screen data is invalid. If the
            ' screen is initialised, clean and valid, the current control values are kept.
            If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

            Me.IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            Me.Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

            _businessLogic.RefreshState()

            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As Common.Structures.ScreenDataException

            Me.SetAbortAndClose(ex:=ex, message:=ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage, NAME_OF_METHOD:="Refresh")

        Catch ex As Exception

            Me.SetAbortAndClose(ex:=ex, NAME_OF_METHOD:="Refresh")

        Finally

            ' Unlike Initialise, an abort here is reported only when IsNotValidation is also set.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen

    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectInitialControl()

        ' A preset initial control wins. Otherwise focus goes to the first tab stop.
        If Me.InitialControl IsNot Nothing Then

            Me.InitialControl.Focus()

            Me.InitialControl.Select()

        Else

            SelectFirstControl()

        End If

    End Sub

    ''' <summary>
    ''' Steps through the tab order and recursively skips controls whose TabStop is False. The limit
    ''' bounds the steps. For example, from X where A has TabStop False and B has TabStop True: the
    ''' index becomes 1 at A, the call recurses, the index becomes 2, and B is returned. Nothing
    ''' comes back after more than 50 steps, or when there is no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

        currentIndex += 1

        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then

            Return GetNextControl(nextControl, isForward, currentIndex, limit)

        End If

        Return nextControl

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

        ' Wraps past the last control and includes nested children, so a next control is found
        ' from anywhere.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the dialog itself selects its first tab-stop control. A plain text box
        ' there then has its selection reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

    End Sub

End Class
End Namespace
