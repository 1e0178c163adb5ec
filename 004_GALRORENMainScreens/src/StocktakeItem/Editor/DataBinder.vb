' Moves data between the editor's Fields and its sources. RefreshControls fills the fields with
' events suppressed. For an existing item (StocktakeItemID set) it reads SCREENDATA.CacheItem. For
' a new item on first load it reads the SpawnParameters. Main_PreSave gathers validation messages.
' Main_Save sends the fields to the StocktakeItem save procedure and keeps the returned ID.
' IsDirty is cleared after a refresh and after a successful save, and Configuration.Refresh reads
' it to decide whether to rebind.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace StocktakeItem.Editor
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        Private Sub LoadScreenData()
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Every exit from this method sets WFSV.IsSuppressEvents back to False, both in
                ' the abort branch and at the end. A new early return must do the same.
                WFSV.IsSuppressEvents = True

                ' Fields is reused across Initialise calls, so on first load every ID and text is
                ' cleared. This stops values from a previous use of the screen from surviving.
                If Not _cfg.IsInitialised Then
                    .StocktakeID = Nothing
                    .StocktakeItemID = Nothing
                    .StocktakeItemStatusID = Nothing
                    .StocktakeStockLocationID = Nothing
                    .TrafficLightID = Nothing
                    .IsHandlingUnit = False
                    .ParentHandlingUnitStockLocationNameTextBox.Value = Nothing
                    .StockLocationNameTextBox.Value = Nothing
                    .StocktakeItemStatusNameTextBox.Value = Nothing
                    .StockLocationStockLocationNameTextBox.Value = Nothing
                End If

                LoadScreenData()

                ' Events are re-enabled before the abort return; otherwise handlers would stay
                ' suppressed after an aborted load.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If


                ' Values come from one of two sources. For an existing item they are read from the
                ' cache. For a new item on first load, StocktakeID, StocktakeStockLocationID and
                ' the parent handling unit name come from SpawnParameters instead. On a later
                ' refresh of a new item, neither branch runs, so those fields keep their current
                ' values. Status and traffic light are filled from the cache only.
                If Not .StocktakeItemID Is Nothing Then .StocktakeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeItem.Fields.STOCKTAKEID)
                If .StocktakeItemID Is Nothing AndAlso Not _cfg.IsInitialised Then .StocktakeID = _cfg.SpawnParameters.StocktakeID
                If Not .StocktakeItemID Is Nothing Then .StocktakeItemStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeItem.Fields.STOCKTAKEITEMSTATUSID)
                If Not .StocktakeItemID Is Nothing Then .StocktakeStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeItem.Fields.STOCKTAKESTOCKLOCATIONID)
                If .StocktakeItemID Is Nothing AndAlso Not _cfg.IsInitialised Then .StocktakeStockLocationID = _cfg.SpawnParameters.StocktakeStockLocationID
                If Not .StocktakeItemID Is Nothing Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StocktakeItem.Fields.TRAFFICLIGHTID)
                If Not .StocktakeItemID Is Nothing Then .ParentHandlingUnitStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StocktakeItem.Fields.PARENTHANDLINGUNITSTOCKLOCATIONNAME)
                If .StocktakeItemID Is Nothing AndAlso Not _cfg.IsInitialised Then .ParentHandlingUnitStockLocationNameTextBox.Value = _cfg.SpawnParameters.ParentHandlingUnitStockLocationName
                If Not .StocktakeItemID Is Nothing Then .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StocktakeItem.Fields.STOCKLOCATIONNAME)
                ' On first load the box was just cleared above, so this runs on later refreshes of
                ' a new item. At that point it reruns the custom location validation and shows any
                ' message it returns.
                If .StocktakeItemID Is Nothing AndAlso Not .StockLocationNameTextBox.Value Is Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocationNameTextBox_Validated(.StockLocationNameTextBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If
                If Not .StocktakeItemID Is Nothing Then .StocktakeItemStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StocktakeItem.Fields.STOCKTAKEITEMSTATUSNAME)
                If Not .StocktakeItemID Is Nothing Then .StockLocationStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StocktakeItem.Fields.STOCKLOCATIONSTOCKLOCATIONNAME)
                ' A new item has no cached location name. When a stocktake stock location ID is
                ' known, the name is looked up through StocktakeStockLocation_SimpleList by that
                ' ID.
                If .StocktakeItemID Is Nothing AndAlso Not .StocktakeStockLocationID Is Nothing Then .StockLocationStockLocationNameTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_SimpleList.Get(.StocktakeStockLocationID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StocktakeStockLocation_SimpleList.Fields.STOCKLOCATIONNAME)

                WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        Public Function Main_PreSave() As Boolean
            With _cfg.Fields

                Dim validationErrors As New Generic.List(Of String)

                ' All messages are joined with CRLF into a single box, and the save may go ahead
                ' only when the list is empty.
                If validationErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationErrors))

                Return validationErrors.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields

                ' A new item passes Nothing as StocktakeItemID. On success the returned value
                ' becomes the ID, so later refreshes treat the record as existing and read it from
                ' the cache. On failure, errors that are not validation failures are logged, and
                ' the user message is shown in either case.
                Dim procResult = APSV.DataLayer.StocktakeItem.Save(.StockLocationNameTextBox.Value, .StocktakeItemID, .StocktakeStockLocationID, .ParentHandlingUnitStockLocationNameTextBox.Value)
                If procResult.Success Then
                    .StocktakeItemID = procResult.ReturnValue
                    IsDirty = False
                Else
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(), False)
                End If

                ' The row-version flag is copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function
    End Class
End Namespace
