' Sets up and drives the failure category editor screen. Initialise checks the user's permission,
' then creates the Fields, DataBinder, BusinessLogic, Controller and View parts, each given this
' object so they share state through it. ShowScreen must follow Initialise: it clears the cached
' record, calls Refresh, and only then marks the screen initialised. Refresh has the DataBinder
' reload controls when needed, then has BusinessLogic apply permissions and state before focus is
' set. Errors in Initialise or Refresh go to SetAbortAndClose and may be reported through
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace FailureCategory.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Private _SpawnParameters As SpawnParameters

    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults: close the screen after a save and do not reset it.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False
    ''' <summary>
    ''' Declared without a type, so it is Object and member calls on it such as GetNextControl and
    ''' ActiveControl are late-bound against DialogForm.
    ''' </summary>
    Friend ReadOnly Property Screen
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
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Matches the focused control by its name only, so any control named "CancelButton" counts.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    ''' <summary>
    ''' IsInitialised is reset to False so the next Refresh makes DataBinder.RefreshControls clear
    ''' the fields and reload them from the spawn parameters.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 516
        ScreenName = "FailureCategory.Editor"
        ScreenTitle = "Failure Category"

        ' Check user has access to this screen
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Failure Categories", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Failure Categories"))
            Exit Sub ' Exit at this point
        End If

        Try
            ' Each part is created only when absent, so calling Initialise again reuses the
            ' existing instances.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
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

        Catch se As GALROREN.Common.Structures.ScreenDataException
            SetAbortAndClose(se)

        Catch ex As Exception
            SetAbortAndClose(ex)

        Finally
            ' ClearAbortAndClose ran at the start, so this reports only aborts raised while
            ' creating the parts.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Apply initial permissions on screen controls
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .FailureCategoryDescTextBox.ControlPermissions.ApplyPermissionType()
            .FailureCategoryDescTextBox_Label.ControlPermissions.ApplyPermissionType()
            .FailureCategoryNameTextBox.ControlPermissions.ApplyPermissionType()
            .FailureCategoryNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .FailureCodeTextBox.ControlPermissions.ApplyPermissionType()
            .FailureCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsInvoiceAsMajorRepairCheckBox.ControlPermissions.ApplyPermissionType()
            .IsInvoiceAsMajorRepairCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsInvoiceAsPaintRepairBossCheckBox.ControlPermissions.ApplyPermissionType()
            .IsInvoiceAsPaintRepairBossCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsInvoiceAsPaintRepairCannisterCheckBox.ControlPermissions.ApplyPermissionType()
            .IsInvoiceAsPaintRepairCannisterCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed while the cache item is cleared so change handlers do not react to
        ' it.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing 'Set the local cache item to blank so screen starts in new mode
        WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here, so this Refresh always runs RefreshControls.
        Refresh()

        ' Pressing Enter on the form triggers the save button.
        CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
        DataBinder.SetControlInitialValues()

        ' Set only after the first refresh; later Refresh calls reload controls only when the
        ' binder is dirty or the screen data is not valid.
        IsInitialised = True
    End Sub
    Public Overrides Sub Refresh()
        Try
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            _businessLogic.RefreshState()

            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch se As GALROREN.Common.Structures.ScreenDataException
            SetAbortAndClose(se)

        Catch ex As Exception
            SetAbortAndClose(ex)

        Finally
            ' Aborts that are validation results are not reported as critical errors.
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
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
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub
    ''' <summary>
    ''' Recursively skips controls whose TabStop is False and returns the first tab stop found, or
    ''' Nothing when no next control exists. currentIndex counts lookups: starting from 0 it becomes
    ''' 1 on the first call, so with the default limit of 50 the call that reaches 51 returns
    ''' Nothing after 50 lookups.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        Else
            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return Me.GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If
        End If
    End Function
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Arguments are forward, tab stops only, nested controls included, and wrap around at the
        ' end.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub
    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects the first tab-stop control in tab order.
        Screen.SelectNextControl(Screen, True, True, True, True)

        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

End Class
End Namespace
