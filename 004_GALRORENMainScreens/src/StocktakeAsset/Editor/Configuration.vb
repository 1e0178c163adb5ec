' Sets up a stocktake asset editor dialog on top of a base screen configuration. It fixes the
' dialog size, name and title, refuses entry when the user's "Asset ReSort" permission is
' AccessDenied, and builds the field, custom method, data binder, business logic, controller and
' view helpers, each handed this configuration. Those helpers reach shared state back through the
' Friend properties here. The expected order is Initialise, then ShowScreen, which clears cached
' combo selections, runs Refresh and only then marks the screen initialised. Failures in
' Initialise, Refresh and ScreenClosed go to SetAbortAndClose and then to the main form's critical
' error handler.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StocktakeAsset.Editor
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Constructor"

    ''' <summary>
    ''' Reset-on-save starts on, while IsCloseOnSave starts False and is forced back to False each
    ''' time ShowScreen runs.
    ''' </summary>
    Public Sub New()
      Me.IsResetOnSave = True
    End Sub

#End Region

#Region "Private Fields"

    ''' <summary>
    ''' Each helper is built in Initialise only while still Nothing, so a repeated Initialise reuses
    ''' the same instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#End Region

#Region "Public Properties"

    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Holds the latest custom method result; it is overwritten by PostInitialise during the first
    ''' Refresh and by ScreenClosed.
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult

    Friend Property IsCloseOnSave As Boolean = False

    Friend Property IsResetOnSave As Boolean

#End Region

#Region "Friend Properties"

    ''' <summary>
    ''' Declared without a type, so it is Object and every member reached through it, such as
    ''' ActiveControl or GetNextControl, is resolved late bound on the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return Me.DialogForm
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
    ''' Hides the base Fields by casting the base _fields storage to this screen's Fields type; it
    ''' is Nothing until Initialise has created it.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' Depends on the cancel button's control Name being exactly "CancelButton"; any other focused
    ''' control gives False.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region "Public Methods"

#Region "Initialisation"
    ''' <summary>
    ''' Stores the spawn parameters and clears the initialised flag and any earlier abort state, so
    ''' a previous run's abort does not carry into this one.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      Me.IsInitialised = False
      ClearAbortAndClose()

      ' *** Sizes ***
      Me.DialogWidth = 1070
      Me.DialogHeight = 632
      ' *** Screen Name ***
      Me.ScreenName = "StocktakeAsset.Editor"
      ' *** Screen Title ***
      Me.ScreenTitle = "Add Stocktake Asset"

      ' Only the AccessDenied permission type stops the screen; any other type lets setup
      ' continue. This check and its Return sit before the Try, so the Finally below does not run
      ' for a denied user.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset ReSort", False) = PermissionType.AccessDenied Then
        Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset ReSort"), "You do not have permission to access to this screen", "Initialise")
        Return
      End If

      Try

        ' Fields come first and the view last; each constructor receives this configuration rather
        ' than each other.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        ' Runs only after every helper exists, so the custom step can use any of them through this
        ' configuration.
        _customMethods.Initialise()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\Configuration.vb", "Initialise")
      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\Configuration.vb", "Initialise")
      Finally
        If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Each control and its label get their permission type applied separately; a control added to
    ''' Fields gets no permissions here unless it is listed too.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
        .AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        .AssetStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
        .AssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .BadgeClientIDComboBox.ControlPermissions.ApplyPermissionType()
        .BadgeClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .CompositeOwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .CompositeOwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .DispatchOrderNoTextBox.ControlPermissions.ApplyPermissionType()
        .DispatchOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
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
        .ReturnReasonNameTextBox.ControlPermissions.ApplyPermissionType()
        .ReturnReasonNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ServiceContractNameTextBox.ControlPermissions.ApplyPermissionType()
        .ServiceContractNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CriticalFailureCategoryNameTextBox.ControlPermissions.ApplyPermissionType()
        .CriticalFailureCategoryNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .HasStocktakeAssetFileCheckBox.ControlPermissions.ApplyPermissionType()
        .HasStocktakeAssetFileCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
        .LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
        .ParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ReSortParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .ReSortParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ReSortStockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .ReSortStockLayerStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
        .SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SuggestedStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .SuggestedStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .WorkflowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
        .WorkflowTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
        .AssetModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StocktakeItemStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        .StocktakeItemStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        ' The buttons have no paired label, so only the button itself is listed.
        .Main_AddStockLocationButton.ControlPermissions.ApplyPermissionType()
        .Main_AddPhotoButton.ControlPermissions.ApplyPermissionType()
        .Main_ViewPhotoButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With

    End Sub
