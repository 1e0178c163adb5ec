' Drives a filterable list screen whose grid rows carry sales order line and asset IDs, and links
' it to the sales order line editor dialog, the asset details screen and an Excel export. Every
' handler reaches the screen's controls and shared flags through the Configuration passed to the
' constructor. Most filter-change handlers follow one path: enable or disable the Filter button by
' filter validity, drop the cached grid data, reload any dependent lookup lists, hide the content
' panel and call RefreshState. RefreshState turns the filters and grid cache into a State and sets
' control permissions from it. Failures inside handlers go to SetAbortAndClose, and each Finally
' block then reports the critical error.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Collections
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Memory
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.Reporting.Interfaces
Imports GALROREN.Common.Reports
Imports RalnoRo.Reporting.Helpers
Imports GALROREN.Common.Structures
Namespace SalesOrderLine_MoreWorkReq.List

  ''' <summary>
  ''' Keeps no data of its own beyond the configuration and the last State. Grid and lookup data
  ''' live in Grid_DATA and FILTER_PANEL_DATA, which several handlers reset or fill. A change made
  ''' in one handler is therefore seen later by GetState and RefreshGrids_GridTab.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor. Handlers reach the Fields, DataBinder, custom methods and
    ''' screen flags such as IsInitialised and IsFilterButtonClicked through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState, from GetState, and read from outside through CurrentState.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Exposes the State last computed by RefreshState. Before the first RefreshState it holds the
    ''' field's default value. After a filter change it stays stale until RefreshState runs again,
    ''' and the filter handlers skip RefreshState while the screen is not initialised.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    ''' <summary>
    ''' Only stores the configuration, so no State exists until RefreshState first runs.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub


#Region " General - Button_Click "

    ''' <summary>
    ''' Opens the SalesOrderLine_WorkReq editor as a dialog with default spawn parameters, so no
    ''' existing line ID is passed in. It then refreshes the screen through the configuration once
    ''' OpenDialog returns, so the grid can show what the editor saved.
    ''' </summary>
    Public Sub ADDSALESORDERLINE_WORKREQBUTTON_Click(sender As Object, e As EventArgs)

      Dim screenFields As Fields = _cfg.Fields

      App.MainForm.OpenDialog(GetType(SalesOrderLine_WorkReq.Editor.Configuration), New SalesOrderLine_WorkReq.Editor.SpawnParameters())
      _cfg.Refresh()

    End Sub

#End Region


