' Drives a screen where an asset is scanned and booked onto a dispatch pallet or stock cage layer
' for its sales order line. Every method reads and writes the shared `_cfg.Fields` state.
' Validating the serial number must happen first: it resolves `AssetID` and loads the flags (such
' as `IsAssetDispatchOrderAvailableToProcess`) that later steps branch on. It then fills in a
' suggested location, which the add-location button and `Main_Save` rely on. The add-location
' button creates a new pallet or cage only when no suggestion exists. Closing the screen
' recalculates the screen's dispatch order totals.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_DispatchOrderProcessing.Editor
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Screen configuration that gives access to fields, business logic, the data binder and the
    ''' form. Every method works through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Keeps the configuration so the form event methods below can reach the screen state.
    ''' </summary>
    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

#Region " Form Events "

    ''' <summary>
    ''' Wires Enter-key navigation and sets the captions once the screen is built. At this point the
    ''' asset flags still hold their initial values, so the captions show the stock cage wording
    ''' unless a flag is already set.
    ''' </summary>
    Friend Function PostInitialise() As Structures.ICustomMethodResult
      With _cfg.Fields

        ' Removing before adding keeps one subscription per handler if this runs more than once.
        ' `RemoveHandler` of a handler that is not attached does nothing.
        RemoveHandler .AssetSerialNoTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
        AddHandler .AssetSerialNoTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

        RemoveHandler .NewParentStockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
        AddHandler .NewParentStockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

        ' Enter in the layer box saves instead of tabbing, through `SaveButtonClick`, which clicks
        ' Save only when there are unsaved changes.
        RemoveHandler .NewLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
        AddHandler .NewLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick

      End With

      UpdateCaptions()

      Return New Structures.CustomMethodSuccess
    End Function

#End Region

    ''' <summary>
    ''' Resolves the typed serial number to one asset and loads its dispatch processing details into
    ''' the fields. It then refreshes captions, traffic light and suggested location. If the asset
    ''' is not in the screen's stock cage, it asks for confirmation.
    ''' </summary>
    Friend Function AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
      With _cfg.Fields

        ' An empty serial box skips all lookups and returns success, leaving earlier asset state
        ' in place.
        If .AssetSerialNoTextBox.Value IsNot Nothing Then

          ' The search is limited to the screen's `LocationID`, the same location later named in
          ' the not-found message.
          Dim resAsset As Framework.CacheItem = APSV.DataLayer.Asset_SimpleSearch.Get(.AssetSerialNoTextBox.Value, _
                                                                                      True, _
                                                                                      .LocationID)

          If Not resAsset.Success Then Return New Structures.CustomMethodError(resAsset)

          If resAsset.IsEmpty Then
            ' The typed value is captured before the box is cleared so the validation message can
            ' still show it.
            Dim wrongSerialNo As String = .AssetSerialNoTextBox.Value
            .AssetSerialNoTextBox.Value = Nothing

            ' Select First Control
            SelectFirstControl()

            ' Example: typing "X1" at a location named "Main" with no match returns "'X1' is not
            ' an Asset at Main", with the box empty and focus on the first control.
            Return New Structures.CustomMethodValidation(String.Format("'{0}' is not an Asset at {1}", wrongSerialNo, .LocationName))
          End If

          If resAsset.IsSingleRow Then
            ' Exactly one match sets `AssetID` directly, with no dialog.
            .AssetID = resAsset.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Asset_SimpleSearch.Fields.ASSETID)

          Else
            Dim cRes As RalnoRo.WinForms.Layout.Screens.ScreenResult
            ' Several matches open the asset selector, pre-filled with the typed text, the same
            ' location and in-stock only, so the user can choose one.
            cRes = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Asset.Selector.Configuration), New Asset.Selector.SpawnParameters With {.Search = CStr(_cfg.Fields.AssetSerialNoTextBox.Value), .LocationID = _cfg.Fields.LocationID, .IsInStock = True}) ' OK to cast, SpawnParameters.New is overridden
            Dim selectorFields As Asset.Selector.Fields = CType(cRes.Fields, Asset.Selector.Fields)

            If cRes.Result <> DialogResult.Cancel Then
              .AssetID = selectorFields.AssetID

            Else
              ' Cancelling the selector stops here, so no processing details are loaded and
              ' `AssetID` keeps the value from before.
              Return New Structures.CustomMethodCancel

            End If

            ' The asset picked in the selector must appear exactly once among the rows of the
            ' original search. Otherwise a single-row error is returned.
            If Not GALROREN.Common.Helpers.GeneralHelpers.IsSingleRow(GALROREN.Common.Helpers.GeneralHelpers.Filter(resAsset.Data, DAL.Silos.Asset_SimpleSearch.Fields.ASSETID, .AssetID)) Then
              Return New Structures.CustomMethodSingleRowDataError(resAsset)
            End If
          End If

          Dim resAsset_DisOrdPocessing As Framework.CacheItem = APSV.DataLayer.Asset_DispatchOrderProcessing.Get(.AssetID)

          If Not resAsset_DisOrdPocessing.Success Then
            Return New Structures.CustomMethodError(resAsset_DisOrdPocessing)

          Else
            ' The processing query must return exactly one row. Zero or several rows stop before
            ' any field is overwritten.
            If Not resAsset_DisOrdPocessing.IsSingleRow Then Return New Structures.CustomMethodSingleRowDataError(resAsset_DisOrdPocessing)

            .SalesOrderLineID = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.SALESORDERLINEID)
            .StockCageStockLocationID = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.STOCKCAGESTOCKLOCATIONID)
            .DispatchOrderID = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.DISPATCHORDERID)
            ' The Boolean columns are read with `Field(Of Boolean)`, so they must not be null in
            ' this row; a DBNull cannot convert to Boolean and the read throws.
            .IsAssetDispatchOrderAvailableToProcess = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of Boolean)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.ISASSETDISPATCHORDERAVAILABLETOPROCESS)
            .HasCheckInPhoto = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of Boolean)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.HASCHECKINPHOTO)
            .TrafficLightID = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.TRAFFICLIGHTID)

            .AssetModelNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.ASSETMODELNAME)
            .AssetStatusNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.ASSETSTATUSNAME)
            .AssetTypeNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.ASSETTYPENAME)
            .ConsignmentClientNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.CONSIGNMENTCLIENTNAME)
            .DispatchOrderNoTextTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.DISPATCHORDERNOTEXT)
            .ParentStockLocationFullNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.PARENTSTOCKLOCATIONFULLNAME)
            .ModelGroupNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.MODELGROUPNAME)
            .OwnerClientNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.OWNERCLIENTNAME)
            .ServiceContractFullNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.SERVICECONTRACTFULLNAME)
            .StockLocationFullNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.STOCKLOCATIONFULLNAME)
            .CriticalFailureCategoryNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.CRITICALFAILURECATEGORYNAME)
            .WorkflowTypeNameTextBox.Value = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of String)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.WORKFLOWTYPENAME)

            .WorkflowTypeTrafficlightID = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.WORKFLOWTYPETRAFFICLIGHTID)
            .IsDispatchLayer = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of Boolean)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.ISDISPATCHLAYER)
            .IsGasRegulator = resAsset_DisOrdPocessing.Data.Rows(0).Field(Of Boolean)(DAL.Silos.Asset_DispatchOrderProcessing.Fields.ISGASREGULATOR)

          End If

          ' The order matters here: captions and traffic light depend on the flags just loaded.
          ' The suggestion lookup needs `AssetID`, `DispatchOrderID`, `HasCheckInPhoto` and the
          ' dispatch flag.
          UpdateCaptions()
          _cfg.BusinessLogic.ApplyTrafficLight()

          Dim res As Structures.ICustomMethodResult = SetSuggestedStockLocationName(sender, e)
          If Not res.Success Then Return res

          ' State is refreshed again after the suggestion step, which may already have refreshed,
          ' so the screen reflects the asset's final values.
          _cfg.BusinessLogic.RefreshState()

          ' This compares the screen's stock cage with the cage the asset belongs to. On a
          ' mismatch, any answer other than Yes runs the cancel handler with no sender or
          ' arguments. Validation still returns success afterwards.
          If Not .ScreenStockCageStockLocationID.Equals(.StockCageStockLocationID) Then
            If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to pick Asset '{0}'?{1}{2}It is not expected in Stock Cage '{3}'",
                                                         .AssetSerialNoTextBox.Value,
                                                         vbNewLine,
                                                         vbNewLine,
                                                         .CurrentStockCageStockLocationNameTextBox.Value)) <> DialogResult.Yes Then
              _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If

        End If
      End With

      Return New Structures.CustomMethodSuccess
    End Function


    ''' <summary>
    ''' Creates a new dispatch pallet or stock cage for the current asset. This runs only when there
    ''' is no suggested location; with a suggestion present, the button does nothing and returns
    ''' success.
    ''' </summary>
    Friend Function Main_AddStockLocationButton_Click(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
      With _cfg.Fields

        Dim message As String = Nothing
        ' The noun shown in the messages and in the choice of procedure follows the dispatch flag
        ' loaded during serial validation.
        Dim pallet_CageDescription As String = If(.IsAssetDispatchOrderAvailableToProcess, "Dispatch Pallet", "Stock Cage")

        If .SuggestedStockLocationID Is Nothing Then


          ' A bullet line is built for each missing input. Example: if both are missing, the
          ' message lists the parent location label, then "* 'No of Layers'", under a heading that
          ' names the pallet or cage.
          If .SuggestedParentStockLocationFullNameTextBox.Value Is Nothing Then message = String.Format("* '{0}'{1}", .SuggestedParentStockLocationFullNameTextBox_Label.Caption, vbNewLine)

          If .LayerCountTextBox.Value Is Nothing Then
            message &= "* 'No of Layers'"
          End If

          If message IsNot Nothing Then
            message = String.Format("Please enter the following information for the new {0}:{1}", _
                                    pallet_CageDescription, vbNewLine) & message

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(message)
            Return New Structures.CustomMethodCancel
          End If

          Dim res As Framework.ProcResult

          ' A dispatchable asset gets a pallet for its dispatch order. Otherwise a stock cage is
          ' generated from the asset and its check-in photo flag. Both use the typed layer count,
          ' the location and the parent location name.
          If .IsAssetDispatchOrderAvailableToProcess Then
            res = APSV.DataLayer.StockLocation_AddDispatchPallet.Execute(.DispatchOrderID,
                                                                         .LayerCountTextBox.Value,
                                                                         .LocationID,
                                                                         .SuggestedParentStockLocationFullNameTextBox.Value)
          Else
            res = APSV.DataLayer.StockLocation_GenerateStockCage.Execute(.AssetID,
                                                                         Nothing,
                                                                         Nothing,
                                                                         Nothing,
                                                                         Nothing,
                                                                         .HasCheckInPhoto,
                                                                         .LayerCountTextBox.Value,
                                                                         .LocationID,
                                                                         .SuggestedParentStockLocationFullNameTextBox.Value)
          End If

          ' The suggestion is re-queried before the create result is checked. This way a location
          ' created just now, or created by someone else, becomes the current suggestion even when
          ' the insert failed.
          Dim suggestionResult As Structures.ICustomMethodResult = SetSuggestedStockLocationName(sender, e)

          If Not suggestionResult.Success Then Return suggestionResult

          If Not res.Success Then

            ' A duplicate-key failure on the stock location index is matched by its message text.
            ' After the refresh, an existing suggestion means a matching location already exists.
            ' No suggestion means the user should retry.
            If res.ErrorMessage.Contains("Cannot insert duplicate key row in object 'dbo.StockLocation' with unique index 'IX_StockLocation'") Then
              If .SuggestedStockLocationID Is Nothing Then
                message = String.Format("{0} creating a new {1}. Please try again", "An error occurred while", pallet_CageDescription)
                Return New Structures.CustomMethodError(message)
              Else
                message = String.Format("An existing {0} was found which matches your requirements. Please use this Suggested {1} instead", pallet_CageDescription, pallet_CageDescription)
                Return New Structures.CustomMethodError(message)
              End If
            End If

            Return New Structures.CustomMethodError(res)
          End If

          ' The label printed is for the refreshed suggestion, which is normally the location just
          ' created. If no suggestion came back, nothing is printed.
          If .SuggestedStockLocationID IsNot Nothing Then

            If .IsAssetDispatchOrderAvailableToProcess Then
              RalnoRo.WinForms.PrintHelper.PrintReport(New GALROREN.Common.Reports.StockLocationLabel_DispatchPallet.Custom.Report(.SuggestedStockLocationID))
            Else
              RalnoRo.WinForms.PrintHelper.PrintReport(New GALROREN.Common.Reports.StockLocationLabel_StockCage.Custom.Report(.SuggestedStockLocationID))
            End If

          End If


        End If
      End With

      Return New Structures.CustomMethodSuccess
    End Function


    ''' <summary>
    ''' After a parent location reference is entered, this looks it up as a stock cage. A
    ''' non-internal cage gets layer 1 and is saved at once.
    ''' </summary>
    Friend Function NewParentStockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
      With _cfg.Fields
        ' Taken together with the next line, the lookup runs only when `IsGasRegulator` is True
        ' and a reference was typed.
        If .IsGasRegulator Is Nothing OrElse .IsGasRegulator Then
          If .NewParentStockLocationNameTextBox.Value IsNot Nothing AndAlso .IsGasRegulator IsNot Nothing Then

            Dim ps_CageResult As Framework.CacheItem = APSV.DataLayer.StockLocation_StockCageSearch.Get(.NewParentStockLocationNameTextBox.Value)
            If Not ps_CageResult.Success Then Return New Structures.CustomMethodError(ps_CageResult)

            ' Several matching cages are an error. No match leaves the fields untouched and
            ' returns success.
            If Not ps_CageResult.IsEmpty AndAlso Not ps_CageResult.IsSingleRow Then
              Return New Structures.CustomMethodSingleRowDataError(ps_CageResult)

            ElseIf Not ps_CageResult.IsEmpty Then
              .NewParentStockLocationName_IsInternal = ps_CageResult.Data.Rows(0).Field(Of Boolean)(DAL.Silos.StockLocation_StockCageSearch.Fields.ISINTERNAL)
              _cfg.BusinessLogic.RefreshState()

              If Not .NewParentStockLocationName_IsInternal Then
                ' For a non-internal cage, the layer is fixed at 1 and save is triggered here, so
                ' the user does not type a layer. For an internal cage, the layer is cleared so it
                ' must be entered.
                .NewLayerStockLocationNameTextBox.Value = 1
                _cfg.BusinessLogic.MainSaveButton_Click(sender, e)
              Else
                .NewLayerStockLocationNameTextBox.Value = Nothing
              End If
            End If
          End If
        End If
      End With

      Return New Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Books the sales order line onto the chosen parent and layer. The procedure used depends on
    ''' whether the asset is processed against a dispatch order. On the dispatch path, it also
    ''' recalculates order totals and decides whether the screen closes after saving.
    ''' </summary>
    Friend Function Main_Save() As Structures.ICustomMethodResult
      With _cfg.Fields
        If .IsAssetDispatchOrderAvailableToProcess Then

          Dim res_SalesOrderLine_DispatchLayerStockLocationID As Framework.ProcResult = APSV.DataLayer.SalesOrderLine_DispatchLayerStockLocationID.Execute(.NewLayerStockLocationNameTextBox.Value, .NewParentStockLocationNameTextBox.Value, .LocationID, .SalesOrderLineID, .ScreenDispatchOrderID, Nothing, Nothing, Nothing, .ScreenStockCageStockLocationID)

          If Not res_SalesOrderLine_DispatchLayerStockLocationID.Success Then Return New Structures.CustomMethodError(res_SalesOrderLine_DispatchLayerStockLocationID)

          ' The procedure's return value drives the close-or-continue decision below.
          Dim dispatchLayerStockLocationID As Integer? = res_SalesOrderLine_DispatchLayerStockLocationID.ReturnValue

          ' If the asset's own dispatch order differs from the screen's, that order's totals are
          ' also recalculated. If either ID is Nothing, the nullable comparison is not True and
          ' this step is skipped.
          If .ScreenDispatchOrderID <> .DispatchOrderID Then
            Dim res_DispatchOrder_CalcTotals As Framework.ProcResult = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(.DispatchOrderID, False)

            If Not res_DispatchOrder_CalcTotals.Success Then Return New Structures.CustomMethodError(res_DispatchOrder_CalcTotals)
          End If

          ' The screen's dispatch order totals are recalculated on every dispatch save.
          Dim res_DispatchOrder_CalcTotals_ScreenDispatchOrderID As Framework.ProcResult = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(.ScreenDispatchOrderID, False)

          If Not res_DispatchOrder_CalcTotals_ScreenDispatchOrderID.Success Then Return New Structures.CustomMethodError(res_DispatchOrder_CalcTotals_ScreenDispatchOrderID)

          ' A return of 10, or an earlier override, keeps the screen open. A return of 11 or 5
          ' asks whether to keep picking. Any other value, including Nothing, sets close-on-save.
          ' Example: a return of 5 with a Yes answer sets the override, so later saves return
          ' success without asking.
          If dispatchLayerStockLocationID = 10 OrElse .IsOverrideNoMoreDispatchOrderAsset Then

            Return New Structures.CustomMethodSuccess

          ElseIf (dispatchLayerStockLocationID = 11 OrElse dispatchLayerStockLocationID = 5) AndAlso RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("There are no more Assets for this Dispatch Order in this Stock Cage.{0}{1}Do you want to continue picking from this Stock Cage?", vbNewLine, vbNewLine)) = DialogResult.Yes Then

            .IsOverrideNoMoreDispatchOrderAsset = True

          Else
            _cfg.IsCloseOnSave = True
          End If

        Else

          ' A non-dispatch save books the line onto a stock cage layer, passing the screen's
          ' dispatch order and stock cage for context.
          Dim res_SalesOrderLine_StockLayerStockLocationID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationID.Execute(.SalesOrderLineID, .NewParentStockLocationNameTextBox.Value, .NewLayerStockLocationNameTextBox.Value, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, .ScreenDispatchOrderID, .ScreenStockCageStockLocationID)

          If Not res_SalesOrderLine_StockLayerStockLocationID.Success Then Return New Structures.CustomMethodError(res_SalesOrderLine_StockLayerStockLocationID)

        End If
      End With

      Return New Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Fetches the suggested pallet or cage for the current asset and copies its ID, name, parent
    ''' and layer count into the fields. Zero rows clear the suggestion. More than one row is an
    ''' error and no field is changed.
    ''' </summary>
    Private Function SetSuggestedStockLocationName(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
      With _cfg.Fields
        Dim suggestedStockLocation As Framework.CacheItem

        If .IsAssetDispatchOrderAvailableToProcess Then
          ' The dispatch path suggests by asset and dispatch order. The stock cage path suggests
          ' by asset and check-in photo flag.
          suggestedStockLocation = APSV.DataLayer.StockLocation_SuggestedDispatchPallet.Get(.AssetID,
                                                                                            .DispatchOrderID)
        Else
          suggestedStockLocation = APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.Get(.AssetID,
                                                                                                .HasCheckInPhoto)
        End If

        If Not suggestedStockLocation.Success Then
          Return New Structures.CustomMethodError(suggestedStockLocation)

        ElseIf Not (suggestedStockLocation.IsEmpty OrElse suggestedStockLocation.IsSingleRow) Then
          Return New Structures.CustomMethodSingleRowDataError(suggestedStockLocation)

        Else
          If Not suggestedStockLocation.IsEmpty Then

            ' Both queries give the same four values, but under different column names, so each
            ' branch reads its own column set.
            If .IsAssetDispatchOrderAvailableToProcess Then
              .SuggestedStockLocationID = suggestedStockLocation.Data.Rows(0).Field(Of Integer?)(DAL.Silos.StockLocation_SuggestedDispatchPallet.Fields.DISPATCHPALLETSTOCKLOCATIONID)
              .SuggestedStockLocationNameTextBox.Value = suggestedStockLocation.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_SuggestedDispatchPallet.Fields.DISPATCHPALLETSTOCKLOCATIONNAME)
              .SuggestedParentStockLocationFullNameTextBox.Value = suggestedStockLocation.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_SuggestedDispatchPallet.Fields.PARENTSTOCKLOCATIONFULLNAME)
              .LayerCountTextBox.Value = suggestedStockLocation.Data.Rows(0).Field(Of Integer?)(DAL.Silos.StockLocation_SuggestedDispatchPallet.Fields.LAYERCOUNT)
            Else
              .SuggestedStockLocationID = suggestedStockLocation.Data.Rows(0).Field(Of Integer?)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONID)
              .SuggestedStockLocationNameTextBox.Value = suggestedStockLocation.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONNAME)
              .SuggestedParentStockLocationFullNameTextBox.Value = suggestedStockLocation.Data.Rows(0).Field(Of String)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.PARENTSTOCKLOCATIONFULLNAME)
              .LayerCountTextBox.Value = suggestedStockLocation.Data.Rows(0).Field(Of Integer?)(DAL.Silos.StockLocation_SuggestedStockCageByAssetID.Fields.LAYERCOUNT)
            End If

          Else
            ' With no suggestion, the typed parent reference is cleared as well, along with the
            ' suggested values.
            .SuggestedStockLocationID = Nothing
            .SuggestedStockLocationNameTextBox.Value = Nothing
            .SuggestedParentStockLocationFullNameTextBox.Value = Nothing
            .NewParentStockLocationNameTextBox.Value = Nothing

            ' The condition holds only for a gas regulator, True and not null, on the stock cage
            ' path. In that case the layer count defaults to 1; in every other case it is cleared.
            If (.IsGasRegulator Is Nothing OrElse .IsGasRegulator) AndAlso Not .IsAssetDispatchOrderAvailableToProcess AndAlso .IsGasRegulator IsNot Nothing Then
              .LayerCountTextBox.Value = 1
            Else
              .LayerCountTextBox.Value = Nothing
            End If

          End If

          ' State is refreshed whether or not a suggestion was found, so the add button and input
          ' boxes match the new values.
          _cfg.BusinessLogic.RefreshState()

        End If

        Return New Structures.CustomMethodSuccess

      End With
    End Function

#Region "Helpers"

    ''' <summary>
    ''' Switches button and label wording between dispatch pallet and stock cage based on the
    ''' dispatch flag. The expected-location label follows the separate `IsDispatchLayer` flag.
    ''' </summary>
    Private Sub UpdateCaptions()
      With _cfg.Fields

        If .IsAssetDispatchOrderAvailableToProcess Then
          .Main_AddStockLocationButton.Caption = "Create New Dispatch Pallet"
          .NewParentStockLocationNameTextBox_Label.Caption = "Dispatch Pallet Ref: *"
          .SuggestedParentStockLocationFullNameTextBox_Label.Caption = "Stock Location:"
          .SuggestedStockLocationNameTextBox_Label.Caption = "Suggested Dispatch Pallet Ref:"
        Else
          .Main_AddStockLocationButton.Caption = "Create New Stock Cage"
          .NewParentStockLocationNameTextBox_Label.Caption = "Stock Cage Ref: *"
          .SuggestedParentStockLocationFullNameTextBox_Label.Caption = "Stock Location/Handling Unit:"
          .SuggestedStockLocationNameTextBox_Label.Caption = "Suggested Stock Cage Ref:"
        End If

        If .IsDispatchLayer Then
          .StockLocationFullNameTextBox_Label.Caption = "Expected Dispatch Pallet Ref & Layer:"
        Else
          .StockLocationFullNameTextBox_Label.Caption = "Expected Stock Cage Ref & Layer:"
        End If

      End With
    End Sub

    Private Sub SelectFirstControl()
      ' Starting from the screen itself with wrap on moves focus to the first tab stop inside it.
      _cfg.Screen.SelectNextControl(ctl:=_cfg.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Enter-key handler for the layer box. It saves only when the data binder reports changes, so
    ''' repeated Enter presses do not save unchanged data.
    ''' </summary>
    Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
      With _cfg.Fields
        If _cfg.DataBinder.IsDirty Then
          .MainSaveButton.ButtonControl.PerformClick()
        End If
      End With
    End Sub

#End Region

    ''' <summary>
    ''' On close, the screen's dispatch order totals are recalculated. With no screen dispatch
    ''' order, it returns a cancel result and does no recalculation.
    ''' </summary>
    Friend Function ScreenClosed() As Structures.ICustomMethodResult
      With _cfg.Fields
        If .ScreenDispatchOrderID Is Nothing Then Return New Structures.CustomMethodCancel
        Dim res_DispatchOrder_CalcTotalsForAnAsset As Framework.ProcResult = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(.ScreenDispatchOrderID, False)
        If Not res_DispatchOrder_CalcTotalsForAnAsset.Success Then Return New Structures.CustomMethodError(res_DispatchOrder_CalcTotalsForAnAsset)
      End With

      Return New Structures.CustomMethodSuccess
    End Function

  End Class
End Namespace
