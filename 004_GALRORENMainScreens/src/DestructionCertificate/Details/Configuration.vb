' Sets up and drives the destruction certificate details screen. Initialise checks the user's
' permission for the Destruction Certificates group. It then builds the fields, data binder,
' business logic, controller and view in that order, handing each this object so they reach one
' another through its properties. ShowScreen drops the cached record and calls Refresh, which
' reloads controls when needed, reapplies permissions, subtitle, state and traffic light, and
' passes any failure to the main form. Keyboard and focus requests go to the tab set, the business
' logic or the content panel.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Join
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.View
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Screens.DestructionCertificate
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Date
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Factories
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security

Namespace DestructionCertificate.Details

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Member Variables"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

    Public Sub New()
    End Sub

#Region "Screen Related Methods & Properties"

    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Typed as Object, so calls made on it such as ActiveControl, GetNextControl and
    ''' SelectNextControl are bound at run time against the content panel found in the screen
    ''' window.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return ScreenWindow _
                   .ScreenPanel _
                   .FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        End Get
    End Property

#End Region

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
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control in the content panel is named exactly
            ' "CancelButton"; a control with any other name reads False.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#Region "Override Properties and Methods"

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        ' Kept so that DataBinder.RefreshControls can take the certificate id to show from it when
        ' the screen is not yet initialised.
        Me.SpawnParameters = spawnParameters

        ' Reset first so the next Refresh takes its reload branch and RefreshControls blanks every
        ' field; any abort state left by an earlier failure is cleared as well.
        IsInitialised = False
        ClearAbortAndClose()

        ScreenName = "DestructionCertificate.Details"
        ScreenTitle = "Certificate of Destruction"

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Destruction Certificates") = PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for {"Destruction Certificates"} Security Group",
                "You do not have permission to access to this screen")
            ' Leaves before any helper object is built; on a first open Fields and the rest remain
            ' Nothing.
            Exit Sub
        End If

        Try

            ' Should be the first class instantiated
            ' Each is built only when Nothing: a reopened screen keeps the controls it shows.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

            ' BusinessLogic must exist before Controller, whose constructor reads config.Fields
            ' and config.BusinessLogic to attach its event handlers.
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)

            If _view Is Nothing Then _view = New View(Me)

            ' Screen specific settings
            Fields.Tabs.SelectDefaultTab()
            _view.Initialise()

        Catch dex As ScreenDataException
            ' Data errors carry their own parameter text and user message into the abort state;
            ' any other exception is recorded with the defaults.
            SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Runs after either Catch has set the abort state, so any setup failure reaches the
            ' main form as a critical screen error.
            If Me.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each labelled field, action button, the main tab and the save button applies its own
    ''' permission type; a control added to Fields is skipped here unless it is listed.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        ' Apply security permissions on all the controls that may need it
        With Fields

            .AssetQtyTextBox.ControlPermissions.ApplyPermissionType()
            .AssetQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .AssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CertificateNoTextTextBox.ControlPermissions.ApplyPermissionType()
            .CertificateNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DestroyedDateTextBox.ControlPermissions.ApplyPermissionType()
            .DestroyedDateTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DestructionCertificateStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            .DestructionCertificateStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .EWCCodeTextBox.ControlPermissions.ApplyPermissionType()
            .EWCCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SignedTextTextBox.ControlPermissions.ApplyPermissionType()
            .SignedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .WEEEContactNameTextBox.ControlPermissions.ApplyPermissionType()
            .WEEEContactNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .WEEEContactPositionTextBox.ControlPermissions.ApplyPermissionType()
            .WEEEContactPositionTextBox_Label.ControlPermissions.ApplyPermissionType()
            .WeightTextBox.ControlPermissions.ApplyPermissionType()
            .WeightTextBox_Label.ControlPermissions.ApplyPermissionType()

            ' Buttons
            .DestructionCertificate_SignButton.ControlPermissions.ApplyPermissionType()
            .ViewCertificateFileRefButton.ControlPermissions.ApplyPermissionType()
            .ViewAssetFileRefButton.ControlPermissions.ApplyPermissionType()
            .ExportDestructionCertificateButton.ControlPermissions.ApplyPermissionType()
            .ExportAssetsDestroyedButton.ControlPermissions.ApplyPermissionType()

            ' Tabs
            .MainTab.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()
        ' Drawing is suspended for the whole reload so the controls do not repaint field by field;
        ' the Finally in Refresh resumes it.
        Fields.Tabs.SuspendDrawing()
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False
        Refresh()
        DataBinder.SetControlInitialValues()
        ' Set only after Refresh and the initial values, so Refresh ran with IsInitialised as
        ' Initialise left it and RefreshControls could reset the fields.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            ' Or does not short-circuit, so all three checks are evaluated. Controls reload on a
            ' first show, after unsaved edits, or when the screen data is no longer valid;
            ' otherwise the values on screen are kept.
            If Not IsInitialised Or _dataBinder.IsDirty Or Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            ' Only the Main tab has permission handling here; when any other tab is selected this
            ' step is skipped.
            Select Case Fields.Tabs.SelectedTab
                Case "Main"
                    _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
            End Select

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

            BusinessLogic.RefreshState()

            Me.SelectInitialControl()

            BusinessLogic.ApplyTrafficLight()

            If APSV.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

        Catch dex As ScreenDataException
            SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            Fields.Tabs.ResumeDrawing()
            ' On an abort that is not a validation result, unsaved changes are dropped by clearing
            ' IsDirty. The Main tab permissions are then reapplied before the main form reports
            ' the critical error.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                DataBinder.IsDirty = False
                BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' Fields is built only once Initialise passes the permission check; before that, or after
        ' access is denied, navigation does nothing.
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectPrevious()
        End If
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' InitialControl takes priority; when none is set, focus falls back to the first tab-stop
        ' control in the content panel.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order from currentControl, recursing past any control whose
    ''' TabStop is False. It returns the first tab stop found, or Nothing when the order runs out or
    ''' the limit is passed.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control,
                                   isForward As Boolean,
                                   Optional currentIndex As Int32 = 0,
                                   Optional limit As Int32 = 50) As Control

        currentIndex += 1

        ' Each recursion adds one to currentIndex. With the defaults, the first call makes it 1
        ' and the 51st call makes it 51, which exceeds 50 and returns Nothing. At most 50 lookups
        ' are therefore made.
        If currentIndex > limit Then
            Return Nothing
        End If

        Dim nextControl As Control = Screen _
            .GetNextControl(ctl:=currentControl,
                            forward:=isForward)

        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        End If

        Return nextControl

    End Function

    Friend Sub SelectNextControl(currentControl As Control,
                                 isForward As Boolean)

        ' nested True includes controls inside child containers, and wrap True moves past the last
        ' tab stop back to the first, so focus never leaves the panel.
        Screen _
            .SelectNextControl(ctl:=currentControl,
                               forward:=isForward,
                               tabStopOnly:=True,
                               nested:=True,
                               wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the panel itself makes the first tab-stop control inside it the one
        ' selected.
        Screen _
            .SelectNextControl(ctl:=Screen,
                               forward:=True,
                               tabStopOnly:=True,
                               nested:=True,
                               wrap:=True)

        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
            CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

End Class

End Namespace