#Region " General - ToolbarButton_Click "

    ''' <summary>
    ''' Exports using the filter values currently in the controls, not values stored when the grid
    ''' was last loaded. A filter edited after the last Filter click is therefore already reflected
    ''' in the export.
    ''' </summary>
    Public Sub ExportToExcelButton_Click(sender As System.Object, e As System.EventArgs)

      Dim screenFields As Fields = _cfg.Fields

      Try

        ' The eighteen filter values are passed by position, in the same order
        ' ClearFilterButton_Click clears them. Adding, removing or reordering a filter means
        ' changing this argument list to match the report constructor as well as the clear list.
        Dim report As IReport = New GALROREN.Common.Reports.SalesOrderLine_MoreWorkReq.Excel.Report(screenFields.AssetSerialNoFilterTextBox.Value, screenFields.LocationIDFilterComboBox.SelectedValue, screenFields.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue, screenFields.InStockHandlingUnitStockLocationNameFilterTextBox.Value, screenFields.InStockStockLocationNameFilterTextBox.Value, screenFields.InStockStockLocationNoFilterTextBox.Value, screenFields.AssetTypeIDFilterComboBox.SelectedValue, screenFields.AssetModelIDFilterComboBox.SelectedValue, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, screenFields.CompositeOwnerClientIDFilterComboBox.SelectedValue, screenFields.ServiceContractIDFilterComboBox.SelectedValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue, screenFields.ModelGroupIDFilterComboBox.SelectedValue, screenFields.FilterAssetMatchTypeIDFilterComboBox.SelectedValue, screenFields.FilterAssetStatusIDFilterComboBox.SelectedValue, screenFields.ReturnReasonIDFilterComboBox.SelectedValue, screenFields.ManufacturerIDFilterComboBox.SelectedValue, screenFields.CheckedInDateFilterDatePicker.Value)


        ' ReportHelper wraps the report. OpenAsExcel reports success as True and, on False, leaves
        ' the reason in ErrorMessage.
        Dim helper As ReportHelper = New ReportHelper(report)

        ' Success ends the handler silently. Only a False result falls through to the message box.
        If helper.OpenAsExcel Then Return

        MessageBoxHelper.ShowOK(helper.ErrorMessage)

      Catch ex As CacheItemException

        ' A CacheItemException carries a user-facing message, so that text is shown instead of the
        ' raw exception text. Unlike the grid and filter handlers, an export failure never aborts
        ' or closes the screen.
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK(ex.UserErrorMessage)
        Return

      Catch ex As Exception

        ' Other exceptions are logged, and the user sees their message.
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK(ex.Message)
        Return

      End Try

    End Sub

#End Region


#Region " General - Grid (Key Events, Column Events) "

    ''' <summary>
    ''' Handles the screen's keyboard shortcuts: F4 highlights whichever filter-panel toggle
    ''' applies, and Alt+F and Alt+L run Filter or Clear when that button is enabled. Each Return
    ''' inside the Try skips the custom KeyDown at the end. Custom methods therefore see only Alt+F,
    ''' Alt+L, or a key whose handling threw.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        ' F11 and Alt+C end here with no action. The Finally still runs, but the custom KeyDown
        ' below is skipped.
        If e.KeyCode = Keys.F11 Then Return
        ' In Visual Basic the comparison binds before And, so this reads as Alt pressed And
        ' (KeyCode = C), evaluated without short-circuit.
        If e.Alt And e.KeyCode = Keys.C Then Return
        If e.KeyCode = Keys.F4 Then
          ' A zero-width expanded filter column means the panel is collapsed, so the Expand button
          ' is highlighted. Any other width highlights Collapse instead.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If : Return
        End If

        If e.Alt And e.KeyCode = Keys.F Then
          ' The shortcut acts only when CurrentPermissionType is Enabled. Selecting the button
          ' first moves focus to it, as a mouse click would, before the click handler runs with
          ' Nothing for sender and arguments.
          If screenFields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            screenFields.FilterPanelFilterButton.Select()
            _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
        ElseIf e.Alt And e.KeyCode = Keys.L Then
          ' Same rule for Alt+L. A Clear button that is ReadOnly or Disabled makes the shortcut do
          ' nothing, but the custom KeyDown still runs.
          If screenFields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            screenFields.FilterPanelClearButton.Select()
            _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
        Else
          ' Any other key returns here, so the custom KeyDown is reached only for Alt+F and Alt+L
          ' or after an exception was caught.
          Return
        End If

      Catch ex As ScreenDataException

        ' ScreenDataException supplies its own message, parameter text and user message to
        ' SetAbortAndClose. Other exceptions pass only themselves.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        ' Once an abort is flagged, the critical-error path runs here. The custom KeyDown still
        ' runs afterwards because the catch blocks do not return.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

      Try
        ' Failures in custom methods are only logged, so they never abort the screen.
        _cfg.CustomMethods.KeyDown(e)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
      End Try

    End Sub

    ''' <summary>
    ''' Initialises the grid on first use. It reloads through the DataBinder only when the screen is
    ''' still initialising, the grid is dirty, or Grid_DATA is not valid. Otherwise the existing
    ''' rows are kept and the grid's dependency permission is not touched.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If

    End Sub

    ''' <summary>
    ''' Dispatches grid button clicks by the button name string, and a name not listed here does
    ''' nothing. Each case returns early when the row lacks the ID it needs, so a blank row never
    ''' opens an editor or screen.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      Dim screenFields As Fields = _cfg.Fields
      Select Case buttonName
        Case "GRID_EDITSALESORDERLINE_WORKREQBUTTON"

          If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then Return

          ' After OpenDialog returns the screen is refreshed, so edits made in the dialog reach
          ' the grid. The asset case below opens a screen instead and does no refresh.
          App.MainForm.OpenDialog(GetType(SalesOrderLine_WorkReq.Editor.Configuration), New SalesOrderLine_WorkReq.Editor.SpawnParameters() With {.IsCloseOnSave = True, .SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)})
          _cfg.Refresh()

        Case "GRID_EDITASSETBUTTON"

          If row.Value(Fields.Grid_Columns.AssetID) Is Nothing Then Return

          ' Opens the asset details screen for the row's AssetID. Because this is a screen rather
          ' than a dialog, this list is not refreshed afterwards.
          App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration), New Asset.Details.SpawnParameters() With {.AssetID = row.Value(Fields.Grid_Columns.AssetID)})

      End Select

    End Sub

    ''' <summary>
    ''' Treats a double-click as an Edit Asset button click in two cases. The first is when that
    ''' column's button is Enabled. The second is when it is ReadOnly while being neither a data
    ''' action nor modal. In every other permission state the double-click is ignored.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

      Dim screenFields As Fields = _cfg.Fields


      If Fields.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditAssetButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditAssetButton.ControlPermissions.IsModal) Then
        Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)
      End If

    End Sub

