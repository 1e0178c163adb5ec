' Button and grid handlers for a stock cage's detail screen, each returning a result object that
' reports success, cancellation, a validation message or a data-layer error. The start and end
' storage handlers follow the same path: reject an empty asset grid, ask for confirmation, run a
' data-layer action keyed by the cage's location name and LocationID, reload the screen, then
' report how many assets changed. All handlers read screen values through the shared configuration
' passed to the constructor.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Authentication
Imports GALROREN.Common.Helpers

Namespace StockLocation_StockCage.Details
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Shared by every handler for reading field values and for reloading the screen after a data
    ''' change.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    Friend Function Asset_AssetStorage_AddButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
      Dim fs = _cfg.Fields

      ' An empty asset grid stops the action before any prompt or data-layer call.
      If GeneralHelpers.IsEmpty(fs.Asset_StockCageGrid.Data) Then
        Return New Common.Structures.CustomMethodValidation("This Stock Cage does not contain any Assets")
      End If

      If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("This action will start Storage for all Assets in Stock Cage '{0}'{1}{2}Are you sure you want to continue?", fs.StockLocationNameTextBox.Value, vbCrLf, vbCrLf), False) <> DialogResult.Yes Then
        Return New Common.Structures.CustomMethodCancel
      End If

      ' ReturnValue carries the number of assets whose storage was started, which the summary
      ' message shows.
      Dim result = APSV.DataLayer.AssetStorage_Add.Execute(StockCageStockLocationName:=CType(fs.StockLocationNameTextBox.Value, String), locationID:=fs.LocationID)

      If Not result.Success Then
        Return New Common.Structures.CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\StockLocation_StockCage.Details\CustomMethods.vb", "Asset_AssetStorage_AddButton_Click")
      End If

      ' The reload comes before the summary, so the "out of" total counts the rows of the
      ' refreshed grid.
      _cfg.Refresh()

      ' For example, a ReturnValue of 3 with 5 rows in the reloaded grid shows "Started Storage
      ' for 3 out of 5 Asset(s)"; a grid with no data counts as 0.
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Started Storage for {0} out of {1} Asset(s)", result.ReturnValue, If(fs.Asset_StockCageGrid.Data Is Nothing, 0, fs.Asset_StockCageGrid.Data.Rows.Count)), False)

      Return New Common.Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Same steps as starting storage, but calls the end-storage action and reports how many assets
    ''' it ended.
    ''' </summary>
    Friend Function Asset_AssetStorage_EndButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
      Dim fs = _cfg.Fields

      If GeneralHelpers.IsEmpty(fs.Asset_StockCageGrid.Data) Then
        Return New Common.Structures.CustomMethodValidation("This Stock Cage does not contain any Assets")
      End If

      If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("This action will end Storage for all Assets in Stock Cage '{0}'{1}{2}Are you sure you want to continue?", fs.StockLocationNameTextBox.Value, vbCrLf, vbCrLf), False) <> DialogResult.Yes Then
        Return New Common.Structures.CustomMethodCancel
      End If

      Dim result = APSV.DataLayer.AssetStorage_End.Execute(StockCageStockLocationName:=CType(fs.StockLocationNameTextBox.Value, String), locationID:=fs.LocationID)

      If Not result.Success Then
        Return New Common.Structures.CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\StockLocation_StockCage.Details\CustomMethods.vb", "Asset_AssetStorage_EndButton_Click")
      End If

      _cfg.Refresh()

      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Ended Storage for {0} out of {1} Asset(s)", result.ReturnValue, If(fs.Asset_StockCageGrid.Data Is Nothing, 0, fs.Asset_StockCageGrid.Data.Rows.Count)), False)

      Return New Common.Structures.CustomMethodSuccess
    End Function

    Friend Function PrintLabelButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
      ' Prints the stock cage label report for the current StockLocationID.
      RalnoRo.WinForms.PrintHelper.PrintReport(New Common.Reports.StockLocationLabel_StockCage.Custom.Report(_cfg.Fields.StockLocationID, Nothing), Nothing)

      Return New Common.Structures.CustomMethodSuccess
    End Function


    ''' <summary>
    ''' Runs before a layer row's complete action and asks for confirmation only when that layer is
    ''' empty but a higher-numbered layer still holds assets.
    ''' </summary>
    Friend Function StockLocation_StockLayerGrid_StockLocation_CompleteStockLayerButton_PreNav(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Common.Structures.ICustomMethodResult
      Dim fs = _cfg.Fields

      ' A layer that holds assets passes straight through with no prompt.
      If row.Value(Fields.StockLocation_StockLayerGrid_Columns.AssetCount) > 0 Then
        Return New Common.Structures.CustomMethodSuccess
      End If

      Dim stocklocationNo = CInt(row.Value(Fields.StockLocation_StockLayerGrid_Columns.StockLocationNo))
      Dim otherLayerWithAssets As Boolean

      ' Sets the flag when any layer numbered above this one has a positive asset count. For
      ' example, completing empty layer 2 while layer 3 has 5 assets triggers the prompt.
      For Each r As DataRow In fs.StockLocation_StockLayerGrid.Data.Rows
        If r.Field(Of Int32)(Silos.StockLocation_StockLayerList.Fields.STOCKLOCATIONNO) > stocklocationNo AndAlso r.Field(Of Int32)(Silos.StockLocation_StockLayerList.Fields.ASSETCOUNT) > 0 Then
          otherLayerWithAssets = True
        End If
      Next

      ' If no higher layer holds assets, the empty layer completes without asking.
      If otherLayerWithAssets AndAlso RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to complete this Layer? It is does not contain any Assets", False) <> DialogResult.Yes Then
        Return New Common.Structures.CustomMethodCancel
      End If

      Return New Common.Structures.CustomMethodSuccess
    End Function

  End Class
End Namespace
