'GALROREN.Main.Screens.DispatchOrder.Details.Controller.vb

Namespace DispatchOrder.Details

    ''' <summary>
    ''' Immutable snapshot of 24 Boolean flags that describe the condition of a dispatch order.
    ''' Because it is a Structure, assigning it copies every flag. Because every property is
    ''' read-only, a copy keeps exactly the values given to the constructor, and no code can change
    ''' them later.
    ''' </summary>
    Public Structure State
        ''' <summary>
        ''' Add and Edit are stored independently. Nothing here stops both being True or both False,
        ''' so the code that builds the State decides which combinations are valid.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
        ''' <summary>
        ''' Count conditions are stored as ready-made Booleans, not as the counts themselves. A
        ''' reader gets only the yes/no answer, and the State has nothing to recompute if the
        ''' underlying count changes.
        ''' </summary>
        Public ReadOnly Property DispatchedAssetCount_GreaterThanZero As Boolean
        Public ReadOnly Property Edit As Boolean
        ''' <summary>
        ''' HasDispatchOrderImport and HasNoDispatchOrderImport are separate parameters, and neither
        ''' is derived from the other. The constructor accepts any pair, including both True, so a
        ''' caller that sets one must set its opposite to match.
        ''' </summary>
        Public ReadOnly Property HasDispatchOrderImport As Boolean
        Public ReadOnly Property HasNoActiveDispatchPallet As Boolean
        Public ReadOnly Property HasNoConsignmentClientID As Boolean
        Public ReadOnly Property HasNoDispatchOrderImport As Boolean
        Public ReadOnly Property HasNoDispatchOrderStockLocation_StockCageGridData As Boolean
        Public ReadOnly Property HasNoMovement As Boolean
        Public ReadOnly Property HasNoSalesOrderLineGridData As Boolean
        Public ReadOnly Property HasNoStockLocation_DispatchPalletGridData As Boolean
        ''' <summary>
        ''' HasNoUndoDispatchApprovalImport and HasUndoDispatchApprovalImport form a second
        ''' complementary pair that is kept by hand in the same way. Nothing in this structure
        ''' checks that the two differ.
        ''' </summary>
        Public ReadOnly Property HasNoUndoDispatchApprovalImport As Boolean
        Public ReadOnly Property HasUndoDispatchApprovalImport As Boolean
        Public ReadOnly Property IsCancelled As Boolean
        Public ReadOnly Property IsComplete As Boolean
        Public ReadOnly Property IsNotAvailableToProcess As Boolean
        Public ReadOnly Property IsNotRepatriation As Boolean
        ''' <summary>
        ''' IsNotSpecifiedSerialNo and IsSpecifiedSerialNo form another independent pair. For
        ''' example, passing False for both is accepted and stored as given.
        ''' </summary>
        Public ReadOnly Property IsNotSpecifiedSerialNo As Boolean
        ''' <summary>
        ''' This combined flag is stored exactly as passed. It is not computed here from
        ''' IsNotSpecifiedSerialNo and a max asset count, so it can disagree with
        ''' IsNotSpecifiedSerialNo if the caller supplies inconsistent values.
        ''' </summary>
        Public ReadOnly Property IsNotSpecifiedSerialNoAndZeroMaxAssetCount As Boolean
        Public ReadOnly Property IsSingle As Boolean
        Public ReadOnly Property IsSpecifiedSerialNo As Boolean
        ''' <summary>
        ''' TotalAssetCount_GreaterThanZero and ZeroTotalAssetCount both describe one count from
        ''' opposite sides. They are stored separately, so their agreement depends entirely on the
        ''' caller.
        ''' </summary>
        Public ReadOnly Property TotalAssetCount_GreaterThanZero As Boolean
        ''' <summary>
        ''' Like ZeroTotalAssetCount, this flag is a plain Boolean set by the caller. No count is
        ''' held in the structure.
        ''' </summary>
        Public ReadOnly Property ZeroStockLocation_DispatchPalletCount As Boolean
        Public ReadOnly Property ZeroTotalAssetCount As Boolean

        ''' <summary>
        ''' All 24 parameters are Boolean and are bound by position. Swapping two arguments at a
        ''' call site still compiles and silently stores the wrong flags; named arguments such as
        ''' Add:=True guard against that. A Structure also has an implicit parameterless
        ''' constructor, so New State() yields a value with every flag False.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean,
                       ByVal DispatchedAssetCount_GreaterThanZero As Boolean,
                       ByVal Edit As Boolean,
                       ByVal HasDispatchOrderImport As Boolean,
                       ByVal HasNoActiveDispatchPallet As Boolean,
                       ByVal HasNoConsignmentClientID As Boolean,
                       ByVal HasNoDispatchOrderImport As Boolean,
                       ByVal HasNoDispatchOrderStockLocation_StockCageGridData As Boolean,
                       ByVal HasNoMovement As Boolean,
                       ByVal HasNoSalesOrderLineGridData As Boolean,
                       ByVal HasNoStockLocation_DispatchPalletGridData As Boolean,
                       ByVal HasNoUndoDispatchApprovalImport As Boolean,
                       ByVal HasUndoDispatchApprovalImport As Boolean,
                       ByVal IsCancelled As Boolean,
                       ByVal IsComplete As Boolean,
                       ByVal IsNotAvailableToProcess As Boolean,
                       ByVal IsNotRepatriation As Boolean,
                       ByVal IsNotSpecifiedSerialNo As Boolean,
                       ByVal IsNotSpecifiedSerialNoAndZeroMaxAssetCount As Boolean,
                       ByVal IsSingle As Boolean,
                       ByVal IsSpecifiedSerialNo As Boolean,
                       ByVal TotalAssetCount_GreaterThanZero As Boolean,
                       ByVal ZeroStockLocation_DispatchPalletCount As Boolean,
                       ByVal ZeroTotalAssetCount As Boolean)

            ' Read-only auto-properties can only be written through their implicit
            ' underscore-prefixed backing fields, and only inside the constructor. Once this Sub
            ' returns, the values are fixed for this copy.
            Me._Add = Add
            Me._DispatchedAssetCount_GreaterThanZero = DispatchedAssetCount_GreaterThanZero
            Me._Edit = Edit
            Me._HasDispatchOrderImport = HasDispatchOrderImport
            Me._HasNoActiveDispatchPallet = HasNoActiveDispatchPallet
            Me._HasNoConsignmentClientID = HasNoConsignmentClientID
            Me._HasNoDispatchOrderImport = HasNoDispatchOrderImport
            Me._HasNoDispatchOrderStockLocation_StockCageGridData = HasNoDispatchOrderStockLocation_StockCageGridData
            Me._HasNoMovement = HasNoMovement
            Me._HasNoSalesOrderLineGridData = HasNoSalesOrderLineGridData
            Me._HasNoStockLocation_DispatchPalletGridData = HasNoStockLocation_DispatchPalletGridData
            Me._HasNoUndoDispatchApprovalImport = HasNoUndoDispatchApprovalImport
            Me._HasUndoDispatchApprovalImport = HasUndoDispatchApprovalImport
            Me._IsCancelled = IsCancelled
            Me._IsComplete = IsComplete
            Me._IsNotAvailableToProcess = IsNotAvailableToProcess
            Me._IsNotRepatriation = IsNotRepatriation
            Me._IsNotSpecifiedSerialNo = IsNotSpecifiedSerialNo
            Me._IsNotSpecifiedSerialNoAndZeroMaxAssetCount = IsNotSpecifiedSerialNoAndZeroMaxAssetCount
            Me._IsSingle = IsSingle
            Me._IsSpecifiedSerialNo = IsSpecifiedSerialNo
            Me._TotalAssetCount_GreaterThanZero = TotalAssetCount_GreaterThanZero
            Me._ZeroStockLocation_DispatchPalletCount = ZeroStockLocation_DispatchPalletCount
            ' The assignments run in the same alphabetical order as the parameters and properties.
            ' Keeping the three lists aligned makes it easier to spot a missed or mismatched flag
            ' when one is added or removed.
            Me._ZeroTotalAssetCount = ZeroTotalAssetCount

        End Sub

    End Structure

    ''' <summary>
    ''' Connects each control of the dispatch order details screen to a handler. It keeps no field
    ''' and no reference to the configuration, so once construction finishes the wiring lives only
    ''' in the controls' event lists.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Every event source comes from config.Fields and every handler from config.BusinessLogic,
        ''' so both must be set before this runs; a Nothing in either raises NullReferenceException
        ''' on the first AddHandler. Each delegate binds to the BusinessLogic instance present at
        ''' this moment, so replacing it later does not redirect events. AddHandler does not skip
        ''' duplicates, so constructing twice with the same config makes every event run its handler
        ''' twice.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' The With block evaluates config once, and each leading dot below refers to that same
            ' object.
            With config

                ' Tabs
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Button Clicks
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' The file tab has its own save handler, separate from MainSaveButton_Click. A
                ' save on one view therefore goes down a different path from a save on the other.
                AddHandler .Fields.DispatchOrderFileSaveButton.Click, AddressOf .BusinessLogic.DispatchOrderFileSaveButton_Click
                ' Both cancel buttons route to the same CancelButton_Click. Any difference in how
                ' the two cancels behave has to come from the sender argument that the handler
                ' receives.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.DispatchOrderFileCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.DispatchOrder_CompleteButton.Click, AddressOf .BusinessLogic.DispatchOrder_CompleteButton_Click
                AddHandler .Fields.DispatchOrder_CancelButton.Click, AddressOf .BusinessLogic.DispatchOrder_CancelButton_Click
                ' Visual Basic identifiers are case-insensitive, so the all-capitals handler names
                ' resolve exactly as any other casing would. Changing only their casing has no
                ' effect on binding.
                AddHandler .Fields.AddFileRefButton.Click, AddressOf .BusinessLogic.ADDFILEREFBUTTON_Click
                AddHandler .Fields.EditSalesOrderLine_DispatchApprovalButton.Click, AddressOf .BusinessLogic.EDITSALESORDERLINE_DISPATCHAPPROVALBUTTON_Click
                AddHandler .Fields.EditSalesOrderLine_UndoDispatchApprovalButton.Click, AddressOf .BusinessLogic.EDITSALESORDERLINE_UNDODISPATCHAPPROVALBUTTON_Click
                ' Several action buttons are wired only here. Whether a button may be pressed is
                ' not decided in this constructor, so each button raises its Click event whenever
                ' it is enabled and clicked.
                AddHandler .Fields.EditDispatchOrder_ProcessingButton.Click, AddressOf .BusinessLogic.EDITDISPATCHORDER_PROCESSINGBUTTON_Click
                AddHandler .Fields.ExportDispatchOrderReportButton.Click, AddressOf .BusinessLogic.ExportDispatchOrderReportButton_Click
                AddHandler .Fields.Main_EditDispatchOrder_AvailableToProcessButton.Click, AddressOf .BusinessLogic.Main_EditDispatchOrder_AvailableToProcessButton_Click
                AddHandler .Fields.Main_ViewMovementButton.Click, AddressOf .BusinessLogic.MAIN_VIEWMOVEMENTBUTTON_Click
                AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
                AddHandler .Fields.Main_AddDispatchOrderAssetTypeButton.Click, AddressOf .BusinessLogic.MAIN_ADDDISPATCHORDERASSETTYPEBUTTON_Click
                ' Sales order line export and Excel import actions each have their own handler.
                ' Attaching them in this order has no effect on behavior, because each line
                ' targets a different event.
                AddHandler .Fields.SalesOrderLine_ExportDispatchOrder_AssetButton.Click, AddressOf .BusinessLogic.SalesOrderLine_ExportDispatchOrder_AssetButton_Click
                AddHandler .Fields.SalesOrderLine_EditExcelImport_DispatchOrderButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_EDITEXCELIMPORT_DISPATCHORDERBUTTON_Click
                AddHandler .Fields.SalesOrderLine_EditDispatchOrderImportButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_EDITDISPATCHORDERIMPORTBUTTON_Click
                AddHandler .Fields.SalesOrderLine_EditExcelImport_UndoDispatchApprovalButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_EDITEXCELIMPORT_UNDODISPATCHAPPROVALBUTTON_Click
                AddHandler .Fields.SalesOrderLine_EditUndoDispatchApprovalImportButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_EDITUNDODISPATCHAPPROVALIMPORTBUTTON_Click
                ' The stock cage report export handler is bound by its full name. Renaming either
                ' the control or the handler requires updating this line, or the build fails.
                AddHandler .Fields.DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton.Click, AddressOf .BusinessLogic.DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton_Click
                ' The dispatch pallet tab contributes three buttons: add, print all labels and
                ' export to Excel. Each is wired to a distinct handler.
                AddHandler .Fields.StockLocation_DispatchPallet_AddStockLocation_DispatchPalletButton.Click, AddressOf .BusinessLogic.STOCKLOCATION_DISPATCHPALLET_ADDSTOCKLOCATION_DISPATCHPALLETBUTTON_Click
                AddHandler .Fields.StockLocation_DispatchPallet_PrintAllLabelsButton.Click, AddressOf .BusinessLogic.StockLocation_DispatchPallet_PrintAllLabelsButton_Click
                AddHandler .Fields.StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton.Click, AddressOf .BusinessLogic.StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton_Click

                ' Grids
                AddHandler .Fields.DispatchOrderAssetTypeGrid.ButtonClick, AddressOf .BusinessLogic.DispatchOrderAssetTypeGrid_ButtonClick
                ' Each grid raises two separate events here, ButtonClick and RowDoubleClick. A
                ' cell button press and a row double-click on the same grid therefore reach
                ' different handlers.
                AddHandler .Fields.DispatchOrderAssetTypeGrid.RowDoubleClick, AddressOf .BusinessLogic.DispatchOrderAssetTypeGrid_RowDoubleClick
                AddHandler .Fields.SalesOrderLineGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderLineGrid_ButtonClick
                AddHandler .Fields.SalesOrderLineGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderLineGrid_RowDoubleClick
                AddHandler .Fields.DispatchOrderStockLocation_StockCageGrid.ButtonClick, AddressOf .BusinessLogic.DispatchOrderStockLocation_StockCageGrid_ButtonClick
                AddHandler .Fields.DispatchOrderStockLocation_StockCageGrid.RowDoubleClick, AddressOf .BusinessLogic.DispatchOrderStockLocation_StockCageGrid_RowDoubleClick
                AddHandler .Fields.StockLocation_DispatchPalletGrid.ButtonClick, AddressOf .BusinessLogic.StockLocation_DispatchPalletGrid_ButtonClick
                AddHandler .Fields.StockLocation_DispatchPalletGrid.RowDoubleClick, AddressOf .BusinessLogic.StockLocation_DispatchPalletGrid_RowDoubleClick
                ' DispatchLoadOrderGrid follows the same ButtonClick and RowDoubleClick pattern as
                ' the grids above it.
                AddHandler .Fields.DispatchLoadOrderGrid.ButtonClick, AddressOf .BusinessLogic.DispatchLoadOrderGrid_ButtonClick
                AddHandler .Fields.DispatchLoadOrderGrid.RowDoubleClick, AddressOf .BusinessLogic.DispatchLoadOrderGrid_RowDoubleClick
                AddHandler .Fields.DispatchOrderFileGrid.ButtonClick, AddressOf .BusinessLogic.DispatchOrderFileGrid_ButtonClick
                ' The file grid is the only grid that also reports GridChanged, Leave and
                ' RowClick. Among the grids, only it gets handlers for content changes, focus
                ' leaving and a single row click.
                AddHandler .Fields.DispatchOrderFileGrid.GridChanged, AddressOf .BusinessLogic.DispatchOrderFileGrid_GridChanged
                AddHandler .Fields.DispatchOrderFileGrid.Leave, AddressOf .BusinessLogic.DispatchOrderFileGrid_Leave
                AddHandler .Fields.DispatchOrderFileGrid.RowClick, AddressOf .BusinessLogic.DispatchOrderFileGrid_RowClick
                AddHandler .Fields.DispatchOrderFileGrid.RowDoubleClick, AddressOf .BusinessLogic.DispatchOrderFileGrid_RowDoubleClick

                ' Filters
                AddHandler .Fields.SalesOrderLine_DispatchApprovedStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderLine_DispatchApprovedStatusIDFilterComboBox_SelectedValueChanged
                ' Each sales order line filter combo box has its own SelectedValueChanged handler.
                ' Changing one filter calls only that filter's handler.
                AddHandler .Fields.SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderLine_AssetTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SalesOrderLine_AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderLine_AssetModelIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox_SelectedValueChanged
                ' This filter is a check box, so it uses ToggleStateChanged rather than
                ' SelectedValueChanged like the combo box filters around it.
                AddHandler .Fields.DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocation_DispatchPallet_LocationIDFilterComboBox_SelectedValueChanged
                ' The dispatch pallet tab has two filters, one by location and one by dispatch
                ' load, each with its own handler.
                AddHandler .Fields.StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox_SelectedValueChanged

                ' Text Boxes
                AddHandler .Fields.ClientPORefTextBox.TextChanged, AddressOf .BusinessLogic.ClientPORefTextBox_TextChanged

                ' Combo Boxes
                AddHandler .Fields.ConsignmentClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDComboBox_SelectedValueChanged
                ' Priority, type and dispatch-to-client selections each report changes through
                ' SelectedValueChanged to their own handlers.
                AddHandler .Fields.DispatchOrderPriorityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchOrderPriorityIDComboBox_SelectedValueChanged
                AddHandler .Fields.DispatchOrderTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchOrderTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.DispatchToClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchToClientIDComboBox_SelectedValueChanged

                ' Check Boxes
                AddHandler .Fields.IsRepatriationCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRepatriationCheckBox_ToggleStateChanged
                ' Both detail check boxes, IsRepatriation and IsSpecifiedSerialNo, use
                ' ToggleStateChanged.
                AddHandler .Fields.IsSpecifiedSerialNoCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSpecifiedSerialNoCheckBox_ToggleStateChanged

                ' Text Boxes
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged

                ' Combo Boxes
                AddHandler .Fields.OwnerClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDComboBox_SelectedValueChanged
                ' The dispatch-to address combo box is wired separately from
                ' DispatchToClientIDComboBox. A change of client and a change of address arrive as
                ' two distinct events, each with its own handler.
                AddHandler .Fields.DispatchToAddressIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchToAddressIDComboBox_SelectedValueChanged

                ' File List Box
                AddHandler .Fields.FileListBox.DragDrop, AddressOf .BusinessLogic.FileListBox_DragDrop

            End With

        End Sub

    End Class

End Namespace