#End Region


#Region " General - Filter Panel Button_Click "

    ''' <summary>
    ''' Drops the cached grid data and marks the Filter button as clicked before refreshing, so the
    ''' refresh runs with IsFilterButtonClicked True. Every filter-change handler sets the flag back
    ''' to False once the screen is initialised.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

      Dim screenFields As Fields = _cfg.Fields

      Grid_DATA.CacheItem = Nothing

      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' Resets every filter and the spawn parameters, then refreshes with IsFilterButtonClicked
    ''' False. Replacing SpawnParameters with a fresh instance means the following refresh works
    ''' from default spawn parameters rather than those the screen was opened with.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

      Dim screenFields As Fields = _cfg.Fields

      Grid_DATA.CacheItem = Nothing

      _cfg.SpawnParameters = New SpawnParameters

      ' All eighteen filters are set to Nothing, including the dependent ones such as asset model,
      ' service contract and model group, so no child value outlives its cleared parent.
      screenFields.AssetSerialNoFilterTextBox.Value = Nothing
      screenFields.LocationIDFilterComboBox.SelectedValue = Nothing
      screenFields.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
      screenFields.InStockHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
      screenFields.InStockStockLocationNameFilterTextBox.Value = Nothing
      screenFields.InStockStockLocationNoFilterTextBox.Value = Nothing
      screenFields.AssetTypeIDFilterComboBox.SelectedValue = Nothing
      screenFields.AssetModelIDFilterComboBox.SelectedValue = Nothing
      screenFields.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
      screenFields.CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
      screenFields.ServiceContractIDFilterComboBox.SelectedValue = Nothing
      screenFields.WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
      screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing
      screenFields.FilterAssetMatchTypeIDFilterComboBox.SelectedValue = Nothing
      screenFields.FilterAssetStatusIDFilterComboBox.SelectedValue = Nothing
      screenFields.ReturnReasonIDFilterComboBox.SelectedValue = Nothing
      screenFields.ManufacturerIDFilterComboBox.SelectedValue = Nothing
      screenFields.CheckedInDateFilterDatePicker.Value = Nothing

      ' The flag is cleared only after all values are reset, so the refresh sees both an empty
      ' filter set and no pending Filter click.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' Collapses the filter panel, passing whether content is showing, then hands focus on from the
    ''' first control of the content panel. The panel found by CONTENT_PANEL must be a
    ''' TableLayoutPanel with at least one control. Otherwise the cast or the Controls(0) index
    ''' throws, and this handler has no Try.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

    End Sub

    ''' <summary>
    ''' Counterpart of the collapse handler: expands the panel, passing the same content flag, and
    ''' puts focus on the first filter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

#End Region


