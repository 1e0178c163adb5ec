' Sets up and drives the invoiceable-activity list screen. Initialise checks the "Client Invoices"
' security group, creates the collaborators (fields, custom methods, data binder, business logic,
' controller, view) and passes this configuration to each, then selects the default tab and
' initialises the view. ShowScreen clears cached filter items and the grid, calls Refresh, and
' only afterwards marks the screen initialised, so the first Refresh takes its first-run branches.
' Refresh decides from filter validity and IsFilterButtonClicked whether content shows, loads the
' grid tab, updates state and focus, and collapses or expands the filter panel. Failures in
' Initialise and Refresh go through SetAbortAndClose to the main form's critical-error handler.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Keys
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Primitives
Imports RalnoRo.WinForms.Security

Namespace ClientInvoiceLine_Summary.List
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  ''' <summary>
  ''' The collaborators are created once in Initialise, and each receives Me, so they all work on
  ''' this instance's state.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  Public Sub New()
    ' Starting True means that once the filters are valid, the content shows on the first Refresh
    ' without the filter button being pressed.
    IsFilterButtonClicked = True
  End Sub

#Region "Public Variables"

  Public Property IsFilterButtonClicked As Boolean
  Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Internal Variables"

  Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

#End Region

#Region "Internal Properties"

  Friend ReadOnly Property Screen As Object
    Get
      ' The panel is looked up by id on every access. Because it is typed Object, members such as
      ' ActiveControl and GetNextControl are resolved late-bound.
      Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
      ' This is only usable after Initialise has created _fields.
      Return DirectCast(_fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' This depends on the active control's Name being exactly "CancelButton".
      Return Me.Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#Region "Configuration Interface"

  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    ' DirectCast throws if the caller passed parameters of another ISpawnParameters type.
    Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

    Me.IsInitialised = False

    ' Any abort state left from an earlier run is cleared so that this initialisation can be
    ' judged on its own.
    Me.ClearAbortAndClose()

    Me.ScreenName = "ClientInvoiceLine_Summary.List"
    Me.ScreenTitle = "Invoiceable Activity"

    ' On denial, the method returns before any collaborator is created or the view is initialised.
    If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices", False) = PermissionType.AccessDenied Then
      Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"), "You do not have permission to access to this screen", "Initialise")
      Exit Sub
    End If

    Try

      '****************************************************
      ' Create the instance of all outer classes   
      '****************************************************

      '  When the fields object is initialised the screen
      '  inner field classes are also created within it.
      '----------------------------------------------------
      If _fields Is Nothing Then _fields = New Fields(Me)
      ' Each object is created only when missing, so calling Initialise again reuses the existing
      ' instances.
      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      '****************************************************
      ' Initialise the screen class objects 
      '****************************************************

      '----------------------------------------------------
      ' Custom methods not tied to a screen control
      '----------------------------------------------------
      Me.CustomMethods.Initialise()

      ' The default tab is chosen before the view is initialised.
      Me.Fields.Tabs.SelectDefaultTab(True)
      _view.Initialise()

    Catch ex As GALROREN.Common.Structures.ScreenDataException

      MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceLine_Summary\ClientInvoiceLine_Summary.List\Configuration.vb", "Initialise")

    Catch ex As Exception

      MyBase.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceLine_Summary\ClientInvoiceLine_Summary.List\Configuration.vb", "Initialise")

    Finally

      ' This runs after either catch, so any abort set above is reported to the main form.
      If MyBase.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)

    End Try

  End Sub

  ''' <summary>
  ''' This applies the configured permission to both buttons, the grid tab and each filter control.
  ''' The collapse button is left out here because SetContentPanelVisibility sets its permission.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()

    With Me.Fields

      .RefreshClientInvoiceLineButton.ControlPermissions.ApplyPermissionType()
      .ExportClientInvoiceLine_SummaryButton.ControlPermissions.ApplyPermissionType()

      .GridTab.ControlPermissions.ApplyPermissionType()

      .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ProcessedFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .ProcessedToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .InvoiceLineTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceIDFilterSelector.ControlPermissions.ApplyPermissionType()
      .HazardousBatteryConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .SmartMeterGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .HazardGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ClientPriceIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .HasClientPriceFilterCheckBox.ControlPermissions.ApplyPermissionType()
      .HasNoClientPriceFilterCheckBox.ControlPermissions.ApplyPermissionType()

    End With

  End Sub

  Public Overrides Sub ShowScreen()


    Me.Fields.Tabs.SuspendDrawing()
    ' Events are suppressed while the cached items and the grid are cleared, so the clearing
    ' triggers no handlers. They are re-enabled before Refresh so that its changes raise events
    ' normally.
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

    FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.HazardGroupID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = Nothing

    Grid_DATA.CacheItem = Nothing

    Me.Fields.Grid.Clear()


    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

    Me.Refresh()

    ' This is set after Refresh, so that Refresh sees IsInitialised False and refreshes the main
    ' filters and honours the spawn filter value.
    Me.IsInitialised = True


  End Sub

  Public Overrides Sub Refresh()

    Try

      Me.Fields.Tabs.SuspendDrawing()

      ' For example, on first show IsInitialised is False, so the filters are refreshed even when
      ' the binder is clean. A later refresh with a clean binder and valid filter data skips this
      ' step.
      If Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()

      If Not _dataBinder.Filters_IsValid() Then
        ' When the filters are invalid, the content is hidden regardless of IsFilterButtonClicked.
        Me.IsContentShowing = False

        Me.Fields.Tabs.SelectDefaultTab(False)
      Else
        If Not Me.IsInitialised Then
          ' Only on the first refresh does a spawn call carrying a visible filter value force the
          ' content to show.
          If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
            Me.IsFilterButtonClicked = True
          End If
        End If
        Me.IsContentShowing = Me.IsFilterButtonClicked
      End If

      Me.SetContentPanelVisibility(Me.IsContentShowing)

      Dim currentSelectedTab As String = Me.Fields.Tabs.SelectedTab

      Select Case currentSelectedTab
        Case "Grid"
          ' Grid data loads only when the Grid tab is selected and the content is showing.
          If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
          ' Exiting here still runs Finally, which resumes drawing and reports the abort.
          If IsAbortAndClose Then Exit Sub
      End Select

      Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

      _businessLogic.RefreshState()

      Me.SelectInitialControl()

      If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

      ' For example, with content showing and auto-collapse on, the panel collapses. With content
      ' hidden, it always expands so the filters stay reachable.
      If Me.IsContentShowing Then
        If RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
          RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
        Else
          RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
        End If
      Else
        RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
      End If


    Catch ex As GALROREN.Common.Structures.ScreenDataException

      MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceLine_Summary\ClientInvoiceLine_Summary.List\Configuration.vb", "Refresh")

    Catch ex As Exception

      MyBase.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceLine_Summary\ClientInvoiceLine_Summary.List\Configuration.vb", "Refresh")

    Finally

      Me.Fields.Tabs.ResumeDrawing()

      ' A critical error is raised only when the abort is also not a validation failure.
      If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)

    End Try

  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
  End Function