#End Region

#Region "Overridable Methods"

    ''' <summary>
    ''' Cache items are cleared while the global suppress flag is set, and the flag is released
    ''' before Refresh so Refresh's own changes raise events normally.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.BadgeClientIDComboBox_CACHEITEM = Nothing
      SCREENDATA.LabelClientIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ManufacturerIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ManufactureYearComboBox_CACHEITEM = Nothing
      SCREENDATA.AssetModelIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      ' IsInitialised is still False here, so this Refresh always reloads the controls and runs
      ' PostInitialise; it becomes True only at the end of this method.
      Me.Refresh()

      ' Pressing Enter in the dialog triggers the save button.
      Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

      Me.DataBinder.SetControlInitialValues()

      IsCloseOnSave = False

      Me.IsInitialised = True

    End Sub
    ''' <summary>
    ''' Shows the result's UserMessage, whereas Refresh shows Message for a validation result.
    ''' </summary>
    Public Overrides Sub ScreenClosed()

      Try

        CustomMethodResult = _customMethods.ScreenClosed()
        If CustomMethodResult.HasMessage Then
          MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
        End If

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\Configuration.vb", "ScreenClosed")
      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\Configuration.vb", "ScreenClosed")
      Finally
        If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub
    Public Overrides Sub Refresh()
      Try

        ' On the first pass IsInitialised is False, so controls always reload; later passes reload
        ' only when the binder is dirty or the screen data is invalid, and clean valid data skips
        ' the reload.
        If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        Me.IsContentShowing = True

        ' A validation message from PostInitialise is shown and the screen closes via
        ' ValidateAndClose, skipping permissions, subtitle, state and focus. Any other message
        ' becomes a ScreenDataException, caught below and passed to SetAbortAndClose.
        If Not Me.IsInitialised Then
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

        ' Permissions are refreshed before the subtitle, state, initial focus and traffic light
        ' are applied.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ValueChanged, Nothing)
        Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
        _businessLogic.RefreshState()
        SelectInitialControl()
        _businessLogic.ApplyTrafficLight()

        ' Only when the application flag asks for it does the main form refresh its menu items.
        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\Configuration.vb", "Refresh")
      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\Configuration.vb", "Refresh")
      Finally
        ' Unlike the other handlers, this also requires IsNotValidation before raising the
        ' critical error.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub
    ''' <summary>
    ''' Delegates to the view helper, so Initialise must have created it first.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function
    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Focuses the configured initial control when set; otherwise the first control in tab order is
    ''' selected.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        Me.SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Walks the tab order recursively, skipping controls whose TabStop is False, with currentIndex
    ''' counting the steps. With the default limit of 50, the first call raises the index to 1; if
    ''' the 50th control found still has TabStop False, the next call raises it to 51 and returns
    ''' Nothing, so at most 50 controls are examined. A Nothing from the form itself is returned at
    ''' once.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing
      currentControl = Screen.GetNextControl(currentControl, isForward)
      If currentControl IsNot Nothing AndAlso currentControl.TabStop = False Then
        Return GetNextControl(currentControl, isForward, currentIndex, limit)
      Else
        Return currentControl
      End If
    End Function

    ''' <summary>
    ''' Selects the next control with TabStop set, searching nested containers and wrapping around
    ''' at the end of the tab order.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects its first tab stop; a NonMaskedTextBox that receives
      ' focus has its selection reset afterwards.
      Screen.SelectNextControl(Screen, True, True, True, True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End Sub

#End Region

#End Region

  End Class
End Namespace
