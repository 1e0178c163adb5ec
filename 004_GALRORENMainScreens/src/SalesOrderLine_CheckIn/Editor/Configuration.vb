' Sets up and drives the asset check-in editor dialog. Initialise sets the dialog size and title,
' checks the user's check-in permission, and creates the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View helpers, each handed this object as its shared context.
' ShowScreen then clears the cached combo data, refreshes, binds the initial values and marks the
' screen initialised, and PostShowScreen runs the custom post-show step. Refresh is called again
' by the business logic after saves. Exceptions in Initialise, PostShowScreen and Refresh go
' through SetAbortAndClose, and if the abort flag is set they end in a critical screen error.
' Helper methods move focus through the tab order.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Main.DataLayer

Namespace SalesOrderLine_CheckIn.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' These helpers are created on demand in Initialise and kept afterwards, so a later Initialise
    ''' call reuses the existing instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    ''' <summary>
    ''' With these defaults, a successful save closes the dialog. Refreshing in place after a save
    ''' happens only when IsCloseOnSave is cleared.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#Region "Properties"

    ''' <summary>
    ''' Declared as Object, so calls made through Screen below, such as ActiveControl and
    ''' SelectNextControl, are resolved by late binding at run time.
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

    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base Fields to return this screen's Fields type. Initialise fills the backing
    ''' _fields.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields() As Fields
        Get
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control's Name is exactly "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
#End Region


    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters
        IsInitialised = False
        ' Clears any earlier abort flag, so the Finally check at the end of this method reflects
        ' only this run.
        ClearAbortAndClose()

        DialogWidth = 1120
        DialogHeight = 603

        ScreenName = "SalesOrderLine_CheckIn.Editor"
        ScreenTitle = "Asset Check In"

        ' The permission check runs before any helper is created. If access is denied on the first
        ' call, the method returns with all helpers unset.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Check In", False) = RalnoRo.WinForms.Security.PermissionType.Denied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Check In"), "You do not have permission to access to this screen", "Initialise")
            Return
        End If

        Try

            ' Each helper is created only if missing, in this fixed order with View last, and each
            ' receives this configuration.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' This runs inside the Try, so a ScreenDataException from the custom initialisation
            ' brings its user message into SetAbortAndClose.
            _customMethods.Initialise()
        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException passes along its message, parameter text and user message. Any
            ' other exception passes only the exception itself.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckIn\SalesOrderLine_CheckIn.Editor\Configuration.vb", "Initialise")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckIn\SalesOrderLine_CheckIn.Editor\Configuration.vb", "Initialise")
        Finally
            ' Runs on both the success and the failure path. A critical error is raised only when
            ' the abort flag is set.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the stored permission type to each input control, its label and the screen's
    ''' buttons. Some entries, such as AssetMatchTypeNameTextBox and IsDuplicateCheckInCheckBox,
    ''' have no label entry.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .AssetMatchTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
            .AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .AssetTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .BadgeClientIDComboBox.ControlPermissions.ApplyPermissionType()
            .BadgeClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .CleanAtCheckInYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .DuplicateTextTextBox.ControlPermissions.ApplyPermissionType()
            .DuplicateTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LabelClientIDComboBox.ControlPermissions.ApplyPermissionType()
            .LabelClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
            .ManufacturerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ManufacturerSerialNoTextBox.ControlPermissions.ApplyPermissionType()
            .ManufacturerSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ManufactureYearComboBox.ControlPermissions.ApplyPermissionType()
            .ManufactureYearComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ModelGroupNameTextBox.ControlPermissions.ApplyPermissionType()
            .ModelGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ModuleSerialNoTextBox.ControlPermissions.ApplyPermissionType()
            .ModuleSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NoOfCapsTextBox.ControlPermissions.ApplyPermissionType()
            .NoOfCapsTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .RepairAtCheckInYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ReturnReasonNameTextBox.ControlPermissions.ApplyPermissionType()
            .ReturnReasonNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ReverseRepairYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .ReverseRepairYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SIMIMEINoTextBox.ControlPermissions.ApplyPermissionType()
            .SIMIMEINoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SIMRecoveredYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .SIMRecoveredYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .StockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .StockCageStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .StockLayerStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .HasCheckInPhotoCheckBox.ControlPermissions.ApplyPermissionType()
            .HasCheckInPhotoCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsDuplicateCheckInCheckBox.ControlPermissions.ApplyPermissionType()
            .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
            .LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
            .SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SuggestedStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .SuggestedStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
            .AssetModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .CompositeOwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
            .CompositeOwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ServiceContractFullNameTextBox.ControlPermissions.ApplyPermissionType()
            .ServiceContractFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_AddPhotoButton.ControlPermissions.ApplyPermissionType()
            .Main_ClearPhotoButton.ControlPermissions.ApplyPermissionType()
            .Main_ViewPhotoButton.ControlPermissions.ApplyPermissionType()
            .Main_AddStockCageButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' Events are suppressed while the cached combo items are cleared, so clearing them fires
        ' no handlers. Events are turned back on before Refresh so that binding behaves normally.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.AssetTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.BadgeClientIDComboBox_CACHEITEM = Nothing
        SCREENDATA.CleanAtCheckInYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.LabelClientIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ManufacturerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ManufactureYearComboBox_CACHEITEM = Nothing
        SCREENDATA.RepairAtCheckInYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ReverseRepairYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.SIMRecoveredYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.AssetModelIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False from Initialise at this point, so the first Refresh always
        ' reloads every control from the data binder.
        Refresh()

        ' Pressing Enter in the dialog triggers the save button.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DataBinder.SetControlInitialValues()

        ' This is set last. From here on, Refresh reloads controls only when the binder is dirty
        ' or the screen data is invalid.
        IsInitialised = True

    End Sub

    Public Overrides Sub PostShowScreen()

        Try
            CustomMethodResult = _customMethods.PostShowScreen()
            ' Any message from the post-show custom method, even with a successful result, becomes
            ' a ScreenDataException and aborts the screen.
            If CustomMethodResult.HasMessage Then Throw New Common.Structures.ScreenDataException(CustomMethodResult)
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckIn\SalesOrderLine_CheckIn.Editor\Configuration.vb", "PostShowScreen")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckIn\SalesOrderLine_CheckIn.Editor\Configuration.vb", "PostShowScreen")
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Sub Refresh()

        Try
            ' Example: right after ShowScreen, IsInitialised is True, the binder is clean and the
            ' data is valid, so the controls keep their values. Only permissions, subtitle, state,
            ' focus and colours are updated. A save that clears IsInitialised forces a full
            ' reload.
            If (IsInitialised = False) OrElse (_dataBinder.IsDirty = True) OrElse (SCREENDATA.IsValid = False) Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            ' Permissions are refreshed before ApplyTrafficLight, which reapplies the asset-match
            ' text box's permission after recolouring it.
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
            _businessLogic.RefreshState()
            SelectInitialControl()
            _businessLogic.ApplyTrafficLight()

            ' The menu counts are refreshed only when the global refresh flag is set.
            If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckIn\SalesOrderLine_CheckIn.Editor\Configuration.vb", "Refresh")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckIn\SalesOrderLine_CheckIn.Editor\Configuration.vb", "Refresh")
        Finally
            ' Unlike Initialise and PostShowScreen, this also requires IsNotValidation, so an
            ' abort caused by validation does not raise a critical error.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' Asks View to build the layout panel on every call.
        Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)

        ' Key handling is forwarded unchanged to the business logic.
        _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectInitialControl()
        ' Focus goes to InitialControl when it is set. Otherwise it falls back to the first
        ' tab-stop control.
        If (InitialControl IsNot Nothing) Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

#Region "Refresh Helper Functions"
    ''' <summary>
    ''' Walks the tab order, skipping controls whose TabStop is False, and counts each hop in
    ''' currentIndex. Example with the defaults: the first hop makes currentIndex 1. If 50 controls
    ''' in a row have no tab stop, the next call raises the index to 51, which is over limit, so it
    ''' returns Nothing instead of recursing forever. It also returns Nothing when the form has no
    ''' next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
            Return nextControl
        End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' wrap makes movement past the last control return to the first. tabStopOnly and nested
        ' limit the choice to tab-stop controls, including those inside containers.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Passing the form itself as the starting control selects the first tab-stop control on
        ' it.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        ' Only a NonMaskedTextBox has its selection reset after receiving focus. Other control
        ' types are left as they are.
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub
#End Region


End Class
End Namespace
