' Runs a user editor dialog. Initialise checks the "Users" security group, then builds the
' screen's collaborators once, each given this Configuration, and lets CustomMethods finish setup.
' ShowScreen clears cached screen data, refreshes the controls, sets the save button as the
' dialog's accept button and loads initial values. Refresh rebinds controls only when needed, then
' reapplies permissions, the subtitle, state and focus. Controller subscribes BusinessLogic
' handlers to control events, so it depends on Fields and BusinessLogic being built first. Any
' failure during setup or refresh marks the screen to abort and close, and the main form is told
' of the critical error.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace DBUser.Editor

''' <summary>
''' Owns this screen's collaborators and settings, and exposes them to each other through Friend
''' properties.
''' </summary>
Public Class Configuration

    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Members Declaration "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
    ''' <summary>
    ''' Defaults are set in the constructor: close on save, no reset on save.
    ''' </summary>
    Private _IsCloseOnSave As Boolean
    Private _IsResetOnSave As Boolean

#End Region

#Region " Constructor "

    Public Sub New()
        IsCloseOnSave = True
        IsResetOnSave = False
    End Sub

#End Region

#Region " Properties "

    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(value As GALROREN.Common.Structures.ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property

    Friend Property IsCloseOnSave As Boolean
        Get
            Return _IsCloseOnSave
        End Get
        Set(value As Boolean)
            _IsCloseOnSave = value
        End Set
    End Property

    Friend Property IsResetOnSave As Boolean
        Get
            Return _IsResetOnSave
        End Get
        Set(value As Boolean)
            _IsResetOnSave = value
        End Set
    End Property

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

    ''' <summary>
    ''' Hides the base Fields and casts the base _fields to this screen's Fields type, so callers
    ''' get the typed control set; CType throws if _fields holds another type.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' True only when the focused control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region " Public Methods "

    Public Overrides Sub Initialise(spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParams

        ' Cleared so that the next Refresh treats the screen as not yet shown and always rebinds
        ' the controls.
        IsInitialised = False

        ' Resets the abort flag from any earlier run, so the check in Finally reflects only this
        ' call.
        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 703

        ScreenName = "DBUser.Editor"
        ScreenTitle = "User"

        'If the user doesn't have access to the Users Security Group disallow access;
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Users", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            ' Returns before any collaborator is built, so on a first run Fields, BusinessLogic
            ' and the others stay Nothing.
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Users"), "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try

            ' Each collaborator is created only if missing and is reused on later Initialise
            ' calls. The order matters: Controller's constructor reads Fields and BusinessLogic,
            ' so both must exist before it.
            _fields = If(_fields Is Nothing, New Fields(Me), _fields)
            _customMethods = If(_customMethods Is Nothing, New CustomMethods(Me), _customMethods)
            _dataBinder = If(_dataBinder Is Nothing, New DataBinder(Me), _dataBinder)
            _businessLogic = If(_businessLogic Is Nothing, New BusinessLogic(Me), _businessLogic)
            _controller = If(_controller Is Nothing, New Controller(Me), _controller)
            _view = If(_view Is Nothing, New View(Me), _view)

            ' Runs only after all six collaborators exist, so custom setup can reach any of them.
            _customMethods.Initialise()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            ' ScreenDataException carries parameter text and a separate message for the user, both
            ' passed on; any other exception is passed alone.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Exit Sub
        Catch ex As Exception
            SetAbortAndClose(ex)
            Exit Sub
        Finally
            ' Finally also runs after the Exit Sub in either Catch, so every failure here reaches
            ' ScreenCriticalError.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies each control's own permission setting to every editable field and its label, the two
    ''' signature image buttons, and the save and delete buttons; the cancel button is not in the
    ''' list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .DefaultLocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .DefaultLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .DisplayNameTextBox.ControlPermissions.ApplyPermissionType()
            .DisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
            .EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsStatementLimitExceededRecipientCheckBox.ControlPermissions.ApplyPermissionType()
            .IsStatementLimitExceededRecipientCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsUseCase4AuthorisedCheckBox.ControlPermissions.ApplyPermissionType()
            .IsUseCase4AuthorisedCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .OfficePhoneTextBox.ControlPermissions.ApplyPermissionType()
            .OfficePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SignatureImagePictureBox.ControlPermissions.ApplyPermissionType()
            .SignatureImagePictureBox_Label.ControlPermissions.ApplyPermissionType()
            .UserInitialsTextBox.ControlPermissions.ApplyPermissionType()
            .UserInitialsTextBox_Label.ControlPermissions.ApplyPermissionType()
            .UserNameTextBox.ControlPermissions.ApplyPermissionType()
            .UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .UserRoleIDComboBox.ControlPermissions.ApplyPermissionType()
            .UserRoleIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .IsAutoCollapseFilterPanelCheckBox.ControlPermissions.ApplyPermissionType()
            .IsAutoCollapseFilterPanelCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsAutoCollapseLeftMenuCheckBox.ControlPermissions.ApplyPermissionType()
            .IsAutoCollapseLeftMenuCheckBox_Label.ControlPermissions.ApplyPermissionType()

            .Main_SelectSignatureImageButton.ControlPermissions.ApplyPermissionType()
            .Main_ClearSignatureImageButton.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' The cached item and the three combo box cache items are cleared while events are flagged
        ' as suppressed, then the flag is turned back off.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
        SCREENDATA.DefaultLocationIDComboBox_CACHEITEM = Nothing
        SCREENDATA.UserRoleIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised is still False, which forces it to rebind the controls.
        ' IsInitialised becomes True only after initial values are set.
        Refresh()
        ' Makes Enter in the dialog press the save button.
        DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        Me.DataBinder.SetControlInitialValues()
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            ' Rebinds only on first showing, when the binder reports it is dirty, or when the
            ' screen data is not valid. Otherwise the controls keep their current values.
            If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
                _dataBinder.RefreshControls()

            End If

            IsContentShowing = True
            ' Recomputes control permissions as for a key change, with no triggering control.
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ChangingKey, Nothing)


            ' The subtitle is rebuilt from the bound data on every refresh.
            Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

            _businessLogic.RefreshState()

            SelectInitialControl()

            ' The menu item refresh happens only when the application-level flag asks for it.
            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Exit Sub
        Catch ex As Exception
            SetAbortAndClose(ex)
            Exit Sub
        Finally
            ' Unlike Initialise, this reports a critical error only when IsNotValidation is also
            ' true.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' The layout is built by View each time this is called.
    ''' </summary>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen()

    End Function

    ''' <summary>
    ''' Key handling is passed straight to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

    ''' <summary>
    ''' Focuses InitialControl if one is set. Otherwise it falls back to the first tab-stop control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        If Not InitialControl Is Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If

    End Sub

    ''' <summary>
    ''' Walks the form's tab order, recursing past controls whose TabStop is False. Each call adds
    ''' one to currentIndex, and the call that reaches limit + 1 returns Nothing. This stops endless
    ''' recursion when the order cycles through non-tab-stop controls. With the defaults, at most 50
    ''' lookups are made: the first call raises currentIndex to 1, and the 51st call returns
    ''' Nothing. A Nothing from the form (end of order, no wrap) is returned as is.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        'In some cases, a given control should not receive the focus. For these cases, a property is set on the control and this method is modified as needed 
        'so that code that has the focus on a given control can easily ask this object what the next control that should receive the focus is. 
        'Example: In the GALROREN Aggregate Line Summary screen grid, when a control is being edited (NonMaskedTextBox, TimeSpanBox, etc.), if the user presses enter, the focus will move 
        'to the next control as defined by this method.

        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If Not ctl Is Nothing AndAlso ctl.TabStop = False Then
            Return GetNextControl(currentControl:=ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
        Else
            Return ctl
        End If

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Unlike GetNextControl, this wraps around, includes nested controls and moves the focus
        ' itself.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the form itself selects its first tab-stop control, wrapping if needed.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        ' If that first control is a NonMaskedTextBox, its text selection is reset after it takes
        ' focus.
        If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

        End If

    End Sub

#End Region

End Class

''' <summary>
''' Read-only set of four screen flags, fixed when the value is constructed.
''' </summary>
Public Structure State

