' Sets up and drives the stock cage add dialog. Initialise checks the "Stock Cage Add" permission,
' builds the screen's helper objects once each and runs the custom initialisation. ShowScreen
' clears the cached combo selections, then refreshes the form and fills in initial values. Refresh
' rebinds data and reapplies permissions, state and focus. Errors in Initialise and Refresh pass
' through SetAbortAndClose; when the abort flag ends up set they are reported to the main form as
' a critical screen error. The helpers reach each other through this class's read-only properties,
' and State holds boolean flags fixed when it is constructed.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.BusinessLogic.Language
Imports System.Windows.Forms
Imports GALROREN.Common

Namespace StockLocation_StockCage.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Assigned from the ISpawnParameters argument of Initialise, which converts the interface
    ''' value to the concrete SpawnParameters type at that point.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult  
    ''' <summary>
    ''' By default the dialog closes after saving and is not reset; both are plain settable flags.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        'Reset control flags
        IsInitialised = False
        ' Clears any abort state left from an earlier run, so the Finally block below reports only
        ' failures flagged during this call.
        Call ClearAbortAndClose()

        'Form Size
        DialogWidth = 520
        DialogHeight = 632

        'Screen vars
        ScreenName = "StockLocation_StockCage.Editor"
        ScreenTitle = "Add Stock Cage"

        'Security
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Stock Cage Add", False) = PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for {"Stock Cage Add"} Security Group",
                         "You do not have permission to access to this screen",
                         "Initialise")
            Exit Sub
        End If

        'Create screen components
        Try
            ' Order matters: Controller's constructor reads Fields and BusinessLogic to attach its
            ' handlers, so both must exist before it runs. Each guard creates its component only
            ' once, so a repeated Initialise reuses the existing objects and does not attach the
            ' event handlers a second time.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            'Call methods
            Call _customMethods.Initialise()
        Catch ex As ScreenDataException
            ' A ScreenDataException supplies its own parameter text and user-facing message; any
            ' other exception is passed on with only the exception and the method name.
            Call SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, ,, NameOf(Initialise))
        Catch ex As Exception
            Call SetAbortAndClose(ex,,,,,, NameOf(Initialise))
        Finally
            ' Runs whether or not an exception occurred, so an abort flagged by either catch
            ' reaches the main form.
            If IsAbortAndClose Then Call My.Forms.MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        ' Each editable control and its label get their permission type applied as a pair,
        ' followed by the save button; a new field needs both of its lines here.
        With Fields
            .AssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .AssetTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientIDComboBox.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .IsInternalCheckBox.ControlPermissions.ApplyPermissionType()
            .IsInternalCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsStockCageForeignAssetCheckBox.ControlPermissions.ApplyPermissionType()
            .IsStockCageForeignAssetCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsStockCageRepatriationCheckBox.ControlPermissions.ApplyPermissionType()
            .IsStockCageRepatriationCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
            .LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .StockCageFailureCategoryIDComboBox.ControlPermissions.ApplyPermissionType()
            .StockCageFailureCategoryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .StockCageOwnerClientIDComboBox.ControlPermissions.ApplyPermissionType()
            .StockCageOwnerClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .StockCageReturnReasonIDComboBox.ControlPermissions.ApplyPermissionType()
            .StockCageReturnReasonIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .ParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockCageAssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
            .StockCageAssetModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .StockCageAssetStatusIDComboBox.ControlPermissions.ApplyPermissionType()
            .StockCageAssetStatusIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .StockCageServiceContractIDComboBox.ControlPermissions.ApplyPermissionType()
            .StockCageServiceContractIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .StockCageModelGroupIDComboBox.ControlPermissions.ApplyPermissionType()
            .StockCageModelGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        'Suppress the events
        WFSV.IsSuppressEvents = True

        'Clear Screen Data
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.AssetTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM = Nothing
        SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
        SCREENDATA.StockCageFailureCategoryIDComboBox_CACHEITEM = Nothing
        SCREENDATA.StockCageOwnerClientIDComboBox_CACHEITEM = Nothing
        SCREENDATA.StockCageReturnReasonIDComboBox_CACHEITEM = Nothing
        SCREENDATA.StockCageAssetModelIDComboBox_CACHEITEM = Nothing
        SCREENDATA.StockCageAssetStatusIDComboBox_CACHEITEM = Nothing
        SCREENDATA.StockCageServiceContractIDComboBox_CACHEITEM = Nothing
        SCREENDATA.StockCageModelGroupIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        'Refresh screen
        Refresh()

        'Set Accept button - triggers on enter
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

        'Set intial control values
        DataBinder.SetControlInitialValues()

        'Mark screen as initialised
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Rebinds unless all three hold: the screen is initialised, the binder is clean and
            ' SCREENDATA is valid. For example, a second Refresh with no edits and valid data
            ' keeps the current control values.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                'Refresh screen data
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            'Refresh control permissions
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Reactive, Nothing)
            _businessLogic.RefreshState()

            'Set Initial Control Focus
            SelectInitialControl()

            'Refresh main menu
            If APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
        Catch ex As ScreenDataException
            Call SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,,, NameOf(Refresh))
        Catch ex As Exception
            Call SetAbortAndClose(ex,,,,,, NameOf(Refresh))
        Finally
            ' Unlike in Initialise, an abort here is reported as critical only when
            ' IsNotValidation is also true.
            If IsAbortAndClose AndAlso IsNotValidation Then Call My.Forms.MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        Call _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' Falls back to the first tab stop on the form when no InitialControl is set.
        If InitialControl IsNot Nothing Then
            Call InitialControl.Focus()
            Call InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Walks the form's tab order from currentControl, recursing past controls whose TabStop is
    ''' False. currentIndex counts steps against limit: with the default of 50, the first call
    ''' raises the index to 1 and a 51st recursive call returns Nothing, so at most 50 controls are
    ''' examined. Nothing is also returned when the form has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If ctl IsNot Nothing AndAlso Not ctl.TabStop Then Return GetNextControl(ctl, isForward, currentIndex, limit)
        Return ctl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Uses the framework selection with nested containers and wrap, so moving forward from the
        ' last tab stop returns to the first.
        Call Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab stop, including controls nested in
        ' containers.
        Call Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        ' A NonMaskedTextBox that gains focus this way also has its selection reset.
        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then Call CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End Sub

    ''' <summary>
    ''' Typed as Object, so every call made through Screen in this class is late-bound against the
    ''' dialog form.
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

    Friend ReadOnly Property Fields() As Fields
        Get
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares by name, so only an active control named exactly "CancelButton" counts.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property


End Class


''' <summary>
''' Each property is read-only and set only by the constructor, so a State cannot change once built;
''' a default State has every flag False.
''' </summary>
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoConsignmentClientIDAndNotIsStockCageReoatriation As Boolean
    Public ReadOnly Property IsCheckedInServiceContractReq As Boolean
    Public ReadOnly Property IsGasRegulator As Boolean
    Public ReadOnly Property IsInternal As Boolean
    Public ReadOnly Property IsNotAllCriticalFailWithWarranty As Boolean
    Public ReadOnly Property IsNotStockCageRepatriation As Boolean
    Public ReadOnly Property IsStockCageForeignAsset As Boolean
    Public ReadOnly Property IsStockCageRepatriation As Boolean

    ''' <summary>
    ''' Arguments are assigned by position to the properties of the same names, so positional
    ''' callers must keep this order.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, HasNoConsignmentClientIDAndNotIsStockCageReoatriation As Boolean, IsCheckedInServiceContractReq As Boolean, IsGasRegulator As Boolean, IsInternal As Boolean, IsNotAllCriticalFailWithWarranty As Boolean, IsNotStockCageRepatriation As Boolean, IsStockCageForeignAsset As Boolean, IsStockCageRepatriation As Boolean)
        _Add = Add
        _Edit = Edit
        _HasNoConsignmentClientIDAndNotIsStockCageReoatriation = HasNoConsignmentClientIDAndNotIsStockCageReoatriation
        _IsCheckedInServiceContractReq = IsCheckedInServiceContractReq
        _IsGasRegulator = IsGasRegulator
        _IsInternal = IsInternal
        _IsNotAllCriticalFailWithWarranty = IsNotAllCriticalFailWithWarranty
        _IsNotStockCageRepatriation = IsNotStockCageRepatriation
        _IsStockCageForeignAsset = IsStockCageForeignAsset
        _IsStockCageRepatriation = IsStockCageRepatriation
    End Sub

End Structure
End Namespace
