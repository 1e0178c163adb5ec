' Builds and hosts the asset serial number editor dialog for the screen framework. Initialise
' checks the user's permission, then creates Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View, each only if not yet present, and passes itself to all of them. ShowScreen
' and Refresh load control values, recompute Save and Cancel permissions and state, and choose the
' initial focus. Focus helpers work through Screen, the dialog form typed as Object, so those
' calls bind at run time.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_AssetSerialNo.Editor

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Requirements"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult

    ''' <summary>
    ''' By default the dialog closes after a successful save instead of refreshing or resetting.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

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
            ' Matches the active control by its name string, so renaming the cancel control
            ' changes this result.
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    ''' <summary>
    ''' Returns early with access denied when the security group permission is Disabled, before any
    ''' screen parts are built.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 320
        DialogHeight = 226

        ScreenName = "SalesOrderLine_AssetSerialNo.Editor"
        ScreenTitle = "Change Asset Serial No"

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Serial Number Edit", False) = PermissionType.Disabled Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Serial Number Edit"), "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try
            ' Fields and BusinessLogic must exist before Controller, whose constructor attaches
            ' their events and handlers. The Is Nothing guards let a repeated Initialise reuse the
            ' existing parts instead of attaching handlers again.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            _customMethods.Initialise()
        Catch ex As Common.Structures.ScreenDataException

            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

#End Region

#Region "Requirements"

    Public Overrides Sub ApplyInitialPermissions()

        With Fields

            .NewAssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
            .NewAssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' Cached screen data is cleared while framework events are suppressed, and events resume
        ' before Refresh.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so Refresh reloads the controls from data.
        Me.Refresh()

        ' Pressing Enter in the dialog triggers the save button.
        Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

        DataBinder.SetControlInitialValues()

        IsInitialised = True

    End Sub

    Public Overrides Sub ScreenClosed()

        Try

            CustomMethodResult = _customMethods.ScreenClosed()
            If CustomMethodResult.HasMessage Then
                MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
            End If

        Catch ex As Common.Structures.ScreenDataException

            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    Public Overrides Sub Refresh()

        Try
            ' Controls are reloaded on first show, when there are unsaved edits, or when the
            ' screen data no longer validates; otherwise the existing values stay.
            If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                DataBinder.RefreshControls()
            End If

            IsContentShowing = True

            ' Uses the programmatic interaction type, unlike the call from the text box handler,
            ' which passes user interaction.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Programmatic)

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

            _businessLogic.RefreshState()

            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As Common.Structures.ScreenDataException

            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            ' Unlike the other handlers, escalation here also requires IsNotValidation.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectInitialControl()

        ' An explicitly set InitialControl takes precedence over the first tab-stop control.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()

            Exit Sub
        End If

        SelectFirstControl()

    End Sub

    ''' <summary>
    ''' Walks forward or backward, recursing past controls whose TabStop is False. currentIndex
    ''' counts steps: the first call makes it 1, and once it passes limit (50 by default) the method
    ''' returns Nothing, which bounds the search.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Int32 = 0, Optional ByVal limit As Int32 = 50) As Control

        currentIndex = currentIndex + 1
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
        End If

        Return nextControl

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the form itself selects its first tab-stop control; a NonMaskedTextBox
        ' then has its selection reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

End Class

End Namespace
