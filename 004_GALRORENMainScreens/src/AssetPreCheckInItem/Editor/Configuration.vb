Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace AssetPreCheckInItem.Editor

    ''' <summary>
    ''' Holds the screen's collaborators and runs its lifecycle: Initialise builds the parts,
    ''' ShowScreen clears cached data and calls Refresh, and Refresh loads the controls and applies
    ''' permissions and state.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each collaborator is created once in Initialise and is given this configuration, so the
        ''' parts reach one another through the Friend properties below.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
        ''' <summary>
        ''' ShowScreen sets this back to False on every display, so any value set earlier is
        ''' discarded when the screen is shown again.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = False
        Friend Property IsResetOnSave As Boolean = True
        ''' <summary>
        ''' Typed as Object, so members such as ActiveControl, GetNextControl and SelectNextControl
        ''' are bound late to the dialog form at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return DialogForm
            End Get
        End Property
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
        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property
        ''' <summary>
        ''' Compares the focused control's Name with the string "CancelButton" rather than comparing
        ''' control references.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        ''' <summary>
        ''' Resetting IsInitialised makes the next Refresh take its first-load path: it clears the
        ''' fields, reads the spawn parameters and runs PostInitialise.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()
            DialogWidth = 470
            DialogHeight = 255
            ScreenName = "AssetPreCheckInItem.Editor"
            ScreenTitle = "Add Asset"
            ' A denied user returns here before any collaborator is created, so none of the
            ' objects below exist for that screen.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Pre Check In") = WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {"Asset Pre Check In"} Security Group", "You do not have permission to access to this screen")
                Return
            End If
            Try
                ' The order matters: Controller's constructor attaches handlers from Fields
                ' controls to BusinessLogic methods, so both must exist first; the Nothing checks
                ' keep existing instances when Initialise runs again.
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
                ' ClearAbortAndClose ran earlier, so this reports a critical error only when one
                ' of the catches above set the abort flag.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .WorkReqAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .WorkReqAtCheckInYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the cached data is cleared, so change handlers do not
            ' run on these assignments.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.WorkReqAtCheckInYNAnswerIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False here, so this Refresh reloads the controls and runs
            ' PostInitialise.
            Refresh()
            ' Pressing Enter in the dialog clicks the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            IsCloseOnSave = False
            ' Set last, so later refreshes skip the first-load branch and do not clear the fields
            ' again.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded on first display, after edits marked IsDirty, or when the
                ' cached data is invalid; otherwise the current values stay as they are.
                If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then DataBinder.RefreshControls()

                IsContentShowing = True

                ' On first load, a PostInitialise validation message is shown and the screen
                ' closes. Any other message becomes a ScreenDataException, which the catch below
                ' handles.
                If Not IsInitialised Then
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        If CustomMethodResult.IsValidation Then
                            WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message)
                            ValidateAndClose()
                            Return
                        Else
                            Throw New GALROREN.Common.Structures.ScreenDataException(CustomMethodResult)
                        End If
                    End If
                End If

                ' Recomputes control permissions with no user interaction as the trigger.
                BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

                _businessLogic.RefreshState()
                SelectInitialControl()
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Aborts that come from validation close without a critical-error report.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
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
        ''' Walks the tab order and skips controls whose TabStop is False by recursing with
        ''' currentIndex raised by one. Starting at 0, the first call uses index 1, and after 50
        ''' steps index 51 exceeds the limit, so Nothing is returned. This ends the walk if it loops
        ''' through non-tab-stop controls.
        ''' </summary>
        Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean,
                                       Optional currentIndex As Integer = 0,
                                       Optional limit As Integer = 50) As System.Windows.Forms.Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If
            Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            ' If no next control exists, the comparison yields Nothing, which the If treats as
            ' False, so Nothing is returned.
            If nextControl?.TabStop = False Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
            ' Moves focus only among tab stops, enters nested containers, and wraps from the last
            ' control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab-stop control. A focused
            ' NonMaskedTextBox then has its selection reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class

End Namespace
