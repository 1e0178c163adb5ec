' Connects the screen's controls to their event handlers. The constructor reads both the controls
' (Fields) and the handler object (BusinessLogic) from one Configuration, then subscribes each
' listed control event to a BusinessLogic method. Controller keeps no state of its own: after
' construction, control flows from a control's event straight into BusinessLogic. Fields and
' BusinessLogic must both be set on the configuration before the constructor runs, because every
' line reads through them. Nothing here removes the handlers, so they stay attached as long as the
' controls raise events.
Namespace Config_ConveyorMode.Details

    ''' <summary>
    ''' Exists only for what its constructor does. No reference to a Controller is needed afterward,
    ''' because the controls' events hold the delegates, not this object.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Each AddressOf binds to the BusinessLogic instance present at this moment, so assigning
        ''' a different BusinessLogic to the configuration later leaves these events calling the old
        ''' one. Constructing a second Controller on the same configuration subscribes every handler
        ''' again, so each event would then run its handler twice.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                ' One handler serves every tab switch on the Tabs control.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged                                                                                                                                     'Tabs
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click                                                                                                                             'Save Buttons
                AddHandler .Fields.ConveyorOutputSaveButton.Click, AddressOf .BusinessLogic.ConveyorOutputSaveButton_Click                                                                                                         'Save Buttons
                AddHandler .Fields.ConveyorLaneOwnerClientSaveButton.Click, AddressOf .BusinessLogic.ConveyorLaneOwnerClientSaveButton_Click                                                                                       'Save Buttons
                ' All three cancel buttons share CancelButton_Click, so any per-panel difference
                ' in cancelling has to come from the sender argument or from BusinessLogic's own
                ' state. The save buttons, by contrast, each have their own handler.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click                                                                                                                             'Cancel Buttons
                AddHandler .Fields.ConveyorOutputCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click                                                                                                                   'Cancel Buttons
                AddHandler .Fields.ConveyorLaneOwnerClientCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click                                                                                                          'Cancel Buttons
                AddHandler .Fields.ViewStocktakeButton.Click, AddressOf .BusinessLogic.VIEWSTOCKTAKEBUTTON_Click                                                                                                                   'View Buttons
                AddHandler .Fields.Main_ViewMovement_CheckedInButton.Click, AddressOf .BusinessLogic.MAIN_VIEWMOVEMENT_CHECKEDINBUTTON_Click                                                                                       'View Buttons
                AddHandler .Fields.Main_EditStocktakeAssetButton.Click, AddressOf .BusinessLogic.MAIN_EDITSTOCKTAKEASSETBUTTON_Click                                                                                               'Edit Buttons
                AddHandler .Fields.Main_EditDispatchOrder_ProcessingButton.Click, AddressOf .BusinessLogic.MAIN_EDITDISPATCHORDER_PROCESSINGBUTTON_Click                                                                           'Edit Buttons
                AddHandler .Fields.Main_EditStocktakeAsset_PostCheckInButton.Click, AddressOf .BusinessLogic.MAIN_EDITSTOCKTAKEASSET_POSTCHECKINBUTTON_Click                                                                       'Edit Buttons
                AddHandler .Fields.Main_EditStocktakeAsset_DispatchPalletReSortButton.Click, AddressOf .BusinessLogic.MAIN_EDITSTOCKTAKEASSET_DISPATCHPALLETRESORTBUTTON_Click                                                     'Edit Buttons
                AddHandler .Fields.ConveyorOutput_ConveyorOutput_RefreshButton.Click, AddressOf .BusinessLogic.ConveyorOutput_ConveyorOutput_RefreshButton_Click                                                                   'ConveyorOutput
                ' The lane grid is hooked for button clicks and row double-clicks only. Unlike the
                ' other two grids, it gets no GridChanged or Leave subscription here, so edits in
                ' it are not reported through this wiring.
                AddHandler .Fields.ConveyorLaneGrid.ButtonClick, AddressOf .BusinessLogic.ConveyorLaneGrid_ButtonClick                                                                                                             'Conveyor Lane Grid
                AddHandler .Fields.ConveyorLaneGrid.RowDoubleClick, AddressOf .BusinessLogic.ConveyorLaneGrid_RowDoubleClick                                                                                                       'Conveyor Lane Grid
                ' The output grid and the owner-client grid both pair GridChanged with Leave. One
                ' handler hears each change, and the other runs when focus moves off the grid.
                AddHandler .Fields.ConveyorOutputGrid.GridChanged, AddressOf .BusinessLogic.ConveyorOutputGrid_GridChanged                                                                                                         'Conveyor Output Grid
                AddHandler .Fields.ConveyorOutputGrid.Leave, AddressOf .BusinessLogic.ConveyorOutputGrid_Leave                                                                                                                     'Conveyor Output Grid
                AddHandler .Fields.ConveyorOutputGrid.RowClick, AddressOf .BusinessLogic.ConveyorOutputGrid_RowClick                                                                                                               'Conveyor Output Grid
                AddHandler .Fields.ConveyorLaneOwnerClientGrid.ButtonClick, AddressOf .BusinessLogic.ConveyorLaneOwnerClientGrid_ButtonClick                                                                                       'Conveyor Lane Owner Client Grid
                AddHandler .Fields.ConveyorLaneOwnerClientGrid.GridChanged, AddressOf .BusinessLogic.ConveyorLaneOwnerClientGrid_GridChanged                                                                                       'Conveyor Lane Owner Client Grid
                AddHandler .Fields.ConveyorLaneOwnerClientGrid.Leave, AddressOf .BusinessLogic.ConveyorLaneOwnerClientGrid_Leave                                                                                                   'Conveyor Lane Owner Client Grid
                ' Only the owner-client grid gets CellEditorInitialised, the hook that runs as a
                ' cell's editor is set up for that grid.
                AddHandler .Fields.ConveyorLaneOwnerClientGrid.CellEditorInitialised, AddressOf .BusinessLogic.ConveyorLaneOwnerClientGrid_CellEditorInitialised                                                                   'Conveyor Lane Owner Client Grid
                AddHandler .Fields.ConveyorLaneOwnerClientGrid.RowClick, AddressOf .BusinessLogic.ConveyorLaneOwnerClientGrid_RowClick                                                                                             'Conveyor Lane Owner Client Grid
                ' The two filter combo boxes on the ConveyorOutput panel each get their own
                ' SelectedValueChanged handler. These are separate from the handler for that
                ' panel's refresh button.
                AddHandler .Fields.ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConveyorOutput_ConveyorModeIDFilterComboBox_SelectedValueChanged                                       'Filter ComboBox
                AddHandler .Fields.ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConveyorOutput_StockCageStockLocationIDFilterComboBox_SelectedValueChanged             'Filter ComboBox
                AddHandler .Fields.ConveyorModeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConveyorModeIDComboBox_SelectedValueChanged                                                                               'ComboBox
                ' This text box is the only control here watched through TextChanged rather than a
                ' selection or click event, so its handler runs on each change to the text.
                AddHandler .Fields.DeliveryPalletStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryPalletStockLocationNameTextBox_TextChanged                                                                 'Config
                AddHandler .Fields.PostCheckInStocktakeStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PostCheckInStocktakeStockLocationIDComboBox_SelectedValueChanged                                       'ComboBox
                AddHandler .Fields.DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchPalletReSortStocktakeStockLocationIDComboBox_SelectedValueChanged               'ComboBox
                AddHandler .Fields.DispatchPickStockCageStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchPickStockCageStockLocationIDComboBox_SelectedValueChanged                                   'ComboBox
                AddHandler .Fields.StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeReSortStocktakeStockLocationIDComboBox_SelectedValueChanged                           'ComboBox
                ' This is the last subscription. A control added to the screen needs a matching
                ' AddHandler line in this block, or its events reach no handler.
                AddHandler .Fields.DispatchPickDispatchOrderIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchPickDispatchOrderIDComboBox_SelectedValueChanged                                                       'ComboBox (Multiple)
            End With
        End Sub

    End Class

End Namespace
