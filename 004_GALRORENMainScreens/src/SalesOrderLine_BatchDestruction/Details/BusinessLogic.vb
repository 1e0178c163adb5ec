' Drives a screen that lists sales order lines for batch destruction, filtered by a destroyed date
' and a stock location name, and lets the user destroy them all at once or undo a single line's
' destruction approval. Every handler reaches the screen's controls, data binder, custom methods
' and refresh logic through the shared Configuration object. Changing a filter drops the cached
' grid data, hides the content and recomputes State, so Destroy All stays disabled until the
' filter is applied again and rows load. Destroy All and undo each run a data-layer procedure and
' then recalculate totals before refreshing the screen. Unexpected exceptions in key, filter and
' state handlers mark the screen to abort and close, and the Finally block then reports a critical
' error.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Constants
Imports GALROREN.Main.Screens.SalesOrderLine_BatchDestruction.Details
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_BatchDestruction.Details

  Public Class BusinessLogic

#Region "Configuration"

#Region "Fields"
  ''' <summary>
  ''' Shared screen configuration that every handler works through; it is set once in the
  ''' constructor.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Last State computed by RefreshState; CurrentState exposes it to other screen classes.
  ''' </summary>
  Private _currentState As State
#End Region

#Region "Properties"
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property
#End Region

#End Region

#Region "Constructors & Finalizers"
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub
#End Region

#Region "Events"

#Region "Controls"
  
#Region "Tab Buttons"

#Region "Filter Panel"
  
#Region "Standard"
  
#End Region

#End Region

#Region "Main"
  
#Region "DestroyAll"
  Public Sub Main_SalesOrderLine_DestroyAllButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      
    End With
    ' Goes through the configuration's BusinessLogic reference rather than calling this instance
    ' directly.
    _cfg.BusinessLogic.SalesOrderLine_DestroyAll()
  End Sub
#End Region

#End Region

#End Region

#Region "Screen"
  
#Region "KeyDown"
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        
        ' F11 and Alt+C are swallowed here so no other shortcut handling below runs for them.
        If e.KeyCode = Keys.F11 Then
          Return
        End If
        
        If e.Alt And e.KeyCode = Keys.C Then Return
        
        ' A zero-width expanded filter column means the panel is collapsed, so F4 highlights
        ' Expand; otherwise it highlights Collapse.
        If e.KeyCode = Keys.F4 Then
          If RalnoRo.WinForms.Base.App.MainForm _
          .ScreenDock _
          .GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL) _
          .Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          
          Return
        End If
        
        If e.Alt And e.KeyCode = Keys.F Then
          
          ' The shortcut only acts when the button itself is enabled, so Alt+F cannot run a filter
          ' the user couldn't click. The handler is called directly with Nothing arguments because
          ' it ignores sender and e.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelFilterButton.Select()
            
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          
          Return
        End If
        
        If e.Alt And e.KeyCode = Keys.L Then
          
          ' Same permission gate as Alt+F, applied to the Clear button.
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelClearButton.Select()
            
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          
          Return
        End If
        
      End With
    Catch ex As ScreenDataException
      
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      
    Catch ex As Exception
      
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
      
    End Try
  End Sub
#End Region

#End Region

#Region "Grids"
  