#Region " Class Members "

    Private _Add As Boolean
    Private _Edit As Boolean
    Private _HasNoSignatureImage As Boolean
    Private _UserRoleID_IsNotClientInternal As Boolean

#End Region

#Region " Properties "

    Public ReadOnly Property Add() As Boolean
        Get
            Return _Add
        End Get
    End Property

    Public ReadOnly Property Edit() As Boolean
        Get
            Return _Edit
        End Get
    End Property

    Public ReadOnly Property HasNoSignatureImage() As Boolean
        Get
            Return _HasNoSignatureImage
        End Get
    End Property

    Public ReadOnly Property UserRoleID_IsNotClientInternal() As Boolean
        Get
            Return _UserRoleID_IsNotClientInternal
        End Get
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Arguments map one to one onto the read-only properties.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, HasNoSignatureImage As Boolean, UserRoleID_IsNotClientInternal As Boolean)
        _Add = Add
        _Edit = Edit
        _HasNoSignatureImage = HasNoSignatureImage
        _UserRoleID_IsNotClientInternal = UserRoleID_IsNotClientInternal
    End Sub

#End Region

End Structure

''' <summary>
''' Only job is connecting control events to BusinessLogic handlers in its constructor. Initialise
''' creates a Controller only when none exists, so repeated initialisation does not attach the
''' handlers twice.
''' </summary>
Public Class Controller

#Region " Constructor "

    Public Sub New(config As Configuration)

        ' Both .Fields and .BusinessLogic must already be set on config, which Initialise ensures
        ' by building them first.
        With config

            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.Main_SelectSignatureImageButton.Click, AddressOf .BusinessLogic.Main_SelectSignatureImageButton_Click

            AddHandler .Fields.Main_ClearSignatureImageButton.Click, AddressOf .BusinessLogic.Main_ClearSignatureImageButton_Click

            ' The three combo boxes report SelectedValueChanged, the check boxes
            ' ToggleStateChanged and the text boxes TextChanged, each to its own handler.
            AddHandler .Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged

            AddHandler .Fields.DefaultLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultLocationIDComboBox_SelectedValueChanged

            AddHandler .Fields.DisplayNameTextBox.TextChanged, AddressOf .BusinessLogic.DisplayNameTextBox_TextChanged

            AddHandler .Fields.EmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged

            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged

            AddHandler .Fields.IsStatementLimitExceededRecipientCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsStatementLimitExceededRecipientCheckBox_ToggleStateChanged

            AddHandler .Fields.IsUseCase4AuthorisedCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUseCase4AuthorisedCheckBox_ToggleStateChanged

            AddHandler .Fields.OfficePhoneTextBox.TextChanged, AddressOf .BusinessLogic.OfficePhoneTextBox_TextChanged

            ' Reacts to the picture itself changing, not to the select or clear button clicks,
            ' which have their own handlers above.
            AddHandler .Fields.SignatureImagePictureBox.ImageChanged, AddressOf .BusinessLogic.SignatureImagePictureBox_ImageChanged

            AddHandler .Fields.UserInitialsTextBox.TextChanged, AddressOf .BusinessLogic.UserInitialsTextBox_TextChanged

            AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged

            AddHandler .Fields.UserRoleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserRoleIDComboBox_SelectedValueChanged

            AddHandler .Fields.IsAutoCollapseFilterPanelCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoCollapseFilterPanelCheckBox_ToggleStateChanged

            AddHandler .Fields.IsAutoCollapseLeftMenuCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoCollapseLeftMenuCheckBox_ToggleStateChanged


        End With

    End Sub

#End Region

End Class

End Namespace
