' Drives the invoiceable activity breakdown list screen. It creates the Fields, DataBinder,
' BusinessLogic, Controller and View helpers and passes this object to each of them, so they all
' share the same state. Initialise checks the "Client Invoices" permission, builds the helpers,
' selects the default tab and initialises the view. ShowScreen clears cached filter and grid data,
' calls Refresh, and only then marks the screen initialised. Refresh decides whether the content
' panel shows, reloads the grid and sets the filter panel state. Errors in Initialise and Refresh
' go through SetAbortAndClose and can end in ScreenCriticalError on the main form.
Namespace ClientInvoiceLine.List
Public Class Configuration
   Inherits RalnoRo.WinForms.Base.Configuration

#Region "Constructor"

   Public Sub New()
      MyBase.New()


      ' This is the auto-property's backing field. While it is False, Refresh keeps the content
      ' panel hidden, because IsContentShowing copies this flag once the filters are valid.
      _IsFilterButtonClicked = False


   End Sub

#End Region


#Region "props"

   Private _view As View
   Private _dataBinder As DataBinder
   Private _businessLogic As BusinessLogic
   Private _controller As Controller


   Public Property IsFilterButtonClicked As Boolean
   Public Property SpawnParameters As SpawnParameters



   ''' <summary>
   ''' This property is resolved from the screen window's content panel on every read.
   ''' GetNextControl, SelectNextControl and IsCancelButtonActive all navigate relative to this
   ''' panel.
   ''' </summary>
   Friend ReadOnly Property Screen
      Get
         Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
   ''' The cast narrows the base _fields to this screen's Fields type so that the filter controls
   ''' can be reached. It stays Nothing until Initialise creates it.
   ''' </summary>
   Friend Shadows ReadOnly Property Fields As Fields
      Get
         Return CType(_fields, Fields)
      End Get
   End Property


   ''' <summary>
   ''' This check matches only on the control name string, so it depends on the cancel control being
   ''' named exactly "CancelButton".
   ''' </summary>
   Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
         Return Screen.ActiveControl.Name = "CancelButton"
      End Get
   End Property

#End Region


