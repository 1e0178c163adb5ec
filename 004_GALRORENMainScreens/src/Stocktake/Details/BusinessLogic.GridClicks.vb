' Routes button clicks, cell clicks and double-clicks from the stocktake details grids to their
' actions. These actions open related detail screens for a row's stock location, asset or
' stocktake asset tab, mark rows deleted, print labels and show a row's stored error text. Each
' ButtonClick handler switches on the upper-case button name and reads its IDs from columns of the
' clicked row. Each double-click handler checks the permission of one grid button, then calls the
' matching ButtonClick handler with that button's name, so a double-click follows the same path as
' pressing the button. Delete actions edit the grid held in the shared configuration fields, then
' repaint it, mark it dirty and call the grid's change handler.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting
Imports GALROREN.Common
Imports GALROREN.Main.Helpers

Namespace Stocktake.Details

  Partial Public Class BusinessLogic

#Region " Main Form Events "

#End Region


#Region " Grid Code "
    ''' <summary>
    ''' Control Code for the Stock Location->Stock Cage Grid in the Stocktake details screen 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="buttonName">The name of the button that was clicked</param>
    ''' <param name="row">The grid row that was clicked on</param>
    ''' <remarks></remarks>
    Public Sub StocktakeStockLocation_StockCageGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
      ' Members written with a leading dot resolve against the configuration's field set. The
      ' grids edited below are therefore the ones held in that shared object, not the sender.
      With _cfg.Fields

        ' Button names are matched exactly as upper-case strings; a name with no matching Case
        ' does nothing.
        Select Case buttonName
          Case "STOCKTAKESTOCKLOCATION_STOCKCAGEGRID_VIEWSTOCKTAKEASSETBUTTON"
            ' A row whose stocktake stock location ID is Nothing opens nothing, so the asset tab
            ' is never spawned without a filter value.
            If row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID) IsNot Nothing Then
              ' Reopens this same details screen type on its asset tab, filtered to the clicked
              ' row's stocktake stock location. The stocktake ID comes from the screen's own
              ' fields rather than from the row.
              App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {.IsStocktakeAssetTab = True, .StocktakeAsset_StocktakeStockLocationID = row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID), .StocktakeID = _cfg.Fields.StocktakeID}, False)
            End If

          Case "STOCKTAKESTOCKLOCATION_STOCKCAGEGRID_DELETEBUTTON"
            ' The delete path reads the grid's current row, not the row argument. A row that is
            ' not flagged as added but has no ID cannot be soft-deleted, so the user is told and
            ' the handler stops before any change or dirty flag is set.
            If Not .StocktakeStockLocation_StockCageGrid.CurrentRow(False).IsAdded AndAlso .StocktakeStockLocation_StockCageGrid.CurrentRow(False).Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID) Is Nothing Then
              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
              Exit Sub
            End If

            ' Rows whose ID is Nothing or DBNull are removed from the grid outright; for example,
            ' a freshly added row with ID Nothing is deleted. Rows that have an ID are toggled
            ' instead.
            If .StocktakeStockLocation_StockCageGrid.CurrentRow(False).Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID) Is Nothing OrElse .StocktakeStockLocation_StockCageGrid.CurrentRow(False).Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID) Is DBNull.Value Then
              .StocktakeStockLocation_StockCageGrid.DeleteCurrentRow()
            Else
              ' Soft delete by flipping the deleted flag. A row with ID 42 and flag False becomes
              ' True, and clicking delete again sets it back to False, so the same button also
              ' undeletes.
              .StocktakeStockLocation_StockCageGrid.CurrentRow(False).Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ISDELETED) = Not .StocktakeStockLocation_StockCageGrid.CurrentRow(False).Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ISDELETED)
            End If

            ' Repaint shows the changed deleted state, and the dirty flag records an unsaved edit.
            ' The change handler is then called with the current row so it reacts to the delete as
            ' it would to any other edit.
            .StocktakeStockLocation_StockCageGrid.RepaintCurrentRow()
            .StocktakeStockLocation_StockCageGrid.IsDirty = True
            StocktakeStockLocation_StockCageGrid_GridChanged(.StocktakeStockLocation_StockCageGrid, .StocktakeStockLocation_StockCageGrid.CurrentRow(False))
          Case "STOCKTAKESTOCKLOCATION_STOCKCAGEGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
            If row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID) IsNot Nothing Then
              ' Opens the stock cage details screen for the row's stock location ID; the guard
              ' tests the stocktake stock location ID, not the ID passed on.
              App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Details.Configuration), New GALROREN.Main.Screens.StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StockLocationID)}, False)
            End If

          Case "STOCKTAKESTOCKLOCATION_STOCKCAGEGRID_EDITSTOCKLOCATION_TEMPSTOCKCAGEBUTTON"
            If row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID) IsNot Nothing Then
              ' Opens the same screen as the edit stock cage button, but keyed on the temporary
              ' stock cage's location ID column.
              App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Details.Configuration), New GALROREN.Main.Screens.StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.TempStockCageStockLocationID)}, False)
            End If

          Case "STOCKTAKESTOCKLOCATION_STOCKCAGEGRID_PRINTLABELBUTTON"
            Try
              ' Label printing is handed to the configuration's custom methods. The result is
              ' stored on the configuration, and any user message it carries is shown in an OK
              ' box.
              _cfg.CustomMethodResult = _cfg.CustomMethods.StocktakeStockLocation_StockCageGrid_PrintLabelButton_Click(sender, row)
              If _cfg.CustomMethodResult.HasMessage = True Then
                MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
              End If
            Catch ex As Exception
              ' Exceptions from the custom method are logged with this handler's name and do not
              ' propagate to the grid.
              MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StocktakeStockLocation_StockCageGrid_ButtonClick")
              Exit Sub
            End Try
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Control Code for the Stock Location->Dispatch Pallet Grid in the Stocktake details screen 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="buttonName">The name of the button that was clicked</param>
    ''' <param name="row">The grid row that was clicked on</param>
    ''' <remarks></remarks>
    Public Sub StocktakeStockLocation_DispatchPalletGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        ' Uses the same matching as the stock cage grid, but this grid has no print label button.
        Select Case buttonName
          Case "STOCKTAKESTOCKLOCATION_DISPATCHPALLETGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"
            If row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeStockLocationID) IsNot Nothing Then
              ' Opens the dispatch pallet details screen for the row's stock location, guarded by
              ' the stocktake stock location ID.
              App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.Configuration), New GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StockLocationID)}, False)
            End If

          Case "STOCKTAKESTOCKLOCATION_DISPATCHPALLETGRID_VIEWSTOCKTAKEASSETBUTTON"
            If row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeStockLocationID) IsNot Nothing Then
              ' Unlike the stock cage grid, the stocktake ID passed to the asset tab comes from
              ' the row's own column.
              App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {.IsStocktakeAssetTab = True, .StocktakeAsset_StocktakeStockLocationID = row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeStockLocationID), .StocktakeID = row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeID)}, False)
            End If

          Case "STOCKTAKESTOCKLOCATION_DISPATCHPALLETGRID_DELETEBUTTON"
            ' Same rule as the stock cage grid delete: a row that is not added and has no ID is
            ' refused with a message and left unchanged.
            If Not .StocktakeStockLocation_DispatchPalletGrid.CurrentRow(False).IsAdded AndAlso .StocktakeStockLocation_DispatchPalletGrid.CurrentRow(False).Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeStockLocationID) Is Nothing Then
              MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
              Exit Sub
            End If

            ' Rows whose ID is Nothing or DBNull are removed from the grid. Rows with an ID toggle
            ' their deleted flag, so a second click undoes the soft delete.
            If .StocktakeStockLocation_DispatchPalletGrid.CurrentRow(False).Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeStockLocationID) Is Nothing OrElse .StocktakeStockLocation_DispatchPalletGrid.CurrentRow(False).Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeStockLocationID) Is DBNull.Value Then
              .StocktakeStockLocation_DispatchPalletGrid.DeleteCurrentRow()
            Else
              .StocktakeStockLocation_DispatchPalletGrid.CurrentRow(False).Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ISDELETED) = Not .StocktakeStockLocation_DispatchPalletGrid.CurrentRow(False).Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ISDELETED)
            End If

            ' Repaints, marks the grid dirty and notifies the change handler, in the same order as
            ' the stock cage grid.
            .StocktakeStockLocation_DispatchPalletGrid.RepaintCurrentRow()
            .StocktakeStockLocation_DispatchPalletGrid.IsDirty = True
            StocktakeStockLocation_DispatchPalletGrid_GridChanged(.StocktakeStockLocation_DispatchPalletGrid, .StocktakeStockLocation_DispatchPalletGrid.CurrentRow(False))
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Control Code for the Item Grid in the Stocktake details screen 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="buttonName">The name of the button that was clicked</param>
    ''' <param name="row">The grid row that was clicked on</param>
    ''' <remarks></remarks>
    Public Sub StocktakeItemGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        Select Case buttonName
          Case "STOCKTAKEITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON"
            ' Only rows that carry a composite stocktake item ID open anything.
            If Not row.Value(Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID) Is Nothing Then
              ' The three type flags are tested independently, so a row with more than one flag
              ' set opens more than one screen, and a row with none opens nothing. Each screen
              ' receives the location ID column that matches its flag: handling unit, stock cage
              ' or dispatch pallet.
              If CBool(row.Value(Fields.StocktakeItemGrid_Columns.IsHandlingUnit)) Then
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_HandlingUnit.Details.Configuration), New GALROREN.Main.Screens.StockLocation_HandlingUnit.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeItemGrid_Columns.HandlingUnitStockLocationID)}, False)
              End If

              If CBool(row.Value(Fields.StocktakeItemGrid_Columns.IsStockCage)) Then
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Details.Configuration), New GALROREN.Main.Screens.StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeItemGrid_Columns.StockCageStockLocationID)}, False)
              End If

              If CBool(row.Value(Fields.StocktakeItemGrid_Columns.IsDispatchPallet)) Then
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.Configuration), New GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeItemGrid_Columns.DispatchPalletStockLocationID)}, False)
              End If
            End If
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Control Code for the Asset Grid in the Stocktake details screen 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="buttonName">The name of the button that was clicked</param>
    ''' <param name="row">The grid row that was clicked on</param>
    ''' <remarks></remarks>
    Public Sub StocktakeAssetGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        Select Case buttonName
          Case "STOCKTAKEASSETGRID_EDITASSETBUTTON"
            ' Rows without a composite stocktake asset ID are ignored; otherwise the asset details
            ' screen opens for the row's asset ID.
            If Not row.Value(Fields.StocktakeAssetGrid_Columns.CompositeStocktakeAssetID) Is Nothing Then
              App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration), New GALROREN.Main.Screens.Asset.Details.SpawnParameters() With {.AssetID = row.Value(Fields.StocktakeAssetGrid_Columns.AssetID)}, False)
            End If

          Case "STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
            If Not row.Value(Fields.StocktakeAssetGrid_Columns.CompositeStocktakeAssetID) Is Nothing Then
              ' The paired flags choose the screen type for the current stock location: stock cage
              ' when the row is not in a dispatch pallet, dispatch pallet when it is. Both screens
              ' receive the same StockLocationID column.
              If CBool(row.Value(Fields.StocktakeAssetGrid_Columns.IsNotDispatchPallet)) Then
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Details.Configuration), New GALROREN.Main.Screens.StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeAssetGrid_Columns.StockLocationID)}, False)
              End If
              If CBool(row.Value(Fields.StocktakeAssetGrid_Columns.IsDispatchPallet)) Then
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.Configuration), New GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeAssetGrid_Columns.StockLocationID)}, False)
              End If
            End If

          Case "STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGE_EXPECTEDBUTTON"
            If Not row.Value(Fields.StocktakeAssetGrid_Columns.CompositeStocktakeAssetID) Is Nothing Then
              ' Applies the same pairing as the current location button, but to the expected stock
              ' location ID.
              If CBool(row.Value(Fields.StocktakeAssetGrid_Columns.IsNotExpectedInDispatchPallet)) Then
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Details.Configuration), New GALROREN.Main.Screens.StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeAssetGrid_Columns.ExpectedStockLocationID)}, False)
              End If
              If CBool(row.Value(Fields.StocktakeAssetGrid_Columns.IsExpectedInDispatchPallet)) Then
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.Configuration), New GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeAssetGrid_Columns.ExpectedStockLocationID)}, False)
              End If
            End If

          Case "STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGE_RESORTBUTTON"
            If Not row.Value(Fields.StocktakeAssetGrid_Columns.CompositeStocktakeAssetID) Is Nothing Then
              ' Applies the same pairing again, this time to the re-sort stock location ID.
              If CBool(row.Value(Fields.StocktakeAssetGrid_Columns.IsNotReSortedToDispatchPallet)) Then
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Details.Configuration), New GALROREN.Main.Screens.StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeAssetGrid_Columns.ReSortStockLocationID)}, False)
              End If
              If CBool(row.Value(Fields.StocktakeAssetGrid_Columns.IsReSortedToDispatchPallet)) Then
                App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.Configuration), New GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeAssetGrid_Columns.ReSortStockLocationID)}, False)
              End If
            End If

          Case "STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGE_TEMPBUTTON"
            If Not row.Value(Fields.StocktakeAssetGrid_Columns.CompositeStocktakeAssetID) Is Nothing Then
              ' The temporary location always opens the stock cage screen; there is no dispatch
              ' pallet branch here.
              App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Details.Configuration), New GALROREN.Main.Screens.StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = row.Value(Fields.StocktakeAssetGrid_Columns.TempStockLocationID)}, False)
            End If

          Case "STOCKTAKEASSETGRID_VIEWPHOTOBUTTON"
            ' Unlike the other asset buttons, no composite ID check guards this call; the row's
            ' file reference ID goes straight to the viewer helper.
            MainFormHelpers.ViewItem(row.Value(Fields.StocktakeAssetGrid_Columns.FileRefID))

        End Select
      End With
    End Sub
