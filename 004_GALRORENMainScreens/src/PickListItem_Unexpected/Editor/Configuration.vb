' Builds and owns the editor's parts and drives its lifecycle for the framework base class.
' Initialise checks the user's Transfer Lists permission, then creates Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View once each, in an order where later parts read
' earlier ones through this object. ShowScreen clears the cached record and runs the first Refresh
' while IsInitialised is still False, which loads control values and runs PostInitialise. Later
' refreshes reload only when data is dirty or invalid. The class also supplies the focus
' navigation over the dialog form that the keyboard shortcuts use.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Utils
Imports GALROREN.Common.Enums
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Containers
Imports System.ComponentModel.DataAnnotations
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Structures


Namespace PickListItem_Unexpected.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        '/ Spawn Parameters \'
        Public Property SpawnParameters As SpawnParameters
        '/ End Spawn Parameters \'
        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' After a successful save the dialog closes with OK by default. Turning this off makes
        ''' BusinessLogic reinitialise and reload the screen for another entry instead.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False


        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters
            ' Cleared on every call so that the next ShowScreen and Refresh treat the screen as
            ' fresh.
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 420
            DialogHeight = 226
            ScreenName = "PickListItem_Unexpected.Editor"
            ScreenTitle = "Add Unexpected Transfer Item"

            ' A Denied result for the Transfer Lists group stops here, before any part is created,
            ' so Fields and the other parts stay Nothing.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Transfer Lists", False) = RalnoRo.WinForms.Security.PermissionType.Denied Then
                AccessDenied($"User has Access Denied permission for {"Transfer Lists"} Security Group", "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try

                ' Each part is created only when missing, so a repeated Initialise reuses the same
                ' instances. Controller must come after Fields and BusinessLogic, because its
                ' constructor attaches handlers through both; its AddressOf binds to whatever
                ' BusinessLogic instance exists at that moment.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                 "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\Configuration.vb",
                                 "Initialise")
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                 "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\Configuration.vb",
                                 "Initialise")
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ItemStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .ItemStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()

            ' The cached record is cleared while IsSuppressEvents is set, so a new session does
            ' not start with the previous item's data.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' Refresh runs before IsInitialised becomes True, so this first pass clears the
            ' fields, loads the spawn values and calls PostInitialise.
            Refresh()
            ' Pressing Enter in the dialog triggers the save button, whose click handler still
            ' checks its full-access permission.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try
                ' Controls reload on first show, when there are unsaved edits, or when SCREENDATA
                ' reports invalid data. A clean, valid and initialised screen keeps its current
                ' values.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                ' PostInitialise runs once per initialisation. A validation message is shown and
                ' the screen closes normally; any other message is thrown as a ScreenDataException
                ' and aborts the screen.
                If Not IsInitialised Then
                    CustomMethodResult = _customMethods.PostInitialise
                    If CustomMethodResult.HasMessage Then
                        If CustomMethodResult.IsValidation Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                            ValidateAndClose()
                            Exit Sub
                        Else
                            Throw New ScreenDataException(CustomMethodResult)
                        End If
                    End If
                End If

                ' Order matters: button permissions from the dirty and valid checks come first,
                ' then the Add or Edit state, then initial focus.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefresh)
                _businessLogic.RefreshState()
                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                 "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\Configuration.vb",
                                 "Refresh")
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                 "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem_Unexpected\PickListItem_Unexpected.Editor\Configuration.vb",
                                 "Refresh")
            Finally
                ' An abort caused by validation skips the critical-error handling; other aborts
                ' escalate.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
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
        ''' Walks from currentControl in the given direction, recursing past controls whose TabStop
        ''' is False. currentIndex counts calls and limit caps them: with the default of 50, the
        ''' 51st call returns Nothing, which ends a walk that meets only non-tab-stop controls. A
        ''' Nothing returned by Screen.GetNextControl is passed back as is.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
                Return GetNextControl(currentControl:=ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            Else
                Return ctl
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' wrap:=True means F8 on the last tab stop moves to the first, and F7 on the first
            ' moves to the last.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab-stop control; if that is a
            ' NonMaskedTextBox, its text selection is then reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

        ''' <summary>
        ''' Typed As Object, so calls made through it, such as SelectNextControl and ActiveControl,
        ''' bind late against DialogForm at run time.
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

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compared by control name, so only a control named exactly "CancelButton" counts.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

    End Class

End Namespace