#Region " General - Filter Control Events "

    ''' <summary>
    ''' The template for the plain filter handlers below. The Filter button's modal permission
    ''' follows DataBinder.Filters_IsValid on every change, and the grid cache is dropped even
    ''' during setup. Only after initialisation does a change also clear IsFilterButtonClicked, hide
    ''' the content panel and run RefreshState, so results stay hidden until Filter is clicked
    ''' again.
    ''' </summary>
    Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        ' Checked first and on every change, so an invalid combination of filters disables Filter
        ' at once, including while the screen is still loading.
        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        Grid_DATA.CacheItem = Nothing
        ' Returning here while the screen is not initialised stops setup-time value changes from
        ' hiding the content panel or running RefreshState.
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        ' Errors end in SetAbortAndClose. The Finally then starts critical-error handling only
        ' when an abort was flagged, whichever catch got there.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Location is the parent of the stock-location combo and both stock-location name boxes. On
    ''' every change this handler clears all three and reloads the stock-location list for the new
    ''' location. It then records the location for FilterAutoPopulateHelper and takes the common
    ''' filter-change path.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Each pair of lines clears the dependent field both when the location becomes empty and
        ' when it becomes set. The result is that all three dependants are cleared on any change.
        If screenFields.LocationIDFilterComboBox.SelectedValue Is Nothing Then screenFields.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
        If screenFields.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then screenFields.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing

        If screenFields.LocationIDFilterComboBox.SelectedValue Is Nothing Then screenFields.InStockHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
        If screenFields.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then screenFields.InStockHandlingUnitStockLocationNameFilterTextBox.Value = Nothing

        If screenFields.LocationIDFilterComboBox.SelectedValue Is Nothing Then screenFields.InStockStockLocationNameFilterTextBox.Value = Nothing
        If screenFields.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then screenFields.InStockStockLocationNameFilterTextBox.Value = Nothing

        ' The stock-location combo is cleared once more just before its list is reloaded or
        ' emptied.
        screenFields.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing

        If screenFields.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then

          ' Fetches the stock locations of the chosen location, with the other arguments fixed at
          ' False or Nothing. A failed cache item is turned into a ScreenDataException, so the
          ' catch aborts and closes the screen rather than showing an empty list.
          FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, screenFields.LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
          If Not FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          ' Loads the fetched rows with StockLocationID as the value and StockLocationName as the
          ' display. WFSV.IsSuppressEvents is True only while Initialize runs, and the dependency
          ' permission is enabled afterwards.
          screenFields.InStockStockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.StockLocationID, StockLocation_StockLocationList.Fields.StockLocationName)
          WFSV.IsSuppressEvents = False
          screenFields.InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        Else

          ' With no location the list is emptied and made ReadOnly through its dependency
          ' permission, so a stock location cannot be chosen without a location.
          screenFields.InStockStockLocationStockLocationIDFilterComboBox.Clear()
          screenFields.InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

        End If

        ' Records the new location, possibly Nothing, before the initialisation check, so
        ' FilterAutoPopulateHelper is updated during setup as well.
        Helpers.FilterAutoPopulateHelper.LocationID = screenFields.LocationIDFilterComboBox.SelectedValue

        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' A filter with no dependants in this handler. A change only re-checks validity, drops the
    ''' grid cache and, once initialised, hides content and refreshes state.
    ''' </summary>
    Public Sub InStockStockLocationStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Handled like the serial number box. Its ReadOnly state is set in RefreshState whenever
    ''' HasNoLocationIDFilter is set, and LocationID's handler clears its text on each location
    ''' change.
    ''' </summary>
    Public Sub InStockHandlingUnitStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' The stock location name is the parent of the Layer number box. Any edit clears the number,
    ''' and in RefreshState the number box turns ReadOnly whenever
    ''' HasNoInStockStockLocationNameFilter is set.
    ''' </summary>
    Public Sub InStockStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' As with the location pair, both lines clear the number, so it is emptied whether the
        ' name was just filled or just cleared.
        If screenFields.InStockStockLocationNameFilterTextBox.Value Is Nothing Then screenFields.InStockStockLocationNoFilterTextBox.Value = Nothing
        If screenFields.InStockStockLocationNameFilterTextBox.Value IsNot Nothing Then screenFields.InStockStockLocationNoFilterTextBox.Value = Nothing

        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Value changes follow the common path. The MinValue and MaxValue range of this box is
    ''' enforced separately, when focus leaves it.
    ''' </summary>
    Public Sub InStockStockLocationNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Asset type drives three dependent lists, refreshed in this order. First come the asset
    ''' models for the type. Next come service contracts, when a consignment client is also chosen.
    ''' Last come model groups, when a workflow type is also chosen. Each dependant is cleared
    ''' before its reload, and when its condition fails it is emptied and made ReadOnly.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' The model selection is set to Nothing before the model-group query further down is built
        ' from the model combo's value.
        screenFields.AssetModelIDFilterComboBox.SelectedValue = Nothing

        If screenFields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

          ' Models are fetched for the selected asset type only. A failed fetch aborts the screen
          ' through ScreenDataException.
          FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, screenFields.AssetTypeIDFilterComboBox.SelectedValue, False)
          If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          screenFields.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.AssetModelID, AssetModel_SimpleList.Fields.AssetModelName)
          WFSV.IsSuppressEvents = False
          screenFields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        Else

          screenFields.AssetModelIDFilterComboBox.Clear()
          screenFields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

        End If

        screenFields.ServiceContractIDFilterComboBox.SelectedValue = Nothing

        ' Uses the non-short-circuit And, which here only combines two null checks. Example: a
        ' type chosen but no consignment client gives False, so the service-contract list is
        ' emptied and set ReadOnly.
        If screenFields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And screenFields.ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then

          FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, screenFields.AssetTypeIDFilterComboBox.SelectedValue, Nothing, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
          If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          screenFields.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.ServiceContractID, ServiceContract_SimpleList.Fields.ServiceContractName)
          WFSV.IsSuppressEvents = False
          screenFields.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        Else

          screenFields.ServiceContractIDFilterComboBox.Clear()
          screenFields.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

        End If

        ' The model-group query reads six filters. The model and the service contract were set to
        ' Nothing earlier in this handler. Example: type and workflow type chosen, consignment
        ' client empty: the query receives the type, the workflow type and the owner client, with
        ' Nothing for consignment client and for the values cleared above.
        screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing

        If screenFields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And screenFields.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

          ' The fourth argument is fixed at False. The rest are read from the combos at this
          ' moment, so this query must stay after the model and service-contract steps.
          FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(screenFields.AssetModelIDFilterComboBox.SelectedValue, screenFields.AssetTypeIDFilterComboBox.SelectedValue, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, False, screenFields.CompositeOwnerClientIDFilterComboBox.SelectedValue, screenFields.ServiceContractIDFilterComboBox.SelectedValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          screenFields.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup_SimpleList.Fields.ModelGroupID, ModelGroup_SimpleList.Fields.ModelGroupName)
          WFSV.IsSuppressEvents = False
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        Else

          screenFields.ModelGroupIDFilterComboBox.Clear()
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

        End If

        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' A model change affects only the model-group list. Its reload still needs both asset type and
    ''' workflow type, and the chosen model is passed as the first query argument.
    ''' </summary>
    Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing

        If screenFields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And screenFields.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

          FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(screenFields.AssetModelIDFilterComboBox.SelectedValue, screenFields.AssetTypeIDFilterComboBox.SelectedValue, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, False, screenFields.CompositeOwnerClientIDFilterComboBox.SelectedValue, screenFields.ServiceContractIDFilterComboBox.SelectedValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          screenFields.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup_SimpleList.Fields.ModelGroupID, ModelGroup_SimpleList.Fields.ModelGroupName)
          WFSV.IsSuppressEvents = False
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        Else

          screenFields.ModelGroupIDFilterComboBox.Clear()
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

        End If

        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' The consignment client feeds two lists. The service-contract list also needs an asset type,
    ''' and the model-group list needs asset type and workflow type. The model group is cleared
    ''' again after the service contracts reload, so its query sees the service contract as it
    ''' stands after that reload.
    ''' </summary>
    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' An empty client clears the model group at once. The unconditional clear further down
        ' does the same when a client is set.
        If screenFields.ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing

        screenFields.ServiceContractIDFilterComboBox.SelectedValue = Nothing

        If screenFields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And screenFields.ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then

          FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, screenFields.AssetTypeIDFilterComboBox.SelectedValue, Nothing, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
          If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          screenFields.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.ServiceContractID, ServiceContract_SimpleList.Fields.ServiceContractName)
          WFSV.IsSuppressEvents = False
          screenFields.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        Else

          screenFields.ServiceContractIDFilterComboBox.Clear()
          screenFields.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

        End If

        screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing

        If screenFields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And screenFields.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

          FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(screenFields.AssetModelIDFilterComboBox.SelectedValue, screenFields.AssetTypeIDFilterComboBox.SelectedValue, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, False, screenFields.CompositeOwnerClientIDFilterComboBox.SelectedValue, screenFields.ServiceContractIDFilterComboBox.SelectedValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          screenFields.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup_SimpleList.Fields.ModelGroupID, ModelGroup_SimpleList.Fields.ModelGroupName)
          WFSV.IsSuppressEvents = False
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        Else

          screenFields.ModelGroupIDFilterComboBox.Clear()
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

        End If

        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' The owner client is only a model-group input. A change clears the model group and reloads it
    ''' when asset type and workflow type are both chosen.
    ''' </summary>
    Public Sub CompositeOwnerClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        If screenFields.CompositeOwnerClientIDFilterComboBox.SelectedValue Is Nothing Then screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing

        screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing

        If screenFields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And screenFields.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

          FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(screenFields.AssetModelIDFilterComboBox.SelectedValue, screenFields.AssetTypeIDFilterComboBox.SelectedValue, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, False, screenFields.CompositeOwnerClientIDFilterComboBox.SelectedValue, screenFields.ServiceContractIDFilterComboBox.SelectedValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          screenFields.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup_SimpleList.Fields.ModelGroupID, ModelGroup_SimpleList.Fields.ModelGroupName)
          WFSV.IsSuppressEvents = False
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        Else

          screenFields.ModelGroupIDFilterComboBox.Clear()
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

        End If

        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' A chosen service contract is passed into the model-group query, and clearing it passes
    ''' Nothing instead. Either way the selected model group is dropped before the reload.
    ''' </summary>
    Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        If screenFields.ServiceContractIDFilterComboBox.SelectedValue Is Nothing Then screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing

        screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing

        If screenFields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And screenFields.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

          FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(screenFields.AssetModelIDFilterComboBox.SelectedValue, screenFields.AssetTypeIDFilterComboBox.SelectedValue, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, False, screenFields.CompositeOwnerClientIDFilterComboBox.SelectedValue, screenFields.ServiceContractIDFilterComboBox.SelectedValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          screenFields.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup_SimpleList.Fields.ModelGroupID, ModelGroup_SimpleList.Fields.ModelGroupName)
          WFSV.IsSuppressEvents = False
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        Else

          screenFields.ModelGroupIDFilterComboBox.Clear()
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

        End If

        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Workflow type gates the model-group list together with asset type. GetState also reads its
    ''' selected row's ISCONSIGNMENTASSET, ISFOREIGNASSET and ISREPATASSET flags, and RefreshState
    ''' may then make the model-group filter ReadOnly.
    ''' </summary>
    Public Sub WorkflowTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        If screenFields.WorkflowTypeIDFilterComboBox.SelectedValue Is Nothing Then screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing
        If screenFields.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing

        screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing

        If screenFields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And screenFields.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

          FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(screenFields.AssetModelIDFilterComboBox.SelectedValue, screenFields.AssetTypeIDFilterComboBox.SelectedValue, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, False, screenFields.CompositeOwnerClientIDFilterComboBox.SelectedValue, screenFields.ServiceContractIDFilterComboBox.SelectedValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          screenFields.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup_SimpleList.Fields.ModelGroupID, ModelGroup_SimpleList.Fields.ModelGroupName)
          WFSV.IsSuppressEvents = False
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        Else

          screenFields.ModelGroupIDFilterComboBox.Clear()
          screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

        End If

        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Model group is the last level of the cascade, with nothing depending on it, so a change
    ''' takes only the common path.
    ''' </summary>
    Public Sub ModelGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' An independent filter. Its current value is one of those passed to the Excel report, and a
    ''' change hides results like any other filter.
    ''' </summary>
    Public Sub FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Independent filter, with no lookup to reload and nothing to enable or disable apart from the
    ''' Filter button.
    ''' </summary>
    Public Sub FilterAssetStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Independent filter that follows the same common path as the status filter.
    ''' </summary>
    Public Sub ReturnReasonIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Changes are handled like the other filters. The picker's allowed range is enforced only when
    ''' focus leaves it, in the Leave handler below.
    ''' </summary>
    Public Sub CheckedInDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

      Try

        Dim screenFields As Fields = _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If


        Grid_DATA.CacheItem = Nothing
        If Not _cfg.IsInitialised Then Return

        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)

        RefreshState()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Enforces MinValue and MaxValue on the Layer box when focus leaves it: an out-of-range value
    ''' shows a message and is cleared. Example: with MinValue 1 and MaxValue 99, entering 120
    ''' passes the first check and fails the second, showing 'cannot be greater than 99' and
    ''' clearing the box. The n0 format adds group separators, so a limit of 1000 shows as 1,000
    ''' under a culture that groups with commas.
    ''' </summary>
    Public Sub InStockStockLocationNoFilterTextBox_Leave(sender As Object, e As EventArgs)

      Dim screenFields As Fields = _cfg.Fields

      If screenFields.InStockStockLocationNoFilterTextBox.Value IsNot Nothing Then
        If screenFields.InStockStockLocationNoFilterTextBox.Value < screenFields.InStockStockLocationNoFilterTextBox.MinValue Then
          MessageBoxHelper.ShowOK($"'Layer' cannot be less than {screenFields.InStockStockLocationNoFilterTextBox.MinValue:n0}")
          screenFields.InStockStockLocationNoFilterTextBox.Value = Nothing
        End If
      End If

      ' Value is tested for Nothing again because the minimum check may have just cleared it, in
      ' which case the maximum check is skipped.
      If screenFields.InStockStockLocationNoFilterTextBox.Value IsNot Nothing Then
        If screenFields.InStockStockLocationNoFilterTextBox.Value > screenFields.InStockStockLocationNoFilterTextBox.MaxValue Then
          MessageBoxHelper.ShowOK($"'Layer' cannot be greater than {screenFields.InStockStockLocationNoFilterTextBox.MaxValue:n0}")
          screenFields.InStockStockLocationNoFilterTextBox.Value = Nothing
        End If
      End If

    End Sub

    ''' <summary>
    ''' Same pattern for the Checked In Date picker, with the limit shown as dd/MM/yyyy in the
    ''' message. A date outside MinValue to MaxValue is reported and cleared, and a date equal to
    ''' either limit is kept.
    ''' </summary>
    Public Sub CheckedInDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

      Dim screenFields As Fields = _cfg.Fields

      If screenFields.CheckedInDateFilterDatePicker.Value IsNot Nothing Then
        If screenFields.CheckedInDateFilterDatePicker.Value < screenFields.CheckedInDateFilterDatePicker.MinValue Then
          MessageBoxHelper.ShowOK($"'Checked In Date' cannot be before {screenFields.CheckedInDateFilterDatePicker.MinValue:dd/MM/yyyy}")
          screenFields.CheckedInDateFilterDatePicker.Value = Nothing
        End If
      End If

      If screenFields.CheckedInDateFilterDatePicker.Value IsNot Nothing Then
        If screenFields.CheckedInDateFilterDatePicker.Value > screenFields.CheckedInDateFilterDatePicker.MaxValue Then
          MessageBoxHelper.ShowOK($"'Checked In Date' cannot be after {screenFields.CheckedInDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
          screenFields.CheckedInDateFilterDatePicker.Value = Nothing
        End If
      End If

    End Sub

#End Region

#Region " General - RefreshState "

    ''' <summary>
    ''' Computes seven flags and passes them to State in this order: grid cache missing; grid cache
    ''' missing or its data empty; stock location name empty; no location selected; then three
    ''' workflow-type checks. Each workflow check needs a selected workflow type whose row flag is
    ''' exactly True, with a partner filter left empty: ISCONSIGNMENTASSET with no service contract,
    ''' ISFOREIGNASSET with no consignment client, and ISREPATASSET with no owner client.
    ''' </summary>
    Protected Function GetState() As State
      Dim screenFields As Fields = _cfg.Fields

      ' AndAlso keeps SelectedDataRow from being read when no workflow type is selected. Example:
      ' a row with ISFOREIGNASSET True and the consignment client empty makes the sixth flag True,
      ' while the fifth and seventh depend on their own columns and filters.
      Return New State(Grid_DATA.CacheItem Is Nothing, Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data), screenFields.InStockStockLocationNameFilterTextBox.Value Is Nothing, Not screenFields.LocationIDFilterComboBox.SelectedValue.HasValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch((screenFields.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(WorkflowType.Fields.ISCONSIGNMENTASSET)), True) AndAlso Not screenFields.ServiceContractIDFilterComboBox.SelectedValue.HasValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch((screenFields.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(WorkflowType.Fields.ISFOREIGNASSET)), True) AndAlso Not screenFields.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch((screenFields.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(WorkflowType.Fields.ISREPATASSET)), True) AndAlso Not screenFields.CompositeOwnerClientIDFilterComboBox.SelectedValue.HasValue)
    End Function

    ''' <summary>
    ''' Rebuilds the current State and reapplies permissions in three passes. It resets the state
    ''' permission of the seven governed controls, sets ReadOnly or Disabled where a State flag
    ''' calls for it, then applies each control's combined permission. The reset must come first;
    ''' otherwise a control locked by an earlier State would stay locked after its condition clears.
    ''' </summary>
    Public Sub RefreshState()

      Try

        Dim screenFields As Fields = _cfg.Fields
        _currentState = GetState()

        screenFields.GridTab.ControlPermissions.ResetState()
        screenFields.InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ResetState()
        screenFields.InStockStockLocationNameFilterTextBox.ControlPermissions.ResetState()
        screenFields.InStockStockLocationNoFilterTextBox.ControlPermissions.ResetState()
        screenFields.ModelGroupIDFilterComboBox.ControlPermissions.ResetState()
        screenFields.AddSalesOrderLine_WorkReqButton.ControlPermissions.ResetState()
        screenFields.ExportToExcelButton.ControlPermissions.ResetState()

        ' Both stock-location name boxes are locked together when HasNoLocationIDFilter is set.
        ' This matches LocationID's handler, which clears both on every change.
        If _currentState.HasNoLocationIDFilter Then screenFields.InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.HasNoLocationIDFilter Then screenFields.InStockStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.HasNoInStockStockLocationNameFilter Then screenFields.InStockStockLocationNoFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        ' Any one of the three workflow-type flags is enough to lock the model-group filter. The
        ' later lines only set ReadOnly again and never undo it.
        If _currentState.WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract Then screenFields.ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient Then screenFields.ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient Then screenFields.ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

        ' HasInvalidGrid disables adding a line and HasNoGridData disables the Excel export.
        ' Neither flag changes the grid tab's own permission here.
        If _currentState.HasInvalidGrid Then screenFields.AddSalesOrderLine_WorkReqButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.HasNoGridData Then screenFields.ExportToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

        ' Applied only after every StatePermissionType is set, so each control's final permission
        ' reflects the whole new State at once.
        screenFields.InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        screenFields.InStockStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        screenFields.InStockStockLocationNoFilterTextBox.ControlPermissions.ApplyPermissionType()
        screenFields.ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        screenFields.AddSalesOrderLine_WorkReqButton.ControlPermissions.ApplyPermissionType()
        screenFields.ExportToExcelButton.ControlPermissions.ApplyPermissionType()
        ' GridTab gets no StatePermissionType in this method, so after its reset it is applied
        ' with whatever permission ResetState leaves.
        screenFields.GridTab.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException

        ' Same abort handling as the event handlers. A failure while computing State ends here,
        ' for example Field(Of Boolean) throwing on a DBNull workflow flag, and closes the screen.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub


#End Region


  End Class

End Namespace
