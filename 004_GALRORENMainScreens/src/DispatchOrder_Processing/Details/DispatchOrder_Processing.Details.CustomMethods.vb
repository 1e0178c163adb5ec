' Screen-specific handlers for dispatch order processing. They share all their state through the
' configuration's Fields. PostRefresh checks the typed stock cage reference against the data layer
' and copies the matching row into those fields. The pre-navigation handler reads IsWholeStockCage
' from them to decide whether to ask for confirmation. KeyDown maps F1 and F2 to button
' highlights.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace DispatchOrder_Processing.Details
Public Class CustomMethods
  Inherits RalnoRo.WinForms.Base.CustomMethods

  Private ReadOnly _cfg As Configuration

  Friend Sub New(config As Configuration)
    _cfg = config
  End Sub

#Region " PostRefresh "
  ''' <summary>
  ''' Returns success, an error for a failed lookup, or a validation message for an unusable
  ''' reference.
  ''' </summary>
  Friend Function PostRefresh() As Structures.ICustomMethodResult
    With _cfg.Fields

      Dim validationMessage As String = Nothing
      ' Every derived field is reset first, so values from an earlier lookup do not survive a
      ' blank, failed or rejected one.
      .IsValid = False
      .IsEmpty = False
      .StockCageStockLocationID = Nothing
      .LocationID = Nothing
      .LocationName = Nothing
      .IsWholeStockCage = False
      .IsActive = False
      .PickedMovementCount = 0
      .TotalAssetCount = 0

      ' A blank filter returns success with everything still reset and IsValid False. The tab
      ' caption is left as it was.
      If .StockCageStockLocationNameFilterTextBox.Value Is Nothing Then
        Return New Structures.CustomMethodSuccess()
      End If

      ' The lookup is keyed by both the current dispatch order and the typed text.
      Dim cacheItem = APSV.DataLayer.DispatchOrder_StockCageValidate.Get(.DispatchOrderID, CType(.StockCageStockLocationNameFilterTextBox.Value, String))

      If cacheItem.Success = False Then
        Return New Structures.CustomMethodError(cacheItem, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\DispatchOrder_Processing.Details\CustomMethods.vb", "PostRefresh")
      End If

      ' A result that is not a single row is treated as an unknown reference, and every field
      ' stays reset.
      If cacheItem.IsSingleRow = False Then
        validationMessage = String.Format("'{0}' is not a valid Stock Cage Ref", .StockCageStockLocationNameFilterTextBox.Value)
      Else
        .StockCageStockLocationID = cacheItem.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.DispatchOrder_StockCageValidate.Fields.STOCKCAGESTOCKLOCATIONID)
        .LocationID = cacheItem.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.DispatchOrder_StockCageValidate.Fields.LOCATIONID)
        .LocationName = cacheItem.Data.Rows(0).Field(Of String)(Common.DAL.Silos.DispatchOrder_StockCageValidate.Fields.LOCATIONNAME)
        .IsWholeStockCage = cacheItem.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.DispatchOrder_StockCageValidate.Fields.ISWHOLESTOCKCAGE)
        .IsActive = cacheItem.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.DispatchOrder_StockCageValidate.Fields.ISACTIVE)
        .IsEmpty = cacheItem.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.DispatchOrder_StockCageValidate.Fields.ISEMPTY)
        .PickedMovementCount = cacheItem.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.DispatchOrder_StockCageValidate.Fields.PICKEDMOVEMENTCOUNT)
        .TotalAssetCount = cacheItem.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.DispatchOrder_StockCageValidate.Fields.TOTALASSETCOUNT)

        ' The cage's details stay filled in, but IsValid becomes True only when the cage holds
        ' stock for this dispatch order.
        If Not cacheItem.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.DispatchOrder_StockCageValidate.Fields.HASDISPATCHORDERSTOCKLOCATION) Then
          validationMessage = String.Format("'{0}' does not contain any Asset(s) for this Dispatch Order", .StockCageStockLocationNameFilterTextBox.Value)
        Else
          .IsValid = True
        End If
      End If

      ' This runs on every non-blank path that gets this far. For example, an unknown reference
      ' leaves the count at 0, so the caption reads "Picked Assets (0)".
      .Tabs.SetCaption("Movement_DispatchOrderProcessed", $"Picked Assets ({ .PickedMovementCount })")

      ' On rejection, the typed reference is cleared and the message is returned as a validation
      ' result, not as an error.
      If validationMessage IsNot Nothing Then
        .StockCageStockLocationNameFilterTextBox.Value = Nothing
        Return New Structures.CustomMethodValidation(validationMessage)
      End If

    End With
    Return New Structures.CustomMethodSuccess()
  End Function

#End Region
  ''' <summary>
  ''' Navigation is cancelled only when the last PostRefresh found a whole-cage match and the user
  ''' answers anything other than Yes. In every other case it proceeds.
  ''' </summary>
  Friend Function ADDSALESORDERLINE_DISPATCHORDERPROCESSINGBUTTON_PreNav(sender As Object, e As EventArgs) As Structures.ICustomMethodResult

    If _cfg.Fields.IsWholeStockCage AndAlso
        DialogResult.Yes <> RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("All Asset(s) in this Stock Cage belong to this Dispatch Order. Are you sure you want to pick Asset(s) individually?", False) Then
      Return New Structures.CustomMethodCancel()
    End If


    Return New Structures.CustomMethodSuccess()
  End Function


  ''' <summary>
  ''' DoEvents lets the highlight paint before the handler returns. Keys other than F1 and F2 are
  ''' ignored.
  ''' </summary>
  Friend Sub KeyDown(e As KeyEventArgs)
    With _cfg.Fields
      Select Case e.KeyCode

        Case Keys.F1
          .AddSalesOrderLine_DispatchOrderProcessingButton.Highlight()
          Windows.Forms.Application.DoEvents()

        Case Keys.F2
          .AddStockLocation_DispatchOrderProcessingButton.Highlight()
          Windows.Forms.Application.DoEvents()
      End Select
    End With
  End Sub
End Class
End Namespace
