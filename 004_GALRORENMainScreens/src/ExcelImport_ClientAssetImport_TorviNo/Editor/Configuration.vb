' Sets up and drives a dialog that imports an assets file for one client, and is the hub the other
' editor classes receive in their constructors. Initialise checks the user's permission on the
' import security group. It then builds Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View, and sends any failure to abort-and-close. ShowScreen clears the shared
' SCREENDATA cache and calls Refresh. Refresh reloads data through DataBinder when needed, then
' hands permissions and state to BusinessLogic. State is a small read-only pair of add and edit
' flags.
Option Explicit On
Option Strict Off

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace ExcelImport_ClientAssetImport_TorviNo.Editor

    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

#Region "Class Level Variables"

        ''' <summary>
        ''' Initialise creates each collaborator only while it is still Nothing, so running
        ''' Initialise again reuses the existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#End Region

#Region "Class Level Properties"

        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Aliases"

        ''' <summary>
        ''' The property has no declared type and Option Strict is Off, so callers such as
        ''' GetNextControl and IsCancelButtonActive reach DialogForm members through late binding.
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
        ''' <summary>
        ''' Shadows the base Fields to expose this editor's own Fields type; the cast relies on
        ''' Initialise having filled _fields with a Fields instance.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return DirectCast(_fields, Fields)
            End Get
        End Property
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True when focus is on MainCancelButton, whose Name is set to "CancelButton" in
                ' Fields.
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region "Configuration Lifecycle Methods"

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' Stays False until ShowScreen finishes, so the first Refresh reloads the controls and
            ' runs PostInitialise_Action.
            Me.IsInitialised = False
            ' Clears any abort flag from an earlier run, so the Finally block below reports only
            ' this attempt.
            Me.ClearAbortAndClose()

            Me.DialogWidth = 370
            Me.DialogHeight = 226

            Me.ScreenName = "ExcelImport_ClientAssetImport_TorviNo.Editor"
            Me.ScreenTitle = "Import TorviNo Limited Assets File"

            ' A NoAccess result stops here, before any collaborator is built; other permission
            ' levels go on, and the two controls tied to this group are adjusted later in
            ' ApplyInitialPermissions.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType(securityGroupName:="Import TorviNo Asset Owner Library") = RalnoRo.WinForms.Security.PermissionType.NoAccess Then
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Import TorviNo Asset Owner Library"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try

                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If
                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                ' Controller must come after Fields and BusinessLogic, because its constructor
                ' attaches the button clicks to BusinessLogic handlers through those properties;
                ' built earlier, it would find them Nothing and fail.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                _customMethods.Initialise()

            Catch exSD As Common.Structures.ScreenDataException

                Me.SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)

            Catch ex As Exception

                Me.SetAbortAndClose(ex)

            Finally

                ' Both catch branches set the abort flag, so seeing it set here means the failure
                ' is passed to MainForm.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' With the cache cleared (events suppressed meanwhile), SCREENDATA.IsValid returns
            ' False, so the Refresh that follows always reloads the client data through
            ' RefreshControls.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            Me.Refresh()

            Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            ' Replaces the "&Save" and "&Close" captions given in Fields.
            Fields.MainSaveButton.Caption = "Select File"
            Fields.MainCancelButton.Caption = "Close"

            Me.DataBinder.SetControlInitialValues()
            ' Set only after the first Refresh, so later Refresh calls skip PostInitialise_Action
            ' and reload controls only when dirty or when the cache is no longer valid.
            Me.IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                ' IsValid also sets an expired or vanished cache entry to Nothing, so the reload
                ' here fetches it again.
                If (Me.IsInitialised = False) OrElse (_dataBinder.IsDirty) OrElse (SCREENDATA.IsValid = False) Then

                    _dataBinder.RefreshControls()

                End If

                Me.IsContentShowing = True
                If Not Me.IsInitialised Then
                    _businessLogic.PostInitialise_Action()
                End If

                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

                Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle

                _businessLogic.RefreshState()

                Me.SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch exSD As Common.Structures.ScreenDataException

                Me.SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)

            Catch ex As Exception

                Me.SetAbortAndClose(ex)

            Finally

                ' Unlike in Initialise, the critical error is raised only when IsNotValidation is
                ' also true.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If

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
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

            ' With the defaults, the first call raises currentIndex to 1, and each skipped
            ' non-tab-stop control recurses with the count. After 50 lookups the 51st call returns
            ' Nothing, so a run of controls that never take focus cannot recurse without end.
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            'If the control returned is a label then skip past it
            If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
                Return GetNextControl(currentControl:=ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            End If

            Return ctl

        End Function
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            'this function has been added to simplify calling the .Net Libraries function directly
            Screen.SelectNextControl(ctl:=currentControl,
                                     forward:=isForward,
                                     tabStopOnly:=True,
                                     nested:=True,
                                     wrap:=True)

        End Sub
        Friend Sub SelectFirstControl()

            ' Starting from the dialog itself, moving forward with wrap on selects the first
            ' tab-stop control in tab order.
            Screen.SelectNextControl(ctl:=Screen,
                                     forward:=True,
                                     tabStopOnly:=True,
                                     nested:=True,
                                     wrap:=True)

            'If focus is on a NMTB, its text will be highlighted by the ResetSelection() function in the main textbox method 
            If (TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox) Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
            Return

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The two flags can be set only through the constructor; a default State has both Add and Edit
    ''' False.
    ''' </summary>
    Public Structure State
#Region "Class Level Properties"
        Private _Add As Boolean
        Private _Edit As Boolean
#End Region

#Region "Properties"
        Public ReadOnly Property Add As Boolean
            Get
                Return _Add
            End Get
        End Property
        Public ReadOnly Property Edit As Boolean
            Get
                Return _Edit
            End Get

        End Property
#End Region

#Region "Constructors"
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub
#End Region

    End Structure

End Namespace
