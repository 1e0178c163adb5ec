' Coordinates the statement-approval editor dialog. Initialise checks the user's Client Invoices
' permission, then builds the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and
' View, each of which receives this object and reaches the others through its properties.
' ShowScreen clears the shared SCREENDATA cache items and calls Refresh. Refresh reloads controls
' through the DataBinder, runs the first-show PostInitialise hook, applies permissions and state
' through BusinessLogic, and sets focus. IsInitialised stays False until the end of the first
' ShowScreen, and while it is False a refresh resets every field. Failures go through
' SetAbortAndClose and can escalate to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Structures

Namespace ClientInvoice_StatementApproved.Editor

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False 'Reset screen after save

    ''' <summary>
    ''' Typed as Object, so calls made through Screen, such as ActiveControl, GetNextControl and
    ''' SelectNextControl, are resolved at run time against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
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

    Friend ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares by control name, so this is True only when the focused control is literally
            ' named "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property


    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' Cleared first so that the next ShowScreen and Refresh treat the screen as a first show
        ' and reset every field.
        Me.IsInitialised = False

        Me.ClearAbortAndClose()

        ' Form size
        Me.DialogWidth = 620
        Me.DialogHeight = 507

        ' Screen Name/Title
        Me.ScreenName = "ClientInvoice_StatementApproved.Editor"
        Me.ScreenTitle = "Statement Approval"

        'Screen Access 	
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            ' On denial the failure is recorded and the method returns before the Try, so no
            ' component is built and the Finally block below is not reached.
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        ' Each component is created only when its field is still Nothing, so a later Initialise on
        ' the same Configuration reuses the existing instances.
        Try

            'Instantiate Components
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' Order matters here: the Controller constructor subscribes Fields events to
            ' BusinessLogic handlers, so Fields and BusinessLogic must already exist.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            _customMethods.Initialise()


        Catch e As ScreenDataException

            Me.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

        Catch ex As Exception

            Me.SetAbortAndClose(ex)

        Finally

            ' Runs after either catch, so any abort recorded during construction is reported to
            ' the main form.
            If Me.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If

        End Try

    End Sub


    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .ApprovalMethodIDComboBox.ControlPermissions.ApplyPermissionType()
            .ApprovalMethodIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ApprovalNotesTextBox.ControlPermissions.ApplyPermissionType()
            .ApprovalNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .FileListBox.ControlPermissions.ApplyPermissionType()
            .FileListBox_Label.ControlPermissions.ApplyPermissionType()
            .StatementApprovedByContactIDComboBox.ControlPermissions.ApplyPermissionType()
            .StatementApprovedByContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_ClearListBoxButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub


    Public Overrides Sub ShowScreen()
        ' Events are suppressed while the shared cache items are cleared, then re-enabled before
        ' Refresh, which manages the flag itself during the reload.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.ApprovalMethodIDComboBox_CACHEITEM = Nothing
        SCREENDATA.StatementApprovedByContactIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        Me.Refresh()

        ' Pressing Enter in the dialog triggers the save button.
        Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl 'Set accept button

        ' IsInitialised becomes True only after the first full refresh, so later Refresh calls
        ' skip the field reset and the PostInitialise hook.
        Me.DataBinder.SetControlInitialValues()

        'screen is initialised now after first show
        Me.IsInitialised = True

    End Sub


    Public Overrides Sub Refresh()

        ' Controls are reloaded on first show, when the DataBinder is flagged dirty, or when
        ' SCREENDATA reports itself invalid; otherwise the current values are kept.
        Try

            'Initialise screen data
            If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

                _dataBinder.RefreshControls()

            End If

            Me.IsContentShowing = True

            If Not Me.IsInitialised Then
                ' A validation message is shown and the dialog closes through ValidateAndClose.
                ' Any other message becomes a ScreenDataException, which the catch below turns
                ' into an abort. In both cases the rest of Refresh is skipped.
                CustomMethodResult = _customMethods.PostInitialise()
                If CustomMethodResult.HasMessage Then
                    If CustomMethodResult.IsValidation Then
                        MessageBoxHelper.ShowOK(CustomMethodResult.Message)
                        Me.ValidateAndClose()
                    Else
                        Throw New ScreenDataException(CustomMethodResult)
                    End If
                    Exit Sub
                End If
            End If

            ' Permissions are applied with the Initialise interaction type before the header
            ' subtitle and business state are set.
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Initialise)
            Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()
            _businessLogic.RefreshState()

            Me.SelectInitialControl()

            If APSV.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

        Catch e As ScreenDataException

            Me.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

        Catch ex As Exception

            Me.SetAbortAndClose(ex)

        Finally

            ' Validation closes are excluded, so a validation message shown to the user does not
            ' also raise a critical screen error.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If

        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function


    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub


    Public Overrides Sub SelectInitialControl()


        ' An explicit InitialControl takes priority; otherwise focus goes to the first tab stop.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.[Select]()
        Else
            Me.SelectFirstControl()
        End If


    End Sub


    ''' <summary>
    ''' Walks the tab order from currentControl, skips controls whose TabStop is False, and returns
    ''' the first tab stop, or Nothing at the end of the order. currentIndex defaults to 0 and
    ''' counts the calls. With the default limit of 50, at most 50 controls are examined: the call
    ''' that would raise the count to 51 returns Nothing, which bounds the recursion.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = Nothing, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If (currentIndex > limit) Then Return Nothing
        Dim ctl As Control = Screen.GetNextControl(currentControl, isForward)
        If (Not ctl Is Nothing) Then
            If (Not ctl.TabStop) Then
                Return GetNextControl(ctl, isForward, currentIndex, limit)
            Else
                Return ctl
            End If
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Passes tabStopOnly, nested and wrap as True, so selection skips controls that are not tab
    ''' stops, enters containers, and wraps past the last control.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub


    ''' <summary>
    ''' Starting from the form itself selects its first tab stop; if that is a NonMaskedTextBox, its
    ''' text selection is reset.
    ''' </summary>
    Friend Sub SelectFirstControl()
        Screen.SelectNextControl(Screen, True, True, True, True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

End Class

End Namespace