#Region "RefreshGrids_MainTab"
  ''' <summary>
  ''' Initialises the grid once, then reloads it when the screen isn't initialised yet, the grid is
  ''' dirty or the cached grid data fails IsValid. After a reload the grid's dependency permission
  ''' is enabled.
  ''' </summary>
  Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
    
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If
    
    If Not _cfg.IsInitialised OrElse _
    _cfg.Fields.Grid.IsDirty OrElse _
    Not Grid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
  End Sub
#End Region
  
#Region "Grid_ButtonClick"
  
  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
    With _cfg.Fields
      
      ' Button names are matched as exact strings; an unmatched name does nothing.
      Select Case buttonName
        
        Case "GRID_EDITASSETBUTTON"
          
          ' A row with no SalesOrderLineID opens no screen; the asset screen is spawned with the
          ' row's AssetID.
          If row.Value(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
            Dim params As New Screens.Asset.Details.SpawnParameters
            params.AssetID = row.Value(Fields.Grid_Columns.AssetID)
            App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), params)
          End If
        Case "GRID_EDITSALESORDERBUTTON"
          
          If row.Value(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
            Dim params As New Screens.SalesOrder.Details.SpawnParameters
            params.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)
            App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), params)
          End If
          
        Case "GRID_UNDOAPPROVEDESTRUCTIONBUTTON"
          
          ' The undo action has no SalesOrderLineID guard here, so it runs for any row that raises
          ' the button.
          _cfg.BusinessLogic.UndoApproveDestruction(row)
          
      End Select
      
    End With
  End Sub
#End Region

#End Region

#Region "FilterButton_Click"
  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      
      ' Dropping the cached grid data before Refresh means the refresh cannot reuse rows loaded
      ' under earlier filter values.
      Grid_DATA.CacheItem = Nothing
      
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With
  End Sub
#End Region

#Region "ClearFilterButton_Click"

  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      
      Grid_DATA.CacheItem = Nothing
      
      ' Replacing SpawnParameters discards any parameters the screen was opened with, so cleared
      ' filters are not refilled from them.
      _cfg.SpawnParameters = New SpawnParameters
      
      ' The date filter resets to APSV.SysDate, not to an empty value, while the stock location
      ' filter is emptied.
      .DestroyedDateFilterDatePicker.Value = APSV.SysDate
      
      .StockLocationNameFilterTextBox.Value = Nothing
      
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub
#End Region

#Region "CollapseFilterButton_Click"
  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    ' After collapsing, focus moves forward from the content panel's first control so it does not
    ' stay on a hidden filter.
    _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
  End Sub
#End Region

#Region "ExpandFilterButton_Click"
  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    
    _cfg.SelectFirstFilter()
  End Sub
#End Region
  
#Region "DestroyedDateFilterDatePicker_ValueChanged"
  Public Sub DestroyedDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        
        ' The Filter button's modal permission follows filter validity, so an invalid filter can't
        ' be applied.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If
        
        Grid_DATA.CacheItem = Nothing
        
        ' Before initialisation the filters are being filled in programmatically, so the content
        ' is only hidden and the filter marked as not applied once the screen is live.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        
        ' With the cache cleared, GetState reports no grid data, so RefreshState disables Destroy
        ' All until the filter is applied again.
        RefreshState()
      End With
    Catch ex As ScreenDataException
      
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      
    Catch ex As Exception
      
      _cfg.SetAbortAndClose(ex)
    Finally
      
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
      
    End Try
  End Sub
#End Region
  
#Region "StockLocationNameFilterTextBox_TextChanged"
  ''' <summary>
  ''' Same steps as the date filter's ValueChanged handler, run for edits to the stock location
  ''' name.
  ''' </summary>
  Public Sub StockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If
        
        Grid_DATA.CacheItem = Nothing
        
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        
        RefreshState()
      End With
    Catch ex As ScreenDataException
      
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      
    Catch ex As Exception
      
      _cfg.SetAbortAndClose(ex)
    Finally
      
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
      
    End Try
  End Sub
#End Region
  
#Region "DestroyedDateFilterDatePicker_Leave"
  ''' <summary>
  ''' Out-of-range dates are rejected on leaving the picker: the user sees the limit formatted as
  ''' dd/MM/yyyy and the value is cleared to Nothing.
  ''' </summary>
  Public Sub DestroyedDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      If .DestroyedDateFilterDatePicker.Value < .DestroyedDateFilterDatePicker.MinValue Then
        MessageBoxHelper.ShowOK($"'Destroyed Date' cannot be before {.DestroyedDateFilterDatePicker.MinValue:dd/MM/yyyy}")
        .DestroyedDateFilterDatePicker.Value = Nothing
      End If
      
      If .DestroyedDateFilterDatePicker.Value > .DestroyedDateFilterDatePicker.MaxValue Then
        MessageBoxHelper.ShowOK($"'Destroyed Date' cannot be after {.DestroyedDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
        .DestroyedDateFilterDatePicker.Value = Nothing
      End If
      
    End With
  End Sub
#End Region

#End Region

#End Region

#Region "State"

#Region "Public"
  
#Region "GetState"
  ''' <summary>
  ''' Builds two flags: no grid data, which is true when the cache item is missing or its Data is
  ''' empty, and no stock location filter, which is true when the text box value is Nothing.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(
      Grid_DATA.CacheItem Is Nothing OrElse
      GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data),
      .StockLocationNameFilterTextBox.Value Is Nothing
      )
      
    End With
  End Function
#End Region
  
#Region "RefreshState"
  ''' <summary>
  ''' Recomputes State and reapplies state permissions to the Destroy All button and the main tab.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        
        _currentState = GetState()
        
        ' Resetting before applying keeps a Disabled state from an earlier call from sticking once
        ' its condition clears.
        .MainTab.ControlPermissions.ResetState()
        
        .Main_SalesOrderLine_DestroyAllButton.ControlPermissions.ResetState()
        
        ' Either condition alone disables Destroy All; it is enabled only with grid data present
        ' and a stock location filter set.
        If _currentState.HasNoGridData Then
          .Main_SalesOrderLine_DestroyAllButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If
        
        If _currentState.HasNoStockLocationNameFilter Then
          .Main_SalesOrderLine_DestroyAllButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If
        
        .Main_SalesOrderLine_DestroyAllButton.ControlPermissions.ApplyPermissionType()
        
        .MainTab.ControlPermissions.ApplyPermissionType()
        
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
      
    End Try
  End Sub