#End Region

#Region "Row Click Code"

    ''' <summary>
    ''' Shows a row's stored error text when its error button column is clicked. Clicks on other
    ''' columns, or on rows whose error flag is False, do nothing.
    ''' </summary>
    Friend Sub StocktakeStockLocationGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If column.Equals(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORFLAG)) = True Then
          ' An empty error text falls back to a fixed message, so the box never opens blank.
          If row.Value(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORTEXT)), False)
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
          End If
        End If
      End With
    End Sub
    ''' <summary>
    ''' Applies the same error display rule as the stock location grid, using the stock cage grid's
    ''' columns.
    ''' </summary>
    Friend Sub StocktakeStockLocation_StockCageGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If column.Equals(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORFLAG)) = True Then
          If row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORTEXT)), False)
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
          End If
        End If
      End With
    End Sub
    ''' <summary>
    ''' Applies the same error display rule, using the dispatch pallet grid's columns.
    ''' </summary>
    Friend Sub StocktakeStockLocation_DispatchPalletGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If column.Equals(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG)) = True Then
          If row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT)), False)
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
          End If
        End If
      End With
    End Sub
#End Region

#Region "Grid Row Double Click Code"


    ''' <summary>
    ''' A double-click forwards only if the first menu item of the dropdown button allows it. That
    ''' means FULL permission, or read-only when the item is neither a data action nor modal; if so,
    ''' it runs the edit asset button path with the double-clicked row.
    ''' </summary>
    Friend Sub StocktakeAssetAuditGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If Fields.StocktakeAssetAuditGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL OrElse (Fields.StocktakeAssetAuditGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.RO AndAlso Fields.StocktakeAssetAuditGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction = False AndAlso Fields.StocktakeAssetAuditGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal = False) Then
          StocktakeAssetAuditGrid_ButtonClick(sender, "STOCKTAKEASSETAUDITGRID_EDITASSETBUTTON", row)
        End If
      End With
    End Sub
    ''' <summary>
    ''' Applies the same permission rule to the view stocktake items button before forwarding to
    ''' that button's handler.
    ''' </summary>
    Friend Sub StocktakeStockLocationGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If Fields.StocktakeStockLocationGrid_Columns.ViewStocktakeItemsButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL OrElse (Fields.StocktakeStockLocationGrid_Columns.ViewStocktakeItemsButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.RO AndAlso Fields.StocktakeStockLocationGrid_Columns.ViewStocktakeItemsButton.IsDataAction = False AndAlso Fields.StocktakeStockLocationGrid_Columns.ViewStocktakeItemsButton.ControlPermissions.IsModal = False) Then
          StocktakeStockLocationGrid_ButtonClick(sender, "STOCKTAKESTOCKLOCATIONGRID_VIEWSTOCKTAKEITEMSBUTTON", row)
        End If
      End With
    End Sub
    ''' <summary>
    ''' Forwards to the view stocktake asset case when that button's permission is FULL, or when it
    ''' is read-only, non-modal and not a data action.
    ''' </summary>
    Friend Sub StocktakeStockLocation_StockCageGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If Fields.StocktakeStockLocation_StockCageGrid_Columns.ViewStocktakeAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL OrElse (Fields.StocktakeStockLocation_StockCageGrid_Columns.ViewStocktakeAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.RO AndAlso Fields.StocktakeStockLocation_StockCageGrid_Columns.ViewStocktakeAssetButton.IsDataAction = False AndAlso Fields.StocktakeStockLocation_StockCageGrid_Columns.ViewStocktakeAssetButton.ControlPermissions.IsModal = False) Then
          StocktakeStockLocation_StockCageGrid_ButtonClick(sender, "STOCKTAKESTOCKLOCATION_STOCKCAGEGRID_VIEWSTOCKTAKEASSETBUTTON", row)
        End If
      End With
    End Sub
    ''' <summary>
    ''' Applies the same rule for the dispatch pallet grid and forwards to its view stocktake asset
    ''' case.
    ''' </summary>
    Friend Sub StocktakeStockLocation_DispatchPalletGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.ViewStocktakeAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL OrElse (Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.ViewStocktakeAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.RO AndAlso Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.ViewStocktakeAssetButton.IsDataAction = False AndAlso Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.ViewStocktakeAssetButton.ControlPermissions.IsModal = False) Then
          StocktakeStockLocation_DispatchPalletGrid_ButtonClick(sender, "STOCKTAKESTOCKLOCATION_DISPATCHPALLETGRID_VIEWSTOCKTAKEASSETBUTTON", row)
        End If
      End With
    End Sub
    ''' <summary>
    ''' Permission here is read from the edit handling unit button of the item grid.
    ''' </summary>
    Friend Sub StocktakeItemGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        ' The IsNotDeliveryPallet check gates both permission branches, so a delivery pallet row
        ' never forwards, whether the permission is FULL or read-only.
        If (Fields.StocktakeItemGrid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL OrElse (Fields.StocktakeItemGrid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.RO AndAlso Fields.StocktakeItemGrid_Columns.EditStockLocation_HandlingUnitButton.IsDataAction = False AndAlso Fields.StocktakeItemGrid_Columns.EditStockLocation_HandlingUnitButton.ControlPermissions.IsModal = False)) AndAlso CBool(row.Value(Fields.StocktakeItemGrid_Columns.IsNotDeliveryPallet)) = True Then
          ' Runs the edit handling unit case, which may open one to three screens depending on the
          ' row's type flags.
          StocktakeItemGrid_ButtonClick(sender, "STOCKTAKEITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON", row)
        End If
      End With
    End Sub
#End Region

  End Class


End Namespace
