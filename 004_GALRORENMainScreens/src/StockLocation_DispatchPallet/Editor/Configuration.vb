' Sets up and drives the dispatch pallet editor dialog. It sizes and titles the screen, checks the
' user's "Dispatch Pallet Add" permission, and creates the Fields, DataBinder, BusinessLogic,
' Controller and View objects, which all share this instance. Initialise must run before
' ShowScreen, because ShowScreen uses the objects it creates; ShowScreen clears cached screen
' data, loads through Refresh and marks the screen initialised. Refresh reloads controls when
' needed, then has BusinessLogic recompute button permissions and state. The class also provides
' the focus-navigation helpers used by the keyboard shortcuts and by initial selection.
Imports System.Windows.Forms
Imports System.Linq.Enumerable

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Support
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Structures

Namespace StockLocation_DispatchPallet.Editor

'------------------------------------------------------------------------------------------  GLOBAL

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' With these defaults a successful save closes the dialog with OK rather than reloading
        ''' it; see MainSaveButton_Click.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Untyped alias for DialogForm, used as the container for focus navigation.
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
        ''' Narrows the base class's fields object to this screen's Fields type; Initialise creates
        ''' it.
        ''' </summary>
        Friend Overloads ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property


        ''' <summary>
        ''' Compares by control name only, so it is true for any active control named
        ''' "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


        ''' <summary>
        ''' The permission check returns before any parts are created, so for a denied user they
        ''' stay Nothing. Creation order matters: Controller's constructor reads Fields and
        ''' BusinessLogic, so both must exist first. The Is Nothing guards let a repeated Initialise
        ''' reuse the existing objects, so event handlers are attached only once.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Reset so the first Refresh reloads data, and clear any abort state left over from an
            ' earlier run.
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 420
            DialogHeight = 284
            ScreenName = "StockLocation_DispatchPallet.Editor"
            ScreenTitle = "Dispatch Pallet"

            'Access Denied Test
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Pallet Add") = PermissionType.Hidden Then
                AccessDenied($"User has Access Denied permission for {"Dispatch Pallet Add"} Security Group", "You do not have permission to access to this screen", "Initialise")
                Return
            End If

            Try
                'Set the Properties
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)


            Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Applies the base permission of each field, each label and the save button; the cancel
        ''' button's permission is set later by Main_RefreshControlPermissions.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields

                .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
                .LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .ParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                'Main Menu Buttons Apply Base Permissions    
                .MainSaveButton.ControlPermissions.ApplyPermissionType()


            End With
        End Sub


        ''' <summary>
        ''' Both cached items are cleared while events are suppressed. Refresh then loads data,
        ''' since IsInitialised is still False, before the initial values are recorded and the
        ''' screen is marked initialised. Making the save button the AcceptButton lets Enter trigger
        ''' it, still subject to the save handler's permission check.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            Refresh() 'Get the data

            'Show the screen
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub


        ''' <summary>
        ''' Controls are reloaded when the screen is not initialised, has unsaved changes, or
        ''' SCREENDATA reports invalid data. Permissions are recomputed before RefreshState, so the
        ''' save button is re-applied with the current dirty and valid result.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try

                'Data - Load - Edit - Load - Grid - Load
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True

                'User Interaction - Edit - Refresh Permissions
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.AppInteraction)
                _businessLogic.RefreshState()

                SelectInitialControl()
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems() 'Update the Menu Count

            Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike the other handlers, this one shows the critical-error screen only when
                ' IsNotValidation is also true.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub


        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function


        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub


        ''' <summary>
        ''' Focuses InitialControl when one is set, otherwise the first tab stop.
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
        ''' Recursive: it skips controls whose TabStop is False and counts hops in currentIndex.
        ''' Each call adds one before testing, so with the default limit of 50 the 51st call returns
        ''' Nothing instead of recursing again. Nothing is also returned when the container has no
        ''' next control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            'Get the Next Control
            Dim nextControl As Control = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

            'Nest through Controls
            If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex:=currentIndex, limit:=limit)
            Else
                Return nextControl
            End If
        End Function


        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Tab stops only, descending into nested containers and wrapping past the last or
            ' first control, which F7 and F8 rely on.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub


        Friend Sub SelectFirstControl()
            ' Starting from the container itself selects its first tab stop; if that is a
            ' NonMaskedTextBox, its selection is then reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub


    End Class

End Namespace