#Region "Screen Functionality"

   Public Overrides Sub Initialise(spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      'set the SpawnParameters property to the new spawnParameters property
      Me.SpawnParameters = spawnParams

      ' Resetting this flag makes the next Refresh rebind the main filters and hide the content
      ' unless the screen was spawned with a call value.
      MyBase.IsInitialised = False
      ' This clears any abort left over from an earlier run, so the Finally block below reacts
      ' only to a failure in this call.
      ClearAbortAndClose()

      ScreenName = "ClientInvoiceLine.List"
      ScreenTitle = "Invoiceable Activity Breakdown"

      'check for access denied
      With RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext
         ' A denied user leaves before any helper is built, so on a first open Fields,
         ' BusinessLogic and the others stay Nothing.
         If .GetPermissionType("Client Invoices", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"), "You do not have permission to access to this screen")
            Exit Sub
         End If
      End With

      Try
         ' Each helper is created only when missing, so calling Initialise again reuses the
         ' existing instances. The order matters: Controller's constructor reads Fields and
         ' BusinessLogic to wire events, so both must already exist, and the View comes last.
         If _fields Is Nothing Then _fields = New Fields(Me)
         If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
         If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
         If _controller Is Nothing Then _controller = New Controller(Me)
         If _view Is Nothing Then _view = New View(Me)

         Fields.Tabs.SelectDefaultTab(True)

         _view.Initialise()

      Catch ex As GALROREN.Common.Structures.ScreenDataException
         SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         SetAbortAndClose(ex)
      Finally
         ' The Finally block runs whether the try block succeeded or failed, so a failure in
         ' either catch reaches the main form's critical-error handling.
         If IsAbortAndClose Then
            My.Forms.MainForm.ScreenCriticalError(Me)
         End If
      End Try

   End Sub


   Public Overrides Sub ApplyInitialPermissions()

      With Fields
         .ExportClientInvoiceLineButton.ControlPermissions.ApplyPermissionType()
         .GridTab.ControlPermissions.ApplyPermissionType()

         .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
         .ClientInvoiceIDFilterSelector.ControlPermissions.ApplyPermissionType()
         .InvoiceLineTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
         .ProcessedDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
         .HazardousBatteryConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
         .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
         .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
         .SmartMeterGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
         .HazardGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
         .ClientPriceIDFilterComboBox.ControlPermissions.ApplyPermissionType()
         .HasClientPriceFilterCheckBox.ControlPermissions.ApplyPermissionType()
         .HasNoClientPriceFilterCheckBox.ControlPermissions.ApplyPermissionType()
         .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
         .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
         .SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
         .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
         .DispatchOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
         .DispatchLoadNoFilterTextBox.ControlPermissions.ApplyPermissionType()
         .CertificateNoFilterTextBox.ControlPermissions.ApplyPermissionType()
         .StockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
      End With

   End Sub


   Public Overrides Sub ShowScreen()

      ' Drawing is resumed inside Refresh, which is called at the end of this method.
      Fields.Tabs.SuspendDrawing()

      ' Events stay suppressed while the caches and grids are cleared so that the clearing does
      ' not fire filter or grid handlers. The flag must be reset before Refresh runs.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

      ' Ten filter combo caches are cleared here, across this block and the one below.
      FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.HazardGroupID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = Nothing

      'Rebind the combos
      FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = Nothing

      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()

      ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
      Fields.ClientInvoiceLine_ExportGrid.Clear()

      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      Refresh()
      ' The screen is marked initialised only after the first Refresh, so that Refresh still sees
      ' IsInitialised as False and rebinds the filters.
      MyBase.IsInitialised = True
   End Sub


   Public Overrides Sub Refresh()

      Try

         Fields.Tabs.SuspendDrawing()

         ' Filters are rebound on the first show, when the binder reports changes, or when the
         ' cached filter panel data no longer validates against the current Fields.
         If (IsInitialised = False) OrElse (_dataBinder.IsDirty = True) OrElse FILTER_PANEL_DATA.IsValid(Fields) = False Then
            _dataBinder.RefreshMainFilters()
         End If

         'always expand filter panel if there is no data
         If _dataBinder.Filters_IsValid() = False OrElse ((Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised)) Then
            ' Invalid filters hide the content panel. A first show with no spawn call value also
            ' hides it and returns to the default tab.
            IsContentShowing = False
            Fields.Tabs.SelectDefaultTab(False)
         Else
            ' A spawn that carries a visible-filter value acts like a Filter click. For example,
            ' spawning with valid filters sets the flag to True, so the content shows and the grid
            ' loads without user input.
            If SpawnParameters.HasVisibleFilterSpawnCallValue Then
               IsFilterButtonClicked = True
            End If

            IsContentShowing = IsFilterButtonClicked
         End If

         'set the visibility of the containing panel to false - this will 
         'ensure that it is hidden when the screen is first displayed
         SetContentPanelVisibility(IsContentShowing)

         'Now refresh the data for the tabs
         Select Case Fields.Tabs.SelectedTab

            ' "Grid" is the only tab handled here, so other tab names skip the data reload.
            Case "Grid"

               'Don't refresh data if it hasn't yet been requested e.g. by clicking FilterButton
               If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

               ' The method returns here when the grid refresh aborted, and the Finally block
               ' still reports the error.
               If IsAbortAndClose Then Exit Sub

         End Select

         ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

         _businessLogic.RefreshState()

         SelectInitialControl()

         If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount = True Then My.Forms.MainForm.RefreshMenuItems()

         ' The filter panel collapses only when content is showing and auto-collapse is enabled.
         ' Otherwise it is expanded.
         If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel = True Then
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
         Else
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
         End If

         Fields.Tabs.ResumeDrawing()

      Catch ex As GALROREN.Common.Structures.ScreenDataException
         SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         SetAbortAndClose(ex)
      Finally
         ' Unlike Initialise, this check reports a critical error only when the abort is not a
         ' validation failure.
         If IsAbortAndClose AndAlso IsNotValidation Then
            My.Forms.MainForm.ScreenCriticalError(Me)
         End If
      End Try
   End Sub


   Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
   End Function


   Public Overrides Sub KeyDown(key As KeyEventArgs)


      _businessLogic.KeyDown(key)

   End Sub


   Public Overrides Sub SelectNext()

      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
         Fields.Tabs.SelectNext()
      End If

   End Sub


   Public Overrides Sub SelectPrevious()

      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
         Fields.Tabs.SelectPrevious()
      End If

   End Sub


   Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then
         InitialControl.Focus()
         InitialControl.Select()
      Else
         SelectFirstFilter()
      End If

   End Sub


   Friend Function GetNextControl(ByVal currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

      ' Each recursive call raises currentIndex. With the default limit of 50, a run of
      ' non-tab-stop controls makes the 51st call return Nothing instead of recursing forever.
      currentIndex += 1 'Ensures that infinite loop doesn't occur
      If currentIndex > limit Then Return Nothing

      ' This can also return Nothing when the panel has no further control, and that value is
      ' passed back unchanged.
      Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

      'TabStop property is used to identify invisible panels containing filters e.g. are expandable groups such as additional filters
      'and also identifies unavilable controls that are invisible e.g. when using modal permission types
      If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
         Return GetNextControl(nextControl, isForward, currentIndex, limit)
      Else
         Return nextControl
      End If

   End Function


   Friend Sub SelectNextControl(ByVal currentControl As Control, isForward As Boolean)
      ' The flags are tabStopOnly, nested and wrap, so selection skips non-tab-stop controls,
      ' enters child containers and wraps back to the start.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
   End Sub


   Friend Sub SelectFirstFilter()
      ' The search starts from the collapse button in the expanded filter panel, so focus lands on
      ' the first tab stop after it, wrapping around if needed.
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
   End Sub


   Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

      With Fields
         ' The content panel is looked up from the main form's dock. If it is not found, neither
         ' its visibility nor the collapse button's permission changes.
         Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

         If contentPanel IsNot Nothing Then
            contentPanel.Visible = isVisible

            If isVisible Then
               ' The collapse button is allowed only while content is visible, so the filter panel
               ' cannot be collapsed over an empty screen.
               .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Modifiable
            Else
               .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
            End If

         End If
      End With

   End Sub

#End Region

End Class
End Namespace
