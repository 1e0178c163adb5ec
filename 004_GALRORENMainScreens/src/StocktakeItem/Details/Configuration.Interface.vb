Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Tabs
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.StocktakeItem.Details.CustomMethods
Imports Telerik.WinControls.UI
Imports GridSV = GALROREN.Main.Screens.StocktakeItem.Details.Grid_SERVERDATA

Namespace StocktakeItem.Details
  Partial Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Properties"
#End Region

#Region "Interface Methods"
    ''' <summary>
    ''' VB names are not case-sensitive, so Me.spawnParameters sets the SpawnParameters property.
    ''' Refresh reads it on the first load, so it must be set here.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      Me.spawnParameters = spawnParameters

      IsInitialised = False
      ClearAbortAndClose()

      'Write any setup code in here for the screen
      ScreenName = "StocktakeItem.Details"
      ScreenTitle = "Add Stocktake Items"

      ''Exit if the security group is set to AccessDenied
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake") = PermissionType.AccessDenied Then
        AccessDenied("User has Access Denied permission for " & "Stocktake" & " Security Group",
                     "You do not have permission to access to this screen" _
                     )
        Exit Sub 'exit the form is access denied 
      End If

      ' Creation order matters. Every object takes this Configuration, and Controller reads Fields
      ' and BusinessLogic as it is built. The Is Nothing guards keep a repeated Initialise from
      ' creating duplicate objects and event handlers.
      Try
        'Manually initialise the Fields object as it is not created by default (even though it is declared in the class)
        If _fields Is Nothing Then _fields = New Fields(Me)

        'Manually initialise other objects that are not created by default (even though it is declared in the class)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        'Call initialise methods.
        _customMethods.Initialise()

        'Select the default tab, and refresh their contents - either set the tab as visible or hidden
        Me.Fields.Tabs.SelectDefaultTab(True)

        _view.Initialise()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Any failure caught above is reported to MainForm as a critical screen error.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .AddStocktakeItemButton.ControlPermissions.ApplyPermissionType()
        .EditStocktakeStockLocation_StockLocationCompleteButton.ControlPermissions.ApplyPermissionType()
        .StocktakeItemTab.ControlPermissions.ApplyPermissionType()
        .StocktakeItemSaveButton.ControlPermissions.ApplyPermissionType()
        .StocktakeStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ParentHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        .IsRecentFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsCurrentUserFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsAllPendingFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .IsAllNotPendingFilterCheckBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()

      'Suppress the drawing of the tabstrip until everything is initialised and loaded. When the tabstrip is resumed, the form should render immediately.
      Fields.Tabs.SuspendDrawing()

      'Clear all cache items on the form when showing the screen for the first time. 
      ' - Should never really get here when a cache item isDirty, but this is up to Refresh etc
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      FILTER_PANEL_DATA.StocktakeStockLocationID_CACHEITEM = Nothing
      StocktakeItemGrid_DATA.CacheItem = Nothing

      Me.Fields.StocktakeItemGrid.Clear()

      WFSV.IsSuppressEvents = False


      ' IsInitialised is still False here, so Refresh reloads the controls and main filters
      ' unconditionally and applies the spawn filter level.
      Refresh()

      'Set the initial values of controls
      DataBinder.SetControlInitialValues()

      ' Set only after the first Refresh. Later Refresh calls reload controls and filters only
      ' when the data is dirty or the cache is invalid.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()

        'Get the initial control values from the cache items. 
        'This does a check if the cache item isValid first, so can be called every time (calling class can check to see if a refresh is needed)
        'Only refresh the controls if the cache item is dirty
        If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          DataBinder.RefreshControls()
        End If

        'Only refresh the main filters if the cache item is dirty
        If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          DataBinder.RefreshMainFilters()
        End If

        ' Invalid filters always hide the content, whatever IsFilterButtonClicked holds.
        If DataBinder.Filters_IsValid = False Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          'When setting the data for a new screen, default the IsFilterButtonClicked value
          If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
            IsFilterButtonClicked = SpawnParameters.FilterLevel = FilterType.FilterAndContent
          End If

          IsContentShowing = IsFilterButtonClicked
        End If

        SetContentPanelVisibility(IsContentShowing)

        'Only refresh the selected tab
        Select Case Fields.Tabs.SelectedTab
          Case Fields.StocktakeItemTab.Name
            'Tab 1:
            If IsContentShowing Then
              BusinessLogic.RefreshGrids_StocktakeItemTab(Nothing, Nothing)
            End If
            ' When the grid refresh sets abort, control permissions are not refreshed here. The
            ' Finally block handles that for non-validation failures.
            If IsAbortAndClose Then Exit Sub 'refresh failed validation
            BusinessLogic.StocktakeItem_RefreshControlPermissions(UserInteractionType.RefreshPanels, Nothing) 'Refreshes the permissionType depending on the buttonState 
        End Select

        'Refresh the CustomSubtitle of the screen
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

        'Reset the scrollbars on the filter panel
        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
        'Refresh the state of the buttons, menus etc
        BusinessLogic.RefreshState()

        'Set the initial focus to the first control
        SelectInitialControl()

        'Sometimes data is changed in a screen method that needs to be reflected in the left menu item count
        'This method refreshes the menu counts if it has been flagged
        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        'Only set the defaults to expand the filter panel if in edit or add mode, and content is showing
        'Can be set to on or off in user settings
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          ' Collapses only when content is showing and the user's auto-collapse setting is on; in
          ' every other case the filter panel is expanded.
          App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

        'Resume the drawing of the tabstrip - ensuring the form renders.
        Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' For a non-validation failure, the dirty flag is cleared and permissions are reset before
        ' the critical error closes the screen.
        If IsAbortAndClose AndAlso IsNotValidation Then
          DataBinder.IsDirty = False
          BusinessLogic.StocktakeItem_RefreshControlPermissions(UserInteractionType.RefreshPanels, Nothing)
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' Fields can be Nothing if Initialise exited on AccessDenied, so tab navigation is skipped.
      If Fields IsNot Nothing AndAlso fields.tabs IsNot Nothing Then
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

    'Gets the next control in the control collection on the form dependant on forward or back tab
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      'If the recursive loop reaches the limit value, exit the function and return nothing
      currentIndex += 1
      ' Limits the recursion. currentIndex rises before the test, so with the default limit of 50
      ' at most 50 lookups run before Nothing is returned.
      If currentIndex > limit Then Return Nothing

      'Call the .net method to find the next control in the form control collection depending on forward or back tab
      Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

      ' Controls with TabStop off are passed over by recursing from them. A Nothing result ends
      ' the search.
      If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
        'If the next control found has tabStop set to false, recurse this function again to find the next one
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      Else
        Return nextControl
      End If
    End Function

    'Selects the next control in the control collection on the form dependant on forward or back tab
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      'Call the form's select next method which internally sets the focus of the next control
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    'Selects the first filter if available on the first tab
    Friend Sub SelectFirstFilter()
      ' Starts the search from the collapse button, so focus goes to the next tab-stop control
      ' after it in the expanded filter panel.
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    'Sets the visibility of the content panel
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Fields 'Fields within the base class are used
        Dim panel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        ' If the content panel is not found, neither its visibility nor the collapse button's
        ' permission changes.
        If panel IsNot Nothing Then
          panel.Visible = isVisible

          'This code tidies up accessKeys when the content is first shown
          If isVisible Then
            ' The collapse button is usable only while content is visible, so the filter panel
            ' cannot be collapsed over an empty screen.
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Write
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
          End If

        End If
      End With
    End Sub

#End Region

  End Class
End Namespace
