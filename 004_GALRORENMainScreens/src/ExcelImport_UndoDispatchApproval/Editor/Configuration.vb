' Builds and owns the screen's fields, custom methods, data binder, business logic, controller and
' view, and lets them reach each other. Initialise checks the "Dispatch Approval Import Undo"
' security group and creates each component once. ShowScreen clears cached screen data, runs the
' first Refresh and then marks the screen initialised. Refresh reloads controls when needed,
' reapplies permissions, subtitle and state, and sets focus, turning any failure into the
' abort-and-close flag. The tab-sequence helpers serve the F7/F8 keys that BusinessLogic handles.
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ExcelImport_UndoDispatchApproval.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        ''' <summary>
        ''' Supplies the DispatchOrderID that RefreshControls loads on the first refresh and that a
        ''' save without reset writes back before refreshing.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' Together with IsResetOnSave, decides what MainSaveButton_Click does after a successful
        ''' import; the defaults close the dialog with OK.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

#Region "General Properties"

        ''' <summary>
        ''' Typed as Object, so calls such as ActiveControl and GetNextControl on it are late-bound
        ''' and resolved at run time on DialogForm.
        ''' </summary>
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

        ''' <summary>
        ''' Shadows the base property to return the base _fields object as this screen's own Fields
        ''' type.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property


#End Region

#Region "InitialFunctions"

        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 420
            DialogHeight = 226

            ScreenName = "ExcelImport_UndoDispatchApproval.Editor"
            ScreenTitle = "Import Undo Dispatch Approval File"

            ' A denied group stops here, before any component is built, so the fields and handlers
            ' stay Nothing.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Approval Import Undo", False) = RalnoRo.WinForms.Security.PermissionType.Deny Then
                AccessDenied($"User has Access Denied permission for {"Dispatch Approval Import Undo"} Security Group")
                Exit Sub
            End If

            Try

                ' The order matters: Controller's constructor attaches handlers to Fields buttons
                ' and BusinessLogic methods, so both must exist first. The Nothing guards mean a
                ' repeated Initialise doesn't attach the handlers a second time.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
                .ImportProgressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            ' Clearing the cache with events suppressed lets the first Refresh start from empty
            ' screen data without triggering control events.
            SCREENDATA.CacheItem = Nothing

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' IsInitialised is still False here, so this Refresh does a full reload and runs
            ' PostInitialise_Action.
            Refresh()
            ' Setting AcceptButton lets Enter trigger the Select File button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            Fields.MainSaveButton.Caption = "Select File"
            Fields.MainCancelButton.Caption = "Close"

            DataBinder.SetControlInitialValues()
            ' Set last, so later Refresh calls reload controls only when the binder is dirty or
            ' the screen data is invalid.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                ' Reloads controls on the first pass, when the binder is dirty, or when the cached
                ' screen data is no longer valid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

                IsContentShowing = True

                If Not IsInitialised Then
                    'Do Post Initialise
                    _businessLogic.PostInitialise_Action()
                End If

                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)

                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

                _businessLogic.RefreshState()

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike the other handlers, the critical error is reported only when
                ' IsNotValidation also holds.
                If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region

#Region "SubProceedures"

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

#End Region

#Region "SetFocus"

        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

#Region "Tab Sequence"

        ''' <summary>
        ''' Walks past controls whose TabStop is False by recursing from each one. A first call with
        ''' currentIndex 0 becomes 1, and the 51st nested call (index 51 &gt; limit 50) returns
        ''' Nothing, so at most 50 lookups are made.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim ctlNext As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If Not ctlNext Is Nothing AndAlso Not ctlNext.TabStop Then
                Return GetNextControl(ctlNext, isForward, currentIndex, limit)
            Else
                Return ctlNext
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' Wrap is on, so F8 on the last tab stop moves to the first one.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop; a NonMaskedTextBox there
            ' has its selection reset.
            Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Me.Screen.ActiveControl Is NonMaskedTextBox Then
                CType(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

#End Region

    End Class


End Namespace
