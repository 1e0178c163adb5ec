' Hosts the import dialog and connects its parts. It owns the fields hub, custom methods, data
' binder, business logic, controller and view, and exposes them to one another. Initialise checks
' the security group permission, then creates each part once in a fixed order and calls the custom
' initialise routine last. ShowScreen clears the cached data and runs the first Refresh while
' IsInitialised is still False, sets captions and the accept button, and only then marks the
' screen initialised. Refresh reloads controls when needed, applies permissions and state, and
' selects the first control; failures set the abort flag and are reported through
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.User
Imports GALROREN.Main.Screens.Fleet_InhouseBoat
Imports GALROREN.Common.Extensions
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ExcelImport_UndoRepatAssetAction.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration


#Region " Fields "

#Region " Framework Generated "

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#End Region

        ''' <summary>
        ''' Set in Initialise from the passed parameters. Its ClientID seeds Fields.ClientID on
        ''' every uninitialised refresh and is updated by a save that keeps the screen open.
        ''' </summary>
        Private _SpawnParameters As SpawnParameters
        Private _CustomMethodResult As ICustomMethodResult


#Region " Editor Settings "
        ''' <summary>
        ''' BusinessLogic reads both settings after a successful import. Close on save sets the
        ''' dialog result to OK; reset on save refreshes the screen back to the spawn values.
        ''' </summary>
        Private _IsCloseOnSave As Boolean = True
        Private _IsResetOnSave As Boolean = False

#End Region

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
        Friend Property CustomMethodResult As ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property
#Region " Editor Settings "

        Friend Property IsCloseOnSave As Boolean
            Get
                Return _IsCloseOnSave
            End Get
            Set(ByVal value As Boolean)
                _IsCloseOnSave = value
            End Set
        End Property

        Friend Property IsResetOnSave As Boolean
            Get
                Return _IsResetOnSave
            End Get
            Set(ByVal value As Boolean)
                _IsResetOnSave = value
            End Set
        End Property

#End Region
#Region " Framework Generated "

        'Controler
        Friend ReadOnly Property Screen() As Object
            Get
                ' Typed as Object, so calls made through Screen, such as ActiveControl,
                ' GetNextControl and SelectNextControl, are late-bound and resolved at run time.
                Return DialogForm
            End Get
        End Property
        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        'DataBinder
        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property
        Friend ReadOnly Property Fields() As Fields
            Get
                ' _fields comes from the base class; the cast gives this screen's typed field set,
                ' which Initialise creates.
                Return DirectCast(_fields, Fields)
            End Get
        End Property
        'View and Custom Methods
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares by name, so this is True only when the focused control is named exactly
                ' CancelButton.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
#End Region


#End Region

#Region " Methods "

#Region " Methods " 'Screen, Configuration 

        ''' <summary>
        ''' Size and titles are set before the permission check, so they are already in place when
        ''' access is denied.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 420
            DialogHeight = 226

            ScreenName = "ExcelImport_UndoRepatAssetAction.Editor"

            ScreenTitle = "Import Undo Repat Asset Action File"

            ' When this security group has an AccessDenied permission, Initialise stops here and
            ' creates none of the screen parts.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Repat Asset Action Decison Undo") = PermissionType.AccessDenied Then

                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Repat Asset Action Decison Undo"), "You do not have permission to access to this screen", "Initialise")

            Else
                'try to Initialise this screen

                Try


                    'Create the Hub, Abort if the CacheItem is incorrect
                    If _fields Is Nothing Then
                        ' Each part is created only when missing, so a repeated Initialise reuses
                        ' the existing objects.
                        _fields = New Fields(Me)
                    End If

                    'despite be called first, the custom methods should be initialised last
                    If _customMethods Is Nothing Then
                        _customMethods = New CustomMethods(Me)
                    End If

                    'Create and load the Data Binder
                    If (_dataBinder Is Nothing) Then
                        _dataBinder = New DataBinder(Me)
                    End If

                    'Create the Business Loginc Layer
                    If _businessLogic Is Nothing Then
                        _businessLogic = New BusinessLogic(Me)
                    End If

                    'Create the Controler, and intialise the screen if it's needd for a reload
                    If _controller Is Nothing Then
                        ' Controller is created after Fields and BusinessLogic because its
                        ' constructor wires the button clicks to them. Because it is created only
                        ' once, those handlers are attached only once.
                        _controller = New Controller(Me)
                    End If

                    'Create the View
                    If _view Is Nothing Then
                        _view = New View(Me)
                    End If


                    'LAST Call external Custom Function Initial routine
                    _customMethods.Initialise()


                Catch ex As ScreenDataException
                    SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Catch ex As Exception
                    SetAbortAndClose(ex)

                Finally
                    If (IsAbortAndClose) Then
                        MainForm.ScreenCriticalError(Me)
                    End If
                End Try

            End If
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields

                .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
                .ImportProgressTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        Public Overrides Sub ShowScreen()
            ' The cached row is cleared with events suppressed, in the same way DataBinder wraps
            ' its own control updates.
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False at this point, so this first Refresh loads the controls
            ' from the spawn parameters and runs PostInitialise_Action.
            Refresh()
            ' Enter on the dialog triggers the save button, captioned Select File, which starts
            ' the import.
            CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
            Fields.MainSaveButton.Caption = "Select File"
            Fields.MainCancelButton.Caption = "Close"
            DataBinder.SetControlInitialValues()
            ' Set last, so later refreshes skip the default-value reset and PostInitialise_Action.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                ' Controls are reloaded on first load, when the binder is dirty, or when the
                ' cached screen data is no longer valid; otherwise the current values stay.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                If Not IsInitialised Then
                    _businessLogic.PostInitialise_Action()
                End If

                'Set control active based on security permission
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initialisation)

                'this can be used to set something on the dialog fields or run business rules in real time(ie works on focus leave)
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState()

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()


            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' Unlike the other handlers in this screen, reporting here also requires
                ' IsNotValidation.
                If (IsAbortAndClose AndAlso IsNotValidation) Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function
        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.[Select]()
            Else
                SelectFirstControl()
            End If
        End Sub

#End Region

#Region " Methods " 'Controls, Configuration

        ''' <summary>
        ''' Walks past controls that are not tab stops one step at a time. It returns Nothing once
        ''' more than limit steps (default 50) have been taken. Each step keeps the direction
        ''' given by isForward.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Windows.Forms.Control

            ' The counter is raised before the check, so with the default limit of 50 the 51st
            ' nested call returns Nothing.
            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing
            End If

            Dim row As Windows.Forms.Control = CType(Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Windows.Forms.Control)

            ' When the form finds no next control, that Nothing is returned directly instead of
            ' recursing.
            If Not row Is Nothing AndAlso row.TabStop = False Then
                Return GetNextControl(currentControl:=row, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            Else
                Return row
            End If

        End Function


        Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself with wrap on selects the first tab-stop control in tab
            ' order.
            Me.Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' A NonMaskedTextBox that receives focus this way has its selection reset.
            If TypeOf (Me.Screen.ActiveControl) Is NonMaskedTextBox Then
                CType(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If


        End Sub

#End Region

#Region " Methods " 'Event_Handlers, Configuration

#End Region

#Region " Methods " 'CacheItems, Configuration

#End Region

#Region " Methods " 'Grid Events, Configuration

#End Region

#End Region

    End Class

End Namespace