#End Region
  
#End Region

#End Region

#Region "Methods"
  
#Region "SalesOrderLine_DestroyAll"
  ''' <summary>
  ''' Returns True only if both procedures succeed. Declining the confirmation returns False with
  ''' nothing changed.
  ''' </summary>
  Friend Function SalesOrderLine_DestroyAll() As Boolean
    With _cfg.Fields
      
      ' The count shown is the grid's current row count, e.g. 12 rows under location X reads
      ' "destroy All 12 Asset(s) in 'X'".
      Dim confirmDestroyAllAssetsMessage As String = $"Are you sure you want to destroy All {.Grid.Data.Rows.Count} Asset(s) in '{.StockLocationNameFilterTextBox.Value}'?"
      If Not String.IsNullOrEmpty(confirmDestroyAllAssetsMessage) AndAlso
      MessageBoxHelper.ShowYesNo(confirmDestroyAllAssetsMessage) = DialogResult.No Then
        Return False
      End If
      
    End With
    
    Dim result As ProcResult
    
    Dim allValid As Boolean = True
    
    ' The custom method runs first; if it fails, its message is shown and the screen is refreshed,
    ' and the destroy procedure is never called.
    Dim setResult As ICustomMethodResult = _cfg.CustomMethods.SetIsMarkAsInactive(Nothing, Nothing)
    
    If Not setResult.Success Then
      
      allValid = False
      
      If setResult.HasMessage Then
        MessageBoxHelper.ShowOK(setResult.UserMessage)
      End If
      
      _cfg.Refresh()
      
      Return False
      
    Else
      
      ' Passes the current filter values and the IsMarkAsInactive field, so it acts on the filter
      ' values in the fields, not on the grid's rows.
      result = APSV.DataLayer.SalesOrderLine_DestroyAll.Execute(
      _cfg.Fields.DestroyedDateFilterDatePicker.Value,
      _cfg.Fields.StockLocationNameFilterTextBox.Value,
      _cfg.Fields.IsMarkAsInactive.Value
      )
      
      If Not result.Success Then
        
        allValid = False
        
        ' Only non-validation failures are logged; every failure still shows the user its error
        ' message.
        If result.IsNotValidation Then
          MainForm.LogScreenProcResultError(result)
        End If
        
        MessageBoxHelper.ShowOK(result.UserErrorMessage())
        
      End If
      
      ' Totals are recalculated even when the destroy failed. Example: if destroy fails and totals
      ' succeed, the user sees one message and the function returns False.
      result = APSV.DataLayer.SalesOrder_CalcTotals.Execute()
      
      If Not result.Success Then
        
        allValid = False
        
        If result.IsNotValidation Then
          MainForm.LogScreenProcResultError(result)
        End If
        
        MessageBoxHelper.ShowOK(result.UserErrorMessage())
        
      End If
      
      ' Refresh runs on both success and failure so the grid reflects whatever the procedures
      ' committed.
      _cfg.Refresh()
      
      Return allValid
      
    End If
  End Function
#End Region
  
#Region "UndoApproveDestruction"
  
  ''' <summary>
  ''' Undoes destruction approval for one grid row and then recalculates that line's totals, using
  ''' the row's SalesOrderLineID for both calls. It returns False if either call fails.
  ''' </summary>
  Friend Function UndoApproveDestruction(ByVal row As GridRow) As Boolean
    With _cfg.Fields
      
      Dim result As ProcResult
      
      Dim allValid As Boolean = True
      
      result = APSV.DataLayer.SalesOrderLine_UndoDestructionApproval.Execute(
      row.Value(Fields.Grid_Columns.SalesOrderLineID)
      )
      
      If Not result.Success Then
        
        allValid = False
        
        If result.IsNotValidation Then
          MainForm.LogScreenProcResultError(result)
        End If
        
        MessageBoxHelper.ShowOK(result.UserErrorMessage())
        
      End If
      
      ' Runs whether or not the undo succeeded, and its own failure is reported in the same way.
      result = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(
      row.Value(Fields.Grid_Columns.SalesOrderLineID)
      )
      
      If Not result.Success Then
        
        allValid = False
        
        If result.IsNotValidation Then
          MainForm.LogScreenProcResultError(result)
        End If
        
        MessageBoxHelper.ShowOK(result.UserErrorMessage())
        
      End If
      
      ' Refresh happens after both calls, regardless of their outcome.
      _cfg.Refresh()
      
      Return allValid
    End With
  End Function
#End Region

#End Region

End Class
End Namespace
