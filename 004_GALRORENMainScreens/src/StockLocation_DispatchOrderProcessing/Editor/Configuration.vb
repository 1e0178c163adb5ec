' Hosts the "Pick Whole Stock Cage" dialog and wires its collaborators together: Initialise checks
' the "Dispatch Order Picking" permission, then creates Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View, each receiving this instance. ShowScreen clears
' SCREENDATA.CacheItem, runs Refresh while IsInitialised is still False (so controls are reset and
' PostInitialise runs), and only then marks the screen initialised. Refresh reloads controls
' through DataBinder when needed, then recomputes permissions, state, focus and traffic light
' through BusinessLogic. Failures in Initialise, Refresh and ScreenClosed go through
' SetAbortAndClose and MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StockLocation_DispatchOrderProcessing.Editor
    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

#Region "State"

        ''' <summary>
        ''' Typed as Object, so calls on it such as ActiveControl, GetNextControl and
        ''' SelectNextControl are late-bound and resolved at run time against DialogForm.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return DialogForm
            End Get
        End Property

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Created lazily in Initialise and reused on later calls; each holds a reference back to
        ''' this Configuration.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#End Region

#Region "Properties"

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control's Name is exactly "CancelButton"; this is a name
        ''' comparison, not a reference check against Fields.MainCancelButton.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        ''' <summary>
        ''' Holds the last result returned by a CustomMethods hook (PostInitialise or ScreenClosed);
        ''' callers check HasMessage before reading its message.
        ''' </summary>
        Friend Property CustomMethodResult As ICustomMethodResult

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Initialisation"

        ''' <summary>
        ''' Can run more than once; existing collaborators survive, but IsInitialised and the abort
        ''' flag are reset every time.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            ' False makes the next Refresh clear every field in DataBinder.RefreshControls and run
            ' CustomMethods.PostInitialise; ShowScreen sets it back to True.
            IsInitialised = False

            ' Clearing the abort flag first means the Finally block below reports only failures
            ' raised during this call.
            ClearAbortAndClose()
            DialogWidth = 620
            DialogHeight = 400
            ScreenName = "StockLocation_DispatchOrderProcessing.Editor"
            ScreenTitle = "Pick Whole Stock Cage"


            ' The check runs before the Try, so on AccessDenied no collaborators are created and
            ' the Finally block never runs.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Order Picking", False) = PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {"Dispatch Order Picking"} Security Group", "You do not have permission to access to this screen")
                Return
            End If

            Try

                ' Order matters: the Controller constructor reads config.Fields and
                ' config.BusinessLogic to attach handlers, so both must exist before Controller is
                ' created.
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

                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' CUSTOM INITIALISE CODE START
                _customMethods.Initialise()
                ' CUSTOM INITIALISE CODE END

            Catch e As ScreenDataException
                ' ScreenDataException carries extra parameter text and a user-facing message; any
                ' other exception is passed on as it stands.
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Labels carry their own permissions separate from their text boxes, so each visible pair
        ''' needs both calls.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .DispatchPalletStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchPalletStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SuggestedDispatchPalletStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .SuggestedDispatchPalletStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .HandlingUnitStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
                .LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockLocationStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .StockLocationStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockLocationStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .StockLocationStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_AddStockLocationButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                ' CUSTOM APPLY PERMISSIONS START
                ' CUSTOM APPLY PERMISSIONS END
            End With

        End Sub

        ''' <summary>
        ''' Events are suppressed while the cache item is cleared, so handlers do not react to it;
        ''' Refresh then runs with IsInitialised still False and performs the first-load reset.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False
            Refresh()

            ' Makes Enter activate the save button's inner control.
            CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl

            ' Runs after Refresh, so any values it sets are applied on top of the freshly loaded
            ' controls.
            DataBinder.SetControlInitialValues()

            IsInitialised = True

        End Sub

        ''' <summary>
        ''' Shows the hook's UserMessage in an OK box; errors follow the same abort path as
        ''' Initialise.
        ''' </summary>
        Public Overrides Sub ScreenClosed()

            Try
                CustomMethodResult = _customMethods.ScreenClosed()
                If CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
                End If
            Catch e As ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

#End Region

#Region "Refresh"

        Public Overrides Sub Refresh()

            Try

                ' Controls are reloaded on the first pass, after edits, or when SCREENDATA is
                ' invalid; for example, once initialised with IsDirty False and valid data, only
                ' the permission, state, focus and traffic-light steps below run.
                If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    DataBinder.RefreshControls()
                End If

                IsContentShowing = True

                ' First pass only: a validation message is shown and the screen closes through
                ' ValidateAndClose; any other message is thrown as a ScreenDataException and
                ' caught below as an abort.
                If Not IsInitialised Then
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        If CustomMethodResult.IsValidation Then
                            MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                            ValidateAndClose()
                            Return
                        Else
                            Throw New ScreenDataException(CustomMethodResult)
                        End If
                    End If
                End If

                ' Permissions are refreshed before RefreshState and focus selection, so the
                ' initial control is chosen with permissions already applied.
                BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Always)

                _businessLogic.RefreshState()
                SelectInitialControl()
                _businessLogic.ApplyTrafficLight()

                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch e As ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, this also requires IsNotValidation before reporting a
                ' critical error.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

#End Region

#Region "Display"

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region "Cursor And Control Focus"

        ''' <summary>
        ''' Focus then Select on InitialControl; without one, focus goes to the first tab stop.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Walks forward or backward from currentControl, recursing past controls whose TabStop is
        ''' False; each call increments currentIndex, so with the default limit of 50 the walk gives
        ''' up and returns Nothing once a call reaches index 51, e.g. after 50 consecutive
        ''' non-tab-stop controls. It also returns Nothing when the form has no next control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Wraps at the ends and enters nested containers, moving only between tab stops.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop; a NonMaskedTextBox that
            ' receives focus then has its selection reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Four read-only flags set once through the constructor; a State value cannot be changed after
    ''' creation.
    ''' </summary>
    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoSuggestedDispatchPalletStockLocationID As Boolean
        Public ReadOnly Property HasSuggestedDispatchPalletStockLocationID As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean, HasNoSuggestedDispatchPalletStockLocationID As Boolean, HasSuggestedDispatchPalletStockLocationID As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoSuggestedDispatchPalletStockLocationID = HasNoSuggestedDispatchPalletStockLocationID
            Me.HasSuggestedDispatchPalletStockLocationID = HasSuggestedDispatchPalletStockLocationID
        End Sub

    End Structure

End Namespace
