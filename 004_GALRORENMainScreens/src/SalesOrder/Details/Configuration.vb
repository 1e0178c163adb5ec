' Drives the consignment order details screen. It checks access, builds the screen's
' collaborators, applies control permissions, clears cached data when the screen is shown, and
' refreshes only the content of the selected tab. Initialise creates the fields, custom methods,
' data binder, business logic, controller and view, passing this object to each so they share its
' state. ShowScreen clears caches and grids with events suppressed, then calls Refresh before
' setting IsInitialised, so a ShowScreen that follows Initialise runs Refresh's first-pass
' branches. Failures in Initialise and Refresh set the abort-and-close state and report a critical
' screen error to the main form.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace SalesOrder.Details
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " Attributes "
  ''' <summary>
  ''' These collaborators are created in Initialise only when still Nothing, so a later Initialise
  ''' reuses the existing instances instead of replacing them.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods
#End Region

#Region " Properties "
  ''' <summary>
  ''' True only while Refresh rebuilds a line tab's filters; Refresh resets it to False right after
  ''' each rebuild.
  ''' </summary>
  Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
  ''' <summary>
  ''' Per-tab flags that Initialise clears. While a flag is False, Refresh rebuilds that tab's
  ''' filters. It is set True only after the tab's grids and permissions have refreshed without an
  ''' abort.
  ''' </summary>
  Public Property SalesOrderLineTab_IsInitialised As Boolean = False
  Public Property SalesOrderTransferLineTab_IsInitialised As Boolean = False
  ''' <summary>
  ''' Holds the parameters given to Initialise. On the first refresh, Refresh reads its tab flags to
  ''' choose the opening tab.
  ''' </summary>
  Public Property SpawnParameters As SpawnParameters
  ''' <summary>
  ''' Holds the result of the last PostRefresh call, which Refresh checks for a screen data
  ''' exception or a user message.
  ''' </summary>
  Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

  ''' <summary>
  ''' Looks up the content panel on every read, never caching it. The focus helpers below walk this
  ''' panel's controls.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Screen = ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      BusinessLogic = _businessLogic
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

  ''' <summary>
  ''' Compares the active control's name only, so any control named "CancelButton" on the content
  ''' panel makes this True.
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