#End Region

  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
    ' Key handling is delegated entirely to the business logic.
    _businessLogic.KeyDown(key)
  End Sub

#Region "Keys"

  Public Overrides Sub SelectNext()
    ' The method returns quietly when Fields or Tabs has not been set yet.
    If Me.Fields Is Nothing OrElse Me.Fields.Tabs Is Nothing Then
      Exit Sub
    End If
    Me.Fields.Tabs.SelectNext()
  End Sub

  Public Overrides Sub SelectPrevious()
    If Me.Fields Is Nothing OrElse Me.Fields.Tabs Is Nothing Then
      Exit Sub
    End If
    Me.Fields.Tabs.SelectPrevious()
  End Sub

  Public Overrides Sub SelectInitialControl()

    ' An explicitly set initial control takes priority; otherwise focus goes to the filters.
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      Me.SelectFirstFilter()
    End If

  End Sub

  ''' <summary>
  ''' Skips controls whose TabStop is False, keeping the direction given by isForward. With limit 50,
  ''' the 51st call returns Nothing, which bounds the recursion.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    ' The search runs in the content panel's tab order and returns Nothing past its end, which
    ' also ends the recursion.
    Dim nextControl As Control = Me.Screen.GetNextControl(currentControl, isForward)

    If nextControl IsNot Nothing Then
      If Not nextControl.TabStop Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      Else
        Return nextControl
      End If
    Else
      Return Nothing
    End If

  End Function


  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    ' The flags are tabStopOnly, nested and wrap, so selection skips non-tab-stops, descends into
    ' child containers and wraps round at the end.
    Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
  End Sub

  Friend Sub SelectFirstFilter()
    ' Starting from the collapse button in the expanded filter panel, this selects the next
    ' tab-stop control after it, wrapping if none follows.
    CType(MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub

  ''' <summary>
  ''' The collapse button is denied while the content is hidden, so the filter panel cannot be
  ''' collapsed with nothing to show.
  ''' </summary>
  ''' <summary>
  ''' Recomputes the content panel's visibility from IsFilterButtonClicked, as Initialise does.
  ''' </summary>
  Friend Sub SetContentPanelVisibility()
    ' IsContentShowing is overwritten here, discarding any filter-validity decision made earlier.
    Me.IsContentShowing = Me.IsFilterButtonClicked
    Me.SetContentPanelVisibility(Me.IsContentShowing)
  End Sub

  Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
    With Me.Fields
      ' The panel comes from the main form's dock. If it is not found, neither the visibility nor
      ' the collapse button's permission changes.
      Dim contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      If contentPanel IsNot Nothing Then
        contentPanel.Visible = isVisible
        If isVisible Then
          ' The collapse button is usable only while content is visible.
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.InputAllowed
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
        End If
      End If
    End With
  End Sub

#End Region

End Class
End Namespace
