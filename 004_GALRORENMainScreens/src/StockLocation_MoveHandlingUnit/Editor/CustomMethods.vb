' Screen hooks for moving a stock location: the typed name is looked up when it is validated, its
' current placement is shown, and after a successful save the move is reported in a message box.
' PostInitialise wires Enter in the first box to tab onward and Enter in the destination box to
' save. StockLocationNameTextBox_Validated fills the ID, type name and current-placement fields
' that Main_PostSave later reads to build its message.
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers

Namespace StockLocation_MoveHandlingUnit.Editor
Public Class CustomMethods
  Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Private Data "

  Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "

  Friend Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region " Internal Methods "

  Friend Function PostInitialise() As ICustomMethodResult
    With _cfg.Fields

      ' Removing before adding keeps a single subscription if PostInitialise runs again, and
      ' removing a handler that is not attached does nothing.
      RemoveHandler .StockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
      AddHandler .StockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

      RemoveHandler .ParentStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
      AddHandler .ParentStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick

    End With

    Return New CustomMethodSuccess
  End Function

  Friend Function StockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
    With _cfg.Fields
      ' These are cleared first so that an empty name, a failed lookup or a rejected row leaves no
      ' values from an earlier entry behind.
      .StockLocationID = Nothing
      .StockLocationTypeName = Nothing

      .CurrentLocationNameTextBox.Value = Nothing
      .CurrentParentStockLocationNameTextBox.Value = Nothing

      If .StockLocationNameTextBox.Value IsNot Nothing Then
        Dim slCacheItem As CacheItem = APSV.DataLayer.StockLocation_SimpleList.Get(Nothing, True, CStr(.StockLocationNameTextBox.Value))
        If slCacheItem.Success = False Then Return New CustomMethodError(slCacheItem, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\StockLocation_MoveHandlingUnit.Editor\CustomMethods.vb", "StockLocationNameTextBox_Validated")
        ' A result that is not exactly one row, or whose type id is not 7, is rejected with a
        ' validation message naming the typed value, and the fields stay cleared.
        If slCacheItem.IsSingleRow = False OrElse slCacheItem.Data.Rows(0).Field(Of Integer)(StockLocation_SimpleList.Fields.STOCKLOCATIONTYPEID) <> 7 Then Return New CustomMethodValidation($"'{ .StockLocationNameTextBox.Value}' is not a Handling Unit")

        .StockLocationID = slCacheItem.Data.Rows(0).Field(Of Integer?)(StockLocation_SimpleList.Fields.STOCKLOCATIONID)
        .StockLocationTypeName = slCacheItem.Data.Rows(0).Field(Of String)(StockLocation_SimpleList.Fields.STOCKLOCATIONTYPENAME)

        .CurrentLocationNameTextBox.Value = slCacheItem.Data.Rows(0).Field(Of String)(StockLocation_SimpleList.Fields.LOCATIONNAME)
        .CurrentParentStockLocationNameTextBox.Value = slCacheItem.Data.Rows(0).Field(Of String)(StockLocation_SimpleList.Fields.PARENTSTOCKLOCATIONNAME)

        ' The initial control moves to the destination box only after a valid lookup.
        _cfg.InitialControl = .ParentStockLocationNameTextBox
      End If
    End With

    Return New CustomMethodSuccess
  End Function

  Friend Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As ICustomMethodResult
    With _cfg.Fields
      ' A failed save returns Cancel and shows no message.
      If isTabSuccess = False Then Return New CustomMethodCancel
      ' "From" uses the parent name loaded during validation, and "To" uses the destination the
      ' user typed.
      MessageBoxHelper.ShowOK($"{ .StockLocationTypeName} { .StockLocationNameTextBox.Value} has been moved:{vbCrLf}{vbCrLf}From: { .CurrentParentStockLocationNameTextBox.Value}{vbCrLf}To: { .ParentStockLocationNameTextBox.Value}", False)
    End With

    Return New CustomMethodSuccess
  End Function

#End Region

#Region " Private Functions "

  Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
    With _cfg.Fields
      ' Enter in the destination box saves only when bound data has changed; otherwise it does
      ' nothing.
      If _cfg.DataBinder.IsDirty Then
        .MainSaveButton.ButtonControl.PerformClick()
      End If
    End With
  End Sub

#End Region

End Class
End Namespace