#Region " Public Methods "
  ''' <summary>
  ''' Clears the initialised flags and any earlier abort state before the permission check, so a
  ''' re-initialised screen starts from a clean state even when access is then denied.
  ''' </summary>
  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    IsInitialised = False
    SalesOrderLineTab_IsInitialised = False
    SalesOrderTransferLineTab_IsInitialised = False
    ClearAbortAndClose()
    ScreenName = "SalesOrder.Details"
    ScreenTitle = "Consignment Order Details"

    ' When the user's permission for this security group is AccessDenied, no collaborators are
    ' built and no view is initialised. AccessDenied receives a log text, a user message and the
    ' calling method's name.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Order Details") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Consignment Order Details"), "You do not have permission to access to this screen", "Initialise")
    Else
      Try
        ' Fields is created first. Each collaborator is then built with this configuration as its
        ' owner, and the Is Nothing checks keep existing instances across repeated calls.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        ' The custom methods initialise before the default tab is chosen and the view initialises.
        _customMethods.Initialise()

        Fields.Tabs.SelectDefaultTab()
        _view.Initialise()
      Catch sde As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' This runs after either catch block, so any failure during setup is reported to the main
        ' form as a critical screen error.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End If
  End Sub
  ''' <summary>
  ''' Applies each control's own permission settings, covering fields, their labels, action buttons,
  ''' tabs, save buttons and filter combo boxes. A control added to the screen gets no permission
  ''' applied unless it has its own line here.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .ActualDeliveryDateTimeTextBox.ControlPermissions.ApplyPermissionType()
      .ActualDeliveryDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
      .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .DeliveryPalletCountTextBox.ControlPermissions.ApplyPermissionType()
      .DeliveryPalletCountTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ExpectedPalletCountTextBox.ControlPermissions.ApplyPermissionType()
      .ExpectedPalletCountTextBox_Label.ControlPermissions.ApplyPermissionType()
      .IsChargeableCheckBox.ControlPermissions.ApplyPermissionType()
      .IsChargeableCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .IsNonConformingCheckBox.ControlPermissions.ApplyPermissionType()
      .IsNonConformingCheckBox_Label.ControlPermissions.ApplyPermissionType()
      .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
      .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .NonConformanceNotesTextBox.ControlPermissions.ApplyPermissionType()
      .NonConformanceNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
      .OrderDateTimeTextBox.ControlPermissions.ApplyPermissionType()
      .OrderDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
      .OrderNotesTextBox.ControlPermissions.ApplyPermissionType()
      .OrderNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
      .OriginatorClientNameTextBox.ControlPermissions.ApplyPermissionType()
      .OriginatorClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .RepatriatedFromClientNameTextBox.ControlPermissions.ApplyPermissionType()
      .RepatriatedFromClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SalesOrderLoadIDSelector.ControlPermissions.ApplyPermissionType()
      .SalesOrderLoadIDSelector_Label.ControlPermissions.ApplyPermissionType()
      .SalesOrderLoadIDSelector_Button.ControlPermissions.ApplyPermissionType()
      .SalesOrderNoTextBox.ControlPermissions.ApplyPermissionType()
      .SalesOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SalesOrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()
      .SalesOrderStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SalesOrderTypeNameTextBox.ControlPermissions.ApplyPermissionType()
      .SalesOrderTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ScheduledCollectionDateTextBox.ControlPermissions.ApplyPermissionType()
      .ScheduledCollectionDateTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ScheduledDeliveryDateTextBox.ControlPermissions.ApplyPermissionType()
      .ScheduledDeliveryDateTextBox_Label.ControlPermissions.ApplyPermissionType()
      .TransportCostTextBox.ControlPermissions.ApplyPermissionType()
      .TransportCostTextBox_Label.ControlPermissions.ApplyPermissionType()
      .UnloadedWeightTextBox.ControlPermissions.ApplyPermissionType()
      .UnloadedWeightTextBox_Label.ControlPermissions.ApplyPermissionType()
      .WeighbridgeTicketNameTextBox.ControlPermissions.ApplyPermissionType()
      .WeighbridgeTicketNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CollectionAddressIDComboBox.ControlPermissions.ApplyPermissionType()
      .CollectionAddressIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceGroupTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .FileListBox.ControlPermissions.ApplyPermissionType()
      .FileListBox_Label.ControlPermissions.ApplyPermissionType()
      .ActualDeliveryTextTextBox.ControlPermissions.ApplyPermissionType()
      .ActualDeliveryTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .AddedTextTextBox.ControlPermissions.ApplyPermissionType()
      .AddedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CancelledTextTextBox.ControlPermissions.ApplyPermissionType()
      .CancelledTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CheckedInTextTextBox.ControlPermissions.ApplyPermissionType()
      .CheckedInTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ConfirmedTextTextBox.ControlPermissions.ApplyPermissionType()
      .ConfirmedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .DisposalReportSentTextTextBox.ControlPermissions.ApplyPermissionType()
      .DisposalReportSentTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .LastUpdatedTextTextBox.ControlPermissions.ApplyPermissionType()
      .LastUpdatedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .RepatriationReportSentTextTextBox.ControlPermissions.ApplyPermissionType()
      .RepatriationReportSentTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .TriageConsignmentReportSentTextTextBox.ControlPermissions.ApplyPermissionType()
      .TriageConsignmentReportSentTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .TriageOriginatorReportSentTextTextBox.ControlPermissions.ApplyPermissionType()
      .TriageOriginatorReportSentTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SalesOrder_ConfirmButton.ControlPermissions.ApplyPermissionType()
      .EditSalesOrder_DeliveryButton.ControlPermissions.ApplyPermissionType()
      .CheckInSalesOrderButton.ControlPermissions.ApplyPermissionType()
      .CancelSalesOrderButton.ControlPermissions.ApplyPermissionType()
      .Main_AddFileRefButton.ControlPermissions.ApplyPermissionType()
      .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
      .Main_EditSalesOrderLoadButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderLine_ExportSalesOrder_ConfirmationButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderTransferLine_EditSalesOrderTransferLineImportButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderTransferLine_ExportSalesOrderTransferLineButton.ControlPermissions.ApplyPermissionType()
      .StockLocation_DeliveryPallet_PrintAllLabelsButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderAssetType_SelectAllButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderAssetType_DeselectAllButton.ControlPermissions.ApplyPermissionType()
      .AuditTrail_UndoDeliveryButton.ControlPermissions.ApplyPermissionType()
      .AuditTrail_ExportSalesOrder_RepatriationButton.ControlPermissions.ApplyPermissionType()
      .AuditTrail_ExportSalesOrder_TriageOriginatorButton.ControlPermissions.ApplyPermissionType()
      .AuditTrail_ExportSalesOrder_TriageConsignmentButton.ControlPermissions.ApplyPermissionType()
      .AuditTrail_ExportSalesOrder_DisposalButton.ControlPermissions.ApplyPermissionType()
      .AuditTrail_SendDispsoalServiceSummaryButton.ControlPermissions.ApplyPermissionType()
      .AuditTrail_SendTriageConsignmentServiceSummaryButton.ControlPermissions.ApplyPermissionType()
      .AuditTrail_SendTriageOriginatorServiceSummaryButton.ControlPermissions.ApplyPermissionType()
      .AuditTrail_SendRepatriationServiceSummaryButton.ControlPermissions.ApplyPermissionType()
      .MainTab.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
      .SalesOrderLineSaveButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderTransferLineTab.ControlPermissions.ApplyPermissionType()
      .SalesOrderTransferLineSaveButton.ControlPermissions.ApplyPermissionType()
      .StockLocation_DeliveryPalletTab.ControlPermissions.ApplyPermissionType()
      .SalesOrderAssetTypeTab.ControlPermissions.ApplyPermissionType()
      .SalesOrderAssetTypeSaveButton.ControlPermissions.ApplyPermissionType()
      .InvoiceSettingsTab.ControlPermissions.ApplyPermissionType()
      .InvoiceSettingsSaveButton.ControlPermissions.ApplyPermissionType()
      .SalesOrderFileTab.ControlPermissions.ApplyPermissionType()
      .SalesOrderFileSaveButton.ControlPermissions.ApplyPermissionType()
      .AuditTrailTab.ControlPermissions.ApplyPermissionType()
      .SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SalesOrderLine_AssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SalesOrderLine_OriginalServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SalesOrderTransferLine_AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
  ''' <summary>
  ''' Suspends tab drawing and suppresses events while it clears every cached data item, filter
  ''' selection and grid. This way, setting a filter's SelectedValue to Nothing does not trigger
  ''' handlers against half-cleared data.
  ''' </summary>
  Public Overrides Sub ShowScreen()
    Fields.Tabs.SuspendDrawing()
    WFSV.IsSuppressEvents = True

    SCREENDATA.CacheItem = Nothing
    TAB_SALESORDERLINE_FILTER_DATA.FilterAssetMatchTypeID_CACHEITEM = Nothing
    Fields.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.SelectedValue = Nothing
    TAB_SALESORDERLINE_FILTER_DATA.AssetStatusID_CACHEITEM = Nothing
    Fields.SalesOrderLine_AssetStatusIDFilterComboBox.SelectedValue = Nothing
    TAB_SALESORDERLINE_FILTER_DATA.OriginalServiceContractID_CACHEITEM = Nothing
    Fields.SalesOrderLine_OriginalServiceContractIDFilterComboBox.SelectedValue = Nothing
    TAB_SALESORDERTRANSFERLINE_FILTER_DATA.AssetTypeID_CACHEITEM = Nothing
    Fields.SalesOrderTransferLine_AssetTypeIDFilterComboBox.SelectedValue = Nothing
    SCREENDATA.CollectionAddressIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
    SalesOrderLineGrid_DATA.CacheItem = Nothing
    Fields.SalesOrderLineGrid.Clear()
    SalesOrderTransferLineGrid_DATA.CacheItem = Nothing
    SalesOrderTransferLineGrid_DATA.ServiceContractID_CACHEITEM = Nothing
    SalesOrderTransferLineGrid_DATA.SuggestedOwnerClientID_CACHEITEM = Nothing
    Fields.SalesOrderTransferLineGrid.Clear()
    StockLocation_DeliveryPalletGrid_DATA.CacheItem = Nothing
    Fields.StockLocation_DeliveryPalletGrid.Clear()
    SalesOrderAssetTypeGrid_DATA.CacheItem = Nothing
    Fields.SalesOrderAssetTypeGrid.Clear()
    SalesOrderFileGrid_DATA.CacheItem = Nothing
    Fields.SalesOrderFileGrid.Clear()

    ' Events are re-enabled before Refresh and SetControlInitialValues, so handlers run normally
    ' during the reload.
    WFSV.IsSuppressEvents = False
    Refresh()
    DataBinder.SetControlInitialValues()

    ' Set only after Refresh has finished. The Refresh call above therefore still sees
    ' IsInitialised as False when ShowScreen follows Initialise.
    IsInitialised = True
  End Sub
  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()

      ' Controls are rebound from data on the first refresh, when the binder is dirty, or when the
      ' screen data reports itself invalid. Otherwise the bound values are left as they are.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
        _dataBinder.RefreshControls()
      End If

      ' Set before the tab branches below, which reload grids only while this flag is True.
      IsContentShowing = True

      ' Drag and drop is set up once, on the first refresh only.
      If Not IsInitialised Then _businessLogic.InitialiseDragDrop()

      ' On the first refresh, the spawn parameters can pick the opening tab. The three checks run
      ' in order, so if several flags are set, the last match wins. For example, with both the
      ' sales order line and delivery pallet flags set, StockLocation_DeliveryPallet ends up
      ' selected.
      If Not IsInitialised Then
        If SpawnParameters.IsSalesOrderLineTab Then
          Fields.Tabs.SelectTab("SalesOrderLine")
          IsScreenTabFilterRefreshInProgress = True
          IsScreenTabFilterRefreshInProgress = False
        End If
      End If

      If Not IsInitialised Then
        If SpawnParameters.IsSalesOrderTransferLineTab Then
          Fields.Tabs.SelectTab("SalesOrderTransferLine")
          IsScreenTabFilterRefreshInProgress = True
          IsScreenTabFilterRefreshInProgress = False
        End If
      End If

      If Not IsInitialised Then
        If SpawnParameters.IsStockLocation_DeliveryPalletTab Then
          Fields.Tabs.SelectTab("StockLocation_DeliveryPallet")
        End If
      End If

      ' Each caption is reset to its default on every refresh and then switched by state, so it
      ' follows confirm or check-in changes made between refreshes. A confirmed order, for
      ' example, shows "Un-Confirm".
      Fields.SalesOrder_ConfirmButton.Caption = "Confirm Order"
      If Fields.IsConfirmed Then
        Fields.SalesOrder_ConfirmButton.Caption = "Un-Confirm"
      End If
      Fields.CheckInSalesOrderButton.Caption = "Complete Check In"
      If Fields.IsCheckedIn Then
        Fields.CheckInSalesOrderButton.Caption = "Undo Check In"
      End If

      ' Only the selected tab loads its data. Tabs that are never selected keep their grids empty
      ' until they are visited.
      Select Case Fields.Tabs.SelectedTab
        Case "Main"
          _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
        Case "SalesOrderLine"
          ' Filters are rebuilt on the tab's first visit or when the tab's filter data no longer
          ' validates against the fields. The progress flag wraps only that rebuild.
          IsScreenTabFilterRefreshInProgress = True
          If Not SalesOrderLineTab_IsInitialised OrElse Not TAB_SALESORDERLINE_FILTER_DATA.IsValid(Fields) Then
            _dataBinder.RefreshTabFilters_SalesOrderLineTab()
          End If
          IsScreenTabFilterRefreshInProgress = False
          If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLineTab(Nothing, Nothing)
          ' Exit Sub inside Try still runs the Finally block, so an abort raised by the grid
          ' refresh reaches the critical-error path. The remaining steps, including PostRefresh,
          ' tab counts and the traffic light, are skipped.
          If IsAbortAndClose Then Exit Sub
          _businessLogic.SalesOrderLine_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
          ' Set only when the refresh was not aborted, so an aborted first visit rebuilds the
          ' filters on the next visit.
          SalesOrderLineTab_IsInitialised = True
        Case "SalesOrderTransferLine"
          IsScreenTabFilterRefreshInProgress = True
          If Not SalesOrderTransferLineTab_IsInitialised OrElse Not TAB_SALESORDERTRANSFERLINE_FILTER_DATA.IsValid(Fields) Then
            _dataBinder.RefreshTabFilters_SalesOrderTransferLineTab()
          End If
          IsScreenTabFilterRefreshInProgress = False
          If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderTransferLineTab(Nothing, Nothing)
          If IsAbortAndClose Then Exit Sub
          _businessLogic.SalesOrderTransferLine_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
          SalesOrderTransferLineTab_IsInitialised = True
        Case "StockLocation_DeliveryPallet"
          If IsContentShowing Then _businessLogic.RefreshGrids_StockLocation_DeliveryPalletTab(Nothing, Nothing)
          If IsAbortAndClose Then Exit Sub
        Case "SalesOrderAssetType"
          If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderAssetTypeTab(Nothing, Nothing)
          If IsAbortAndClose Then Exit Sub
          _businessLogic.SalesOrderAssetType_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
        Case "InvoiceSettings"
          _businessLogic.InvoiceSettings_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
        Case "SalesOrderFile"
          If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderFileTab(Nothing, Nothing)
          If IsAbortAndClose Then Exit Sub
          _businessLogic.SalesOrderFile_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
        ' The AuditTrail tab has no refresh work in this method.
        Case "AuditTrail"
      End Select

      ' The header subtitle is taken from the data binder on every refresh, after the tab data has
      ' loaded.
      Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

      CustomMethodResult = _customMethods.PostRefresh()

      ' A screen data exception from the custom method is rethrown so it follows the same catch
      ' and abort path as any other screen data error. A plain message is shown in an OK box, and
      ' the refresh then continues.
      If CustomMethodResult.IsScreenDataException Then Throw New GALROREN.Common.Structures.ScreenDataException(CustomMethodResult)
      If CustomMethodResult.HasMessage Then
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage)
      End If

      ' State, focus, tab counts and the traffic light are applied after all data and permissions
      ' for the selected tab are in place.
      _businessLogic.RefreshState()

      SelectInitialControl()

      _businessLogic.ApplyTabCount()
      _businessLogic.ApplyTrafficLight()

      ' The main menu items are refreshed only when the application-level flag asks for it.
      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Fields.Tabs.ResumeDrawing()

    Catch sde As GALROREN.Common.Structures.ScreenDataException
      SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' The abort path runs only when validation is not involved. It clears the dirty flag and
      ' reapplies the Main tab permissions before the main form is told about the critical error.
      If IsAbortAndClose AndAlso IsNotValidation Then
        DataBinder.IsDirty = False
        BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub
  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    ' The view builds the layout panel, so Initialise must already have created _view.
    GetScreenView = _view.CreateScreen()
  End Function
  Public Overrides Sub KeyDown(key As KeyEventArgs)
    ' All key handling is delegated to the business logic.
    _businessLogic.KeyDown(key)
  End Sub
  Public Overrides Sub SelectNext()
    ' Fields stays Nothing until Initialise has built it, for example when access was denied, so
    ' tab navigation does nothing until then.
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
      Fields.Tabs.SelectNext()
    End If
  End Sub
  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
      Fields.Tabs.SelectPrevious()
    End If
  End Sub
  ''' <summary>
  ''' Focuses the control set as InitialControl when there is one. Otherwise it falls back to the
  ''' first tab stop on the content panel.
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
  ''' Walks the content panel's tab order recursively, skipping controls whose TabStop is False.
  ''' currentIndex counts the lookups, and limit caps them. With the defaults, the first call raises
  ''' the index to 1, and the call that would raise it to 51 returns Nothing. The result is
  ''' therefore Nothing after 50 lookups that find no tab stop, or when the panel has no further
  ''' control in that direction.
  ''' </summary>
  Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
      nextControl = GetNextControl(nextControl, isForward, currentIndex, limit)
    End If

    Return nextControl
  End Function
  Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
    ' Unlike GetNextControl, this skips non-tab-stop controls itself, searches nested containers
    ' and wraps around from the last control to the first.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
  Friend Sub SelectFirstControl()
    ' Starting the search from the panel itself moves forward to its first tab stop. If that
    ' control is a NonMaskedTextBox, its selection is then reset.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
  End Sub
#End Region

End Class
End Namespace
