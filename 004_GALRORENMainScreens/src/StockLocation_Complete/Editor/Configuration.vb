' Owns one screen instance. It builds the Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View objects, hands each of them this configuration, and lets them reach one
' another through Friend properties. The expected sequence is Initialise (permission check and
' object creation), then ShowScreen (a first Refresh with IsInitialised False, which loads the
' spawn values and runs PostInitialise), then later Refresh calls made from BusinessLogic. It also
' holds the after-save behaviour flags and focus helpers that walk the dialog's tab order.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Instances
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Managers
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common
Imports GALROREN.Common.Collections
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Namespace StockLocation_Complete.Editor

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Carries the cage and layer names the screen is opened with; DataBinder copies them into the
    ''' text boxes on first load.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult
    ''' <summary>
    ''' After a successful save the default is to close the dialog with OK, not to reset it.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed Object, so members used on it, such as ActiveControl and SelectNextControl, are
    ''' resolved at run time against the dialog form.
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
            Return DirectCast(_Fields, Fields)
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares only the Name of the active control with CancelButton.
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    ''' <summary>
    ''' A user whose security group permission is Deny is refused through AccessDenied before any
    ''' screen objects are created.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        Me.DialogWidth = 520
        Me.DialogHeight = 255

        Me.ScreenName = "StockLocation_Complete.Editor"
        Me.ScreenTitle = "Complete Cage Layer"

        Dim userPermission As PermissionType = WFSV.CurrentUser.SecurityContext.GetPermissionType("Stock Cage Layer Complete", False)
        If userPermission = PermissionType.Deny Then
            Me.AccessDenied( _
                String.Format("User has Access Denied permission for {0} Security Group", "Stock Cage Layer Complete"), _
                "You do not have permission to access to this screen", _
                "Initialise")
            Exit Sub
        End If

        Try

            ' Parts are created only when missing, so a repeated call reuses them. Controller must
            ' follow Fields and BusinessLogic because its constructor attaches handlers through
            ' both.
            If _Fields Is Nothing Then _Fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            _customMethods.Initialise()

        Catch ex As ScreenDataException

            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            Me.SetAbortAndClose(ex)

        Finally

            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If

        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .StockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .StockCageStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .StockLayerStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Initialise left IsInitialised False, so this Refresh loads the spawn values and runs
    ''' PostInitialise. Setting IsInitialised True last makes later refreshes keep the current text
    ''' box values. Save is made the form's AcceptButton and relabelled Complete.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        WFSV.IsSuppressEvents = True
        WFSV.IsSuppressEvents = False
        Refresh()
        Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        Me.Fields.MainSaveButton.Caption = "Complete"
        Me.DataBinder.SetControlInitialValues()
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

        Try

            ' RefreshControls changes values only when not yet initialised; when the screen is
            ' initialised and dirty, it just clears IsDirty.
            If Me.IsInitialised = False OrElse
                _dataBinder.IsDirty = True Then
                _dataBinder.RefreshControls()
            End If

            Me.IsContentShowing = True

            ' PostInitialise runs only on first load or after a reset. A validation message is
            ' shown and the screen closes through ValidateAndClose. Any other message becomes a
            ' ScreenDataException and aborts the screen.
            If Me.IsInitialised = False Then
                Me.CustomMethodResult = _customMethods.PostInitialise()
                If Me.CustomMethodResult.HasMessage Then
                    If Me.CustomMethodResult.IsValidation Then
                        MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message, False)
                        Me.ValidateAndClose()
                        Exit Sub
                    Else
                        Throw New ScreenDataException(Me.CustomMethodResult)
                    End If
                End If
            End If

            With _businessLogic
                ' After RefreshControls, IsDirty is False, so this Load pass starts Save as
                ' denied.
                .Main_RefreshControlPermissions(UserInteractionType.Load)
            End With

            Me.SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As ScreenDataException

            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            Me.SetAbortAndClose(ex)

        Finally

            ' IsNotValidation keeps the validation close path from being reported as a critical
            ' error.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If

        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstControl()
        End If

    End Sub

    ''' <summary>
    ''' Recursively skips controls whose TabStop is False. currentIndex counts calls: the first call
    ''' raises it to 1, and once it exceeds limit (the 51st call with the default of 50) Nothing is
    ''' returned, so a tab order with no stops still ends. A Nothing from the form also ends the
    ''' search.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control

        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If
        Dim nextControl As Windows.Forms.Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
            Return nextControl
        End If

    End Function

    ''' <summary>
    ''' Walks tab stops inside nested containers and wraps at the ends, so F8 on the last field
    ''' returns to the first.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)

        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    ''' <summary>
    ''' Passing the form itself as the start control selects its first tab stop; if that is a
    ''' NonMaskedTextBox, its selection is then reset.
    ''' </summary>
    Friend Sub SelectFirstControl()

        Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Me.Screen.ActiveControl Is NonMaskedTextBox Then
            DirectCast(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If

    End Sub

End Class

End Namespace
