' Binds one conveyor-mode configuration record and three related grids to the controls held in the
' configuration's Fields, and writes edits back through the data layer. RefreshControls clears the
' fields on first load and loads the stored row through LoadScreenData. It then copies stored
' values when a ConfigID exists, or derives them from the selected conveyor mode and stock
' locations when it does not. The grid refresh methods load rows, add five state columns and merge
' back rows that an earlier failed grid save left in the grid's ErrorData. Refresh failures mark
' the shared Configuration to abort and close, and grids are shown only once ConfigID is set,
' which Main_Save does after saving a new record.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Screen
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

Namespace Config_ConveyorMode.Details
    ''' <summary>
    ''' Holds no record data of its own apart from IsDirty; every value it reads or writes lives on
    ''' the Configuration's Fields, on SCREENDATA, or on the per-grid _DATA and tab filter holders,
    ''' so those are shared with whatever else uses the same configuration.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' The screen configuration that supplies Fields (controls and bound values),
        ''' SpawnParameters, CustomMethods and the abort-and-close state; assigned once in the
        ''' constructor and read by every method here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared by the constructor, at the end of a successful RefreshControls and after a
        ''' successful Main_Save; nothing in this class sets it to True, so edits must be flagged by
        ''' the caller.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Only stores the configuration and resets the dirty flag; no data is loaded until
        ''' RefreshControls runs.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration
            IsDirty = False

        End Sub


        ''' <summary>
        ''' Fills SCREENDATA.CacheItem with the stored configuration row when ConfigID is set, and
        ''' sets it to Nothing otherwise, so later reads can't pick up a row left from another
        ''' record. It is called only from RefreshControls, after ConfigID has been taken from the
        ''' spawn parameters on first load. It throws instead of returning a status, so a failed
        ''' load leaves RefreshControls through its Finally block.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                'LOAD THE MAIN CACHEITEM
                If .ConfigID IsNot Nothing Then
                    ' The fetched result is checked twice before it is cached: first for a failed
                    ' call, then for a result that is not exactly one row.
                    Dim cacheItem = APSV.DataLayer.Config_ConveyorMode.Get(.ConfigID, Nothing)
                    ' A failed data-layer call is reported with the result itself, which leaves
                    ' the exception to the caller.
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    ' The extra True argument marks the case where the call succeeded but did not
                    ' return exactly one row, for example zero rows for a ConfigID that no longer
                    ' exists.
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
                    ' Every later "ConfigID IsNot Nothing" read in RefreshControls uses this
                    ' single row through GetSingleValue.
                    SCREENDATA.CacheItem = cacheItem
                Else
                    ' With no ConfigID there is no row, and RefreshControls guards each cache read
                    ' with a ConfigID check, so this Nothing is never dereferenced there.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub


        ''' <summary>
        ''' Rebuilds every detail control in a fixed order. On the first call it clears all fields
        ''' and takes ConfigID from the spawn parameters, then loads the stored row and fills each
        ''' combo list before applying its selection. Each value is copied from the stored row for
        ''' an existing record, or derived from the current combo selections for a new one, so a
        ''' derivation must run after the selection it depends on. Events are suppressed throughout.
        ''' A ScreenDataException is not caught here and passes to the caller after the Finally
        ''' block re-enables events.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                'DATA CONTROLS

                'DISPLAY CONTROLS

                'DETAIL CONTROLS
                WFSV.IsSuppressEvents = True
                ' The Finally block guarantees that the suppress-events flag is turned off again,
                ' even when a data-layer failure throws part-way through the refresh.
                Try

                'CLEAN INITIAL
                If Not _cfg.IsInitialised Then

                    'MAIN KEYS
                    .ConfigID = Nothing

                    'MAIN FIELDS
                    .DispatchPickStockCageStockLocationName = Nothing
                    ' The clearing runs only while the configuration is not yet initialised, so a
                    ' later refresh keeps the values the user has already entered for a new
                    ' record.
                    .IsTHN = False
                    .StocktakeReSortStockCageStockLocationName = Nothing

                    ' Combo and text box controls are reset through SelectedValue and Value, while
                    ' the plain bound fields are reset directly; all of this happens while events
                    ' are suppressed.
                    .ConveyorModeIDComboBox.SelectedValue = Nothing
                    .DeliveryPalletStockLocationNameTextBox.Value = Nothing
                    .PostCheckInStocktakeStockLocationIDComboBox.SelectedValue = Nothing
                    .IsCheckIn = False
                    .IsDispatchPalletReSort = False
                    .IsDispatchPick = False
                    .IsPostCheckInReSort = False
                    .IsStocktakeResort = False

                    .PostCheckInReSortStocktakeID = Nothing
                    .PostCheckInStockCageStockLocationName = Nothing
                    .DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue = Nothing
                    .DispatchPickStockCageStockLocationIDComboBox.SelectedValue = Nothing
                    .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue = Nothing

                    .DispatchPalletReSortDispatchPalletName = Nothing
                    .DispatchPalletReSortStocktakeID = Nothing
                    .StocktakeReSortStocktakeID = Nothing

                    .DispatchPickDispatchOrderIDComboBox.SelectedValue = Nothing
                    .PostCheckInReSortStocktakeRefTextBox.Value = Nothing
                    .DispatchPalletReSortStocktakeRefTextBox.Value = Nothing
                    .StocktakeReSortStocktakeRefTextBox.Value = Nothing

                    'LOAD SPAWN PARAMETERS
                    .ConfigID = _cfg.SpawnParameters.ConfigID

                End If

                'LOAD SCREEN DATA
                LoadScreenData()
                ' Stops before any combo is filled when the configuration is already marked to
                ' abort; events are re-enabled here because the early Exit Sub would otherwise
                ' rely on the Finally block alone.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                'UPDATE MAIN COMBO BOX DATA CONTROLS

                'UPDATE MAIN COMBO BOX DISPLAY CONTROLS

                'UPDATE MAIN COMBO BOX DETAIL CONTROLS

                'UPDATE MAIN 1-1 DATA CONTROLS
                If .ConfigID IsNot Nothing Then .DispatchPickStockCageStockLocationName = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.String)(Silos.Config_ConveyorMode.Fields.DISPATCHPICKSTOCKCAGESTOCKLOCATIONNAME)
                ' For an existing record these plain fields are copied from the stored row; for a
                ' new record they keep whatever the clearing step or an earlier refresh left in
                ' them.
                If .ConfigID IsNot Nothing Then .IsTHN = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Boolean)(Silos.Config_ConveyorMode.Fields.ISTHN)
                If .ConfigID IsNot Nothing Then .StocktakeReSortStockCageStockLocationName = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.String)(Silos.Config_ConveyorMode.Fields.STOCKTAKERESORTSTOCKCAGESTOCKLOCATIONNAME)

                'UPDATE MAIN 1-1 DISPLAY CONTROLS
                SCREENDATA.ConveyorModeIDComboBox_CACHEITEM = APSV.DataLayer.ConveyorMode.Get(Nothing, False, Nothing)
                ' The conveyor mode list is reloaded on every refresh, for new and existing
                ' records alike, and a failed load throws before the combo is touched.
                If Not SCREENDATA.ConveyorModeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ConveyorModeIDComboBox_CACHEITEM)
                ' The combo is initialised with mode ID as the value and mode name as the display
                ' text before the stored selection is applied below, so the ID is matched against
                ' the freshly loaded items.
                .ConveyorModeIDComboBox.Initialize(SCREENDATA.ConveyorModeIDComboBox_CACHEITEM.Data, Silos.ConveyorMode.Fields.CONVEYORMODEID, Silos.ConveyorMode.Fields.MODENAME)
                If .ConfigID IsNot Nothing Then .ConveyorModeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Int32?)(Silos.Config_ConveyorMode.Fields.CONVEYORMODEID)
                If .ConfigID IsNot Nothing Then .DeliveryPalletStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.String)(Silos.Config_ConveyorMode.Fields.DELIVERYPALLETSTOCKLOCATIONNAME)
                ' Loads the stock location list for the post-check-in combo; like the mode list it
                ' is loaded whether or not a record exists.
                SCREENDATA.PostCheckInStocktakeStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.StocktakeStockLocation_SimpleList.Get(Nothing, Nothing, True, True, True)
                If Not SCREENDATA.PostCheckInStocktakeStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PostCheckInStocktakeStockLocationIDComboBox_CACHEITEM)
                ' Value member is the stocktake stock location ID and display member is the stock
                ' location name; the stored selection for an existing record is applied on the
                ' next line.
                .PostCheckInStocktakeStockLocationIDComboBox.Initialize(SCREENDATA.PostCheckInStocktakeStockLocationIDComboBox_CACHEITEM.Data, Silos.StocktakeStockLocation_SimpleList.Fields.STOCKTAKESTOCKLOCATIONID, Silos.StocktakeStockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
                If .ConfigID IsNot Nothing Then .PostCheckInStocktakeStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Int32?)(Silos.Config_ConveyorMode.Fields.POSTCHECKINSTOCKTAKESTOCKLOCATIONID)
                ' For an existing record the check-in flag comes from the stored row; for a new
                ' record the line after this comment derives it from the selected mode instead.
                If .ConfigID IsNot Nothing Then .IsCheckIn = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Boolean)(Silos.Config_ConveyorMode.Fields.ISCHECKIN)

                'SET ON SELECTED-VALUE-CHANGED TO UPDATE ALL LABELS HERE
                If .ConfigID Is Nothing AndAlso .ConveyorModeIDComboBox.SelectedValue IsNot Nothing Then .IsCheckIn = APSV.DataLayer.ConveyorMode.Get(.ConveyorModeIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Global.System.Boolean)(Silos.ConveyorMode.Fields.ISCHECKIN)
                ' A set flag gives the label a trailing asterisk. For example, a new record whose
                ' selected mode has IsCheckIn True yields "Check In Delivery Pallet: *", while
                ' False gives the same caption without the asterisk. With no mode selected on a
                ' new record, the flag keeps its current value, which is False straight after the
                ' clearing step.
                If .IsCheckIn = True Then
                    .DeliveryPalletStockLocationNameTextBox_Label.Caption = "Check In Delivery Pallet: *"
                Else
                    .DeliveryPalletStockLocationNameTextBox_Label.Caption = "Check In Delivery Pallet: "
                End If
                ' Same pattern as the check-in flag: the stored value for an existing record,
                ' otherwise the selected mode's own value, then the label caption follows the
                ' flag.
                If .ConfigID IsNot Nothing Then .IsDispatchPalletReSort = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Boolean)(Silos.Config_ConveyorMode.Fields.ISDISPATCHPALLETRESORT)
                ' Each derived flag issues its own ConveyorMode.Get call for the selected mode ID
                ' rather than reusing the list already loaded for the combo.
                If .ConfigID Is Nothing AndAlso .ConveyorModeIDComboBox.SelectedValue IsNot Nothing Then .IsDispatchPalletReSort = APSV.DataLayer.ConveyorMode.Get(.ConveyorModeIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Global.System.Boolean)(Silos.ConveyorMode.Fields.ISDISPATCHPALLETRESORT)
                If .IsDispatchPalletReSort = True Then
                    .DispatchPalletReSortStocktakeStockLocationIDComboBox_Label.Caption = "Re-Sort Dispatch Pallet: *"
                Else
                    .DispatchPalletReSortStocktakeStockLocationIDComboBox_Label.Caption = "Re-Sort Dispatch Pallet: "
                End If
                ' The dispatch-pick flag is derived the same way but drives two captions, the
                ' stock cage label and the dispatch order label.
                If .ConfigID IsNot Nothing Then .IsDispatchPick = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Boolean)(Silos.Config_ConveyorMode.Fields.ISDISPATCHPICK)
                If .ConfigID Is Nothing AndAlso .ConveyorModeIDComboBox.SelectedValue IsNot Nothing Then .IsDispatchPick = APSV.DataLayer.ConveyorMode.Get(.ConveyorModeIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Global.System.Boolean)(Silos.ConveyorMode.Fields.ISDISPATCHPICK)
                If .IsDispatchPick = True Then
                    .DispatchPickStockCageStockLocationIDComboBox_Label.Caption = "Dispatch Pick Stock Cage: *"
                Else
                    .DispatchPickStockCageStockLocationIDComboBox_Label.Caption = "Dispatch Pick Stock Cage: "
                End If
                ' The dispatch order label shares the dispatch-pick flag, so both captions gain or
                ' lose their asterisk together.
                If .IsDispatchPick = True Then
                    .DispatchPickDispatchOrderIDComboBox_Label.Caption = "Dispatch Order: *"
                Else
                    .DispatchPickDispatchOrderIDComboBox_Label.Caption = "Dispatch Order: "
                End If
                ' The post-check-in re-sort flag follows the same stored-or-derived rule and sets
                ' the post-check-in stock cage caption.
                If .ConfigID IsNot Nothing Then .IsPostCheckInReSort = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Boolean)(Silos.Config_ConveyorMode.Fields.ISPOSTCHECKINRESORT)
                If .ConfigID Is Nothing AndAlso .ConveyorModeIDComboBox.SelectedValue IsNot Nothing Then .IsPostCheckInReSort = APSV.DataLayer.ConveyorMode.Get(.ConveyorModeIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Global.System.Boolean)(Silos.ConveyorMode.Fields.ISPOSTCHECKINRESORT)
                If .IsPostCheckInReSort = True Then
                    .PostCheckInStocktakeStockLocationIDComboBox_Label.Caption = "Post Check In Stock Cage: *"
                Else
                    .PostCheckInStocktakeStockLocationIDComboBox_Label.Caption = "Post Check In Stock Cage: "
                End If
                ' The stocktake re-sort flag follows the same stored-or-derived rule and sets the
                ' stocktake re-sort stock cage caption.
                If .ConfigID IsNot Nothing Then .IsStocktakeResort = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Boolean)(Silos.Config_ConveyorMode.Fields.ISSTOCKTAKERESORT)
                If .ConfigID Is Nothing AndAlso .ConveyorModeIDComboBox.SelectedValue IsNot Nothing Then .IsStocktakeResort = APSV.DataLayer.ConveyorMode.Get(.ConveyorModeIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Global.System.Boolean)(Silos.ConveyorMode.Fields.ISSTOCKTAKERESORT)
                If .IsStocktakeResort = True Then
                    .StocktakeReSortStocktakeStockLocationIDComboBox_Label.Caption = "Stocktake Re-Sort Stock Cage: *"
                Else
                    .StocktakeReSortStocktakeStockLocationIDComboBox_Label.Caption = "Stocktake Re-Sort Stock Cage: "
                End If
                ' For a new record the stocktake ID is looked up from the selected post-check-in
                ' stock location's row, so the post-check-in combo must already hold its
                ' selection; the stocktake reference further down depends on this value.
                If .ConfigID IsNot Nothing Then .PostCheckInReSortStocktakeID = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Int32?)(Silos.Config_ConveyorMode.Fields.POSTCHECKINRESORTSTOCKTAKEID)
                If .ConfigID Is Nothing AndAlso .PostCheckInStocktakeStockLocationIDComboBox.SelectedValue IsNot Nothing Then .PostCheckInReSortStocktakeID = APSV.DataLayer.StocktakeStockLocation.Get(.PostCheckInStocktakeStockLocationIDComboBox.SelectedValue).GetSingleValue(Of Global.System.Int32?)(Silos.StocktakeStockLocation.Fields.STOCKTAKEID)
                ' For a new record the stock cage name is read from the same selected stock
                ' location row, using its stock location name field.
                If .ConfigID IsNot Nothing Then .PostCheckInStockCageStockLocationName = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.String)(Silos.Config_ConveyorMode.Fields.POSTCHECKINSTOCKCAGESTOCKLOCATIONNAME)
                If .ConfigID Is Nothing AndAlso .PostCheckInStocktakeStockLocationIDComboBox.SelectedValue IsNot Nothing Then .PostCheckInStockCageStockLocationName = APSV.DataLayer.StocktakeStockLocation.Get(.PostCheckInStocktakeStockLocationIDComboBox.SelectedValue).GetSingleValue(Of Global.System.String)(Silos.StocktakeStockLocation.Fields.STOCKLOCATIONNAME)
                ' The three stock cage combos below depend on the conveyor mode. With a mode
                ' selected, each combo is enabled and reloaded with that mode's output locations.
                ' With none selected it is only disabled: its list and selection are left as they
                ' were.
                If .ConveyorModeIDComboBox.SelectedValue IsNot Nothing Then
                    ' The dependency permission is set here, but it takes effect only when the
                    ' control's permissions are next applied, which this method does not do.
                    .DispatchPalletReSortStocktakeStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    SCREENDATA.DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.Get(.ConveyorModeIDComboBox.SelectedValue)
                    If Not SCREENDATA.DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM)
                    ' Value member is the stocktake stock location ID and display is the full
                    ' stock cage location name.
                    .DispatchPalletReSortStocktakeStockLocationIDComboBox.Initialize(SCREENDATA.DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM.Data, Silos.ConveyorOutput_StockCageStockLocationName.Fields.STOCKTAKESTOCKLOCATIONID, Silos.ConveyorOutput_StockCageStockLocationName.Fields.FULLSTOCKCAGESTOCKLOCATIONNAME)
                Else
                    .DispatchPalletReSortStocktakeStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If
                ' The stored selection is applied even when the combo was just disabled because no
                ' mode is selected.
                If .ConfigID IsNot Nothing Then .DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Int32?)(Silos.Config_ConveyorMode.Fields.DISPATCHPALLETRESORTSTOCKTAKESTOCKLOCATIONID)
                If .ConveyorModeIDComboBox.SelectedValue IsNot Nothing Then
                    .DispatchPickStockCageStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    SCREENDATA.DispatchPickStockCageStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.Get(.ConveyorModeIDComboBox.SelectedValue)
                    If Not SCREENDATA.DispatchPickStockCageStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DispatchPickStockCageStockLocationIDComboBox_CACHEITEM)
                    ' Unlike the two re-sort combos, this one uses the stock cage location ID as
                    ' its value member, so its SelectedValue feeds the dispatch order lookup below
                    ' as a stock cage ID.
                    .DispatchPickStockCageStockLocationIDComboBox.Initialize(SCREENDATA.DispatchPickStockCageStockLocationIDComboBox_CACHEITEM.Data, Silos.ConveyorOutput_StockCageStockLocationName.Fields.STOCKCAGESTOCKLOCATIONID, Silos.ConveyorOutput_StockCageStockLocationName.Fields.FULLSTOCKCAGESTOCKLOCATIONNAME)
                Else
                    .DispatchPickStockCageStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If
                ' Applies the stored dispatch-pick stock cage selection for an existing record,
                ' after the list for the current mode has been loaded.
                If .ConfigID IsNot Nothing Then .DispatchPickStockCageStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Int32?)(Silos.Config_ConveyorMode.Fields.DISPATCHPICKSTOCKCAGESTOCKLOCATIONID)
                ' Events are suppressed, so for a new record with a stock cage selected, the
                ' screen's change handler is called directly with Nothing as its event arguments.
                ' Any user message it returns is shown in an OK box.
                If .ConfigID Is Nothing AndAlso .DispatchPickStockCageStockLocationIDComboBox.SelectedValue IsNot Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.DispatchPickStockCageStockLocationIDComboBox_SelectedValueChanged(.DispatchPickStockCageStockLocationIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If
                If .ConveyorModeIDComboBox.SelectedValue IsNot Nothing Then
                    .StocktakeReSortStocktakeStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    SCREENDATA.StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.Get(.ConveyorModeIDComboBox.SelectedValue)
                    If Not SCREENDATA.StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM)
                    .StocktakeReSortStocktakeStockLocationIDComboBox.Initialize(SCREENDATA.StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM.Data, Silos.ConveyorOutput_StockCageStockLocationName.Fields.STOCKTAKESTOCKLOCATIONID, Silos.ConveyorOutput_StockCageStockLocationName.Fields.FULLSTOCKCAGESTOCKLOCATIONNAME)
                Else
                    .StocktakeReSortStocktakeStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If
                ' Applies the stored stocktake re-sort selection for an existing record once the
                ' list for the current mode is loaded.
                If .ConfigID IsNot Nothing Then .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Int32?)(Silos.Config_ConveyorMode.Fields.STOCKTAKERESORTSTOCKTAKESTOCKLOCATIONID)
                ' As with the dispatch-pick combo, a new record's existing selection runs the
                ' custom change handler by hand, because suppressed events would not trigger it.
                If .ConfigID Is Nothing AndAlso .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue IsNot Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.StocktakeReSortStocktakeStockLocationIDComboBox_SelectedValueChanged(.StocktakeReSortStocktakeStockLocationIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If

                'UPDATE MAIN 1-1 DETAIL CONTROLS
                If .ConfigID IsNot Nothing Then .DispatchPalletReSortDispatchPalletName = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.String)(Silos.Config_ConveyorMode.Fields.DISPATCHPALLETRESORTDISPATCHPALLETNAME)
                ' For a new record the dispatch pallet name is the stock location name of the
                ' selected dispatch-pallet re-sort location.
                If .ConfigID Is Nothing AndAlso .DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue IsNot Nothing Then .DispatchPalletReSortDispatchPalletName = APSV.DataLayer.StocktakeStockLocation.Get(.DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue).GetSingleValue(Of Global.System.String)(Silos.StocktakeStockLocation.Fields.STOCKLOCATIONNAME)
                If .ConfigID IsNot Nothing Then .DispatchPalletReSortStocktakeID = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Int32?)(Silos.Config_ConveyorMode.Fields.DISPATCHPALLETRESORTSTOCKTAKEID)
                ' For a new record the dispatch-pallet re-sort stocktake ID comes from the same
                ' selected location; the stocktake reference lookup below reads it.
                If .ConfigID Is Nothing AndAlso .DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue IsNot Nothing Then .DispatchPalletReSortStocktakeID = APSV.DataLayer.StocktakeStockLocation.Get(.DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue).GetSingleValue(Of Global.System.Int32?)(Silos.StocktakeStockLocation.Fields.STOCKTAKEID)
                If .ConfigID IsNot Nothing Then .StocktakeReSortStocktakeID = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Int32?)(Silos.Config_ConveyorMode.Fields.STOCKTAKERESORTSTOCKTAKEID)
                ' For a new record the stocktake re-sort stocktake ID comes from the selected
                ' stocktake re-sort location; the stocktake reference lookup below reads it.
                If .ConfigID Is Nothing AndAlso .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue IsNot Nothing Then .StocktakeReSortStocktakeID = APSV.DataLayer.StocktakeStockLocation.Get(.StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue).GetSingleValue(Of Global.System.Int32?)(Silos.StocktakeStockLocation.Fields.STOCKTAKEID)

                'UPDATE MAIN 1-MANY DATA CONTROLS
                If .DispatchPickStockCageStockLocationIDComboBox.SelectedValue IsNot Nothing Then
                    ' The dispatch order combo depends on the dispatch-pick stock cage rather than
                    ' the mode. It is enabled and reloaded when a stock cage is selected, and
                    ' otherwise disabled with its list and selection left as they were.
                    .DispatchPickDispatchOrderIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    SCREENDATA.DispatchPickDispatchOrderIDComboBox_CACHEITEM = APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.Get(.DispatchPickStockCageStockLocationIDComboBox.SelectedValue)
                    If Not SCREENDATA.DispatchPickDispatchOrderIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DispatchPickDispatchOrderIDComboBox_CACHEITEM)
                    ' Value member is the dispatch order ID and display is the dispatch order
                    ' number.
                    .DispatchPickDispatchOrderIDComboBox.Initialize(SCREENDATA.DispatchPickDispatchOrderIDComboBox_CACHEITEM.Data, Silos.ConveyorOutput_ByStockCageStockLocationID.Fields.DISPATCHORDERID, Silos.ConveyorOutput_ByStockCageStockLocationID.Fields.DISPATCHORDERNO)
                Else
                    .DispatchPickDispatchOrderIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If
                ' Applies the stored dispatch order selection for an existing record once the
                ' orders for the selected stock cage are loaded.
                If .ConfigID IsNot Nothing Then .DispatchPickDispatchOrderIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.Int32?)(Silos.Config_ConveyorMode.Fields.DISPATCHPICKDISPATCHORDERID)
                ' Each stocktake reference is read from the stored row for an existing record; for
                ' a new record it is looked up by the stocktake ID derived earlier. For example, a
                ' new record whose post-check-in location resolved to stocktake ID 12 shows
                ' stocktake 12's reference here.
                If .ConfigID IsNot Nothing Then .PostCheckInReSortStocktakeRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.String)(Silos.Config_ConveyorMode.Fields.POSTCHECKINRESORTSTOCKTAKEREF)
                ' The stocktake row is fetched by the ID set a few lines earlier, which is why the
                ' ID derivations must run before these reference lookups.
                If .ConfigID Is Nothing AndAlso .PostCheckInReSortStocktakeID IsNot Nothing Then .PostCheckInReSortStocktakeRefTextBox.Value = APSV.DataLayer.StockTake.Get(.PostCheckInReSortStocktakeID).GetSingleValue(Of Global.System.String)(Silos.StockTake.Fields.STOCKTAKEREF)
                If .ConfigID IsNot Nothing Then .DispatchPalletReSortStocktakeRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.String)(Silos.Config_ConveyorMode.Fields.DISPATCHPALLETRESORTSTOCKTAKEREF)
                If .ConfigID Is Nothing AndAlso .DispatchPalletReSortStocktakeID IsNot Nothing Then .DispatchPalletReSortStocktakeRefTextBox.Value = APSV.DataLayer.StockTake.Get(.DispatchPalletReSortStocktakeID).GetSingleValue(Of Global.System.String)(Silos.StockTake.Fields.STOCKTAKEREF)
                If .ConfigID IsNot Nothing Then .StocktakeReSortStocktakeRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Global.System.String)(Silos.Config_ConveyorMode.Fields.STOCKTAKERESORTSTOCKTAKEREF)
                If .ConfigID Is Nothing AndAlso .StocktakeReSortStocktakeID IsNot Nothing Then .StocktakeReSortStocktakeRefTextBox.Value = APSV.DataLayer.StockTake.Get(.StocktakeReSortStocktakeID).GetSingleValue(Of Global.System.String)(Silos.StockTake.Fields.STOCKTAKEREF)

                ' This reset runs only when every step succeeded; the dirty flag is cleared
                ' because the values now match the stored or derived data rather than user edits.
                WFSV.IsSuppressEvents = False
                Me.IsDirty = False
                Finally
                    ' Covers both the normal path and any exception, so events are never left
                    ' suppressed after this method returns or throws.
                    WFSV.IsSuppressEvents = False
                End Try

            End With

        End Sub


        Public Sub SetControlInitialValues()

        End Sub


        ''' <summary>
        ''' Loads the conveyor lane list into its grid, but only once the record has a ConfigID;
        ''' otherwise the grid is hidden. Any exception is caught and turned into the
        ''' configuration's abort state. The Finally block then reports a critical error whenever
        ''' that state is set, including one set before this call.
        ''' </summary>
        Public Sub Refresh_ConveyorLaneGrid()

            ' Exceptions are handled inside this method, unlike RefreshControls, so callers don't
            ' need their own handler for a grid refresh.
            Try

                With _cfg.Fields

                    ' Without a ConfigID the grid is hidden instead of loaded, so a new record
                    ' shows no lane grid until Main_Save has set the ID.
                    If .ConfigID IsNot Nothing Then
                        ' The lane list is fetched with False as its only argument, and is not
                        ' filtered by ConfigID.
                        ConveyorLaneGrid_DATA.CacheItem = APSV.DataLayer.ConveyorLane_List.Get(False)
                        If Not ConveyorLaneGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ConveyorLaneGrid_DATA.CacheItem)
                        ' The runtime permission makes the grid editable; the design permission is
                        ' set separately after the data is bound.
                        .ConveyorLaneGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable
                        Dim data = ConveyorLaneGrid_DATA.CacheItem.Data
                        ' Five state columns are added to the table from CacheItem.Data. Their
                        ' defaults mark loaded rows as valid, not deleted, unchanged and
                        ' error-free with empty error text, and the save methods later read the
                        ' deleted and changed columns.
                        With data

                            'ADD IN EXTRA COLUMNS
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorLaneGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = True})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorLaneGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorLaneGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorLaneGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorLaneGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(Global.System.String)) With {.DefaultValue = ""})

                            'IF WE HAVE ERROR DATA THEN ADD THIS TO THE TABLE AND DISPLAY
                            If _cfg.Fields.ConveyorLaneGrid.ErrorData IsNot Nothing Then

                                'LOOP THROUGH THE ERROR DATA AND RESTORE
                                Dim failedItems As New Global.System.Collections.Generic.List(Of String)
                                ' Error rows come from an earlier grid save in which a row failed.
                                ' Each one is put back so the user sees the edit that failed
                                ' together with its error flag and text.
                                For Each errorRow As Global.System.Data.DataRow In _cfg.Fields.ConveyorLaneGrid.ErrorData.Rows

                                    'RESTORE ROW BY ITS KEY OR INSERT IT AS A NEW ROW
                                    Dim conveyorLaneID = errorRow.Field(Of Global.System.Int32?)(Fields.ConveyorLaneGrid_Columns.ConveyorLaneID.ColumnName)
                                    ' A row with a key replaces the matching freshly loaded row,
                                    ' or is reported when no such row exists any more. A row
                                    ' without a key failed as an insert and is added back as a new
                                    ' row.
                                    If conveyorLaneID IsNot Nothing Then
                                        ' The key comparison uses nullable integers, and only the
                                        ' first match is replaced when more than one row shares a
                                        ' key.
                                        Dim mainRows = From row As Global.System.Data.DataRow In .Rows Where row.Field(Of Global.System.Int32?)(Fields.ConveyorLaneGrid_Columns.ConveyorLaneID.ColumnName) = conveyorLaneID Select row
                                        If mainRows.Any = False Then
                                            Dim errorText As String = errorRow.Field(Of String)(Fields.ConveyorLaneGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                            ' The entry is the key column's name and value, then
                                            ' the error text from its first asterisk onward. For
                                            ' example, lane 7 with the text "Save failed * Lane in
                                            ' use" becomes "<column name>: 7", a line break, "*
                                            ' Lane in use" and a line break.
                                            failedItems.Add($"{Fields.ConveyorLaneGrid_Columns.ConveyorLaneID.ColumnName}: {conveyorLaneID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                                        Else
                                            ' The whole ItemArray is copied by position, so
                                            ' ErrorData must have the same column order as this
                                            ' table, including the five state columns added above.
                                            .Rows(.Rows.IndexOf(mainRows(0))).ItemArray = errorRow.ItemArray
                                        End If
                                    Else
                                        Dim imported = .NewRow
                                        imported.ItemArray = errorRow.ItemArray
                                        ' Restored inserts go to index 0, so they appear at the
                                        ' top of the grid.
                                        .Rows.InsertAt(imported, 0)
                                    End If

                                Next

                                'DISPLAY ERRORS TO USER
                                If failedItems.Count > 0 Then
                                    ' All rows that could not be restored are listed in a single
                                    ' message box, one entry per row.
                                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, failedItems.ToArray)}")
                                End If

                                'SET COUNTER AND PERMISSIONS BASED ON RESULT
                                If _cfg.Fields.ConveyorLaneGrid.ErrorData.Rows.Count > failedItems.Count Then
                                    ' The error button column is shown when at least one error row
                                    ' was restored. For example, 3 error rows with 1 unmatched
                                    ' leaves 2 restored and the column visible, while 2 of 2
                                    ' unmatched hides it.
                                    Fields.ConveyorLaneGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                                Else
                                    Fields.ConveyorLaneGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                                End If
                                ' Marking the grid dirty makes the next grid save revisit the
                                ' restored rows; with no error data the grid starts clean.
                                _cfg.Fields.ConveyorLaneGrid.IsDirty = True

                            Else
                                Fields.ConveyorLaneGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                                _cfg.Fields.ConveyorLaneGrid.IsDirty = False

                            End If

                        End With

                        ' ErrorData is cleared once it has been merged, so the same failed rows
                        ' are not restored again on the next refresh.
                        .ConveyorLaneGrid.ErrorData = Nothing
                        ' The merged table is handed to the grid only after all columns and
                        ' restored rows are in place.
                        .ConveyorLaneGrid.RefreshGrid(data)
                        .ConveyorLaneGrid.ControlPermissions.DesignPermissionType = PermissionType.Editable
                    Else
                        ' Without a ConfigID the grid is hidden and no data is loaded or bound.
                        .ConveyorLaneGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If
                    ' The permission types set above take effect only through this call, which
                    ' runs on both branches.
                    .ConveyorLaneGrid.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException

                ' A data-layer failure and any other exception are handled the same way: the
                ' configuration is marked to abort and close.
                _cfg.SetAbortAndClose(ex)

            Catch ex As System.Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                ' The check runs in Finally, so the critical-error report happens whether the
                ' abort state was set by this refresh or earlier.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub


        ''' <summary>
        ''' Follows the same load, add-columns, restore-errors and permissions sequence as the lane
        ''' grid. Its rows are filtered by the Conveyor Output tab's conveyor mode and stock cage
        ''' filter selections, and its row key is the ID column. The lane combo column is refreshed
        ''' first; that call runs outside the ConfigID check, so its list is loaded even when the
        ''' grid ends up hidden.
        ''' </summary>
        Public Sub Refresh_ConveyorOutputGrid()

            Try

                With _cfg.Fields

                    'UPDATE COMBO GRID DATA SOURCES
                    RefreshGridCombos_ConveyorOutputGrid()

                    ' The grid is loaded only for a record that has a ConfigID; a new record hides
                    ' it.
                    If .ConfigID IsNot Nothing Then

                        'UPDATE COMBO GRID DATA SOURCES
                        RefreshGridCombos_ConveyorOutputGrid()

                        ' The two filter selections are passed straight through, stock cage
                        ' location first and conveyor mode second;
                        ' ConveyorOutputTabFilters_IsValid reports whether both are set.
                        ConveyorOutputGrid_DATA.CacheItem = APSV.DataLayer.ConveyorOutput.Get(.ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue, .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue)
                        If Not ConveyorOutputGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ConveyorOutputGrid_DATA.CacheItem)
                        .ConveyorOutputGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable
                        Dim data = ConveyorOutputGrid_DATA.CacheItem.Data
                        ' The same five state columns and defaults as the lane grid are added
                        ' before error rows are restored, so their ItemArrays line up by position.
                        With data

                            'ADD IN EXTRA COLUMNS
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorOutputGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = True})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorOutputGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorOutputGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(Global.System.String)) With {.DefaultValue = ""})

                            'IF WE HAVE ERROR DATA THEN ADD THIS TO THE TABLE AND DISPLAY
                            If _cfg.Fields.ConveyorOutputGrid.ErrorData IsNot Nothing Then

                                'LOOP THROUGH THE ERROR DATA AND RESTORE
                                Dim failedItems As New Global.System.Collections.Generic.List(Of String)
                                ' Failed rows from ConveyorOutputGrid_Save are restored here: a
                                ' row whose ID still exists replaces the loaded row, and an
                                ' unmatched ID is reported to the user.
                                For Each errorRow As Global.System.Data.DataRow In _cfg.Fields.ConveyorOutputGrid.ErrorData.Rows

                                    'RESTORE ROW BY ITS KEY OR INSERT IT AS A NEW ROW
                                    Dim conveyorOutputID = errorRow.Field(Of Global.System.Int32?)(Fields.ConveyorOutputGrid_Columns.ID.ColumnName)
                                    If conveyorOutputID IsNot Nothing Then
                                        Dim mainRows = From row As Global.System.Data.DataRow In .Rows Where row.Field(Of Global.System.Int32?)(Fields.ConveyorOutputGrid_Columns.ID.ColumnName) = conveyorOutputID Select row
                                        If mainRows.Any = False Then
                                            Dim errorText As String = errorRow.Field(Of String)(Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                            failedItems.Add($"{Fields.ConveyorOutputGrid_Columns.ID.ColumnName}: {conveyorOutputID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                                        Else
                                            .Rows(.Rows.IndexOf(mainRows(0))).ItemArray = errorRow.ItemArray
                                        End If
                                    Else
                                        ' A failed row with no ID is added at the top as a new
                                        ' row.
                                        Dim imported = .NewRow
                                        imported.ItemArray = errorRow.ItemArray
                                        .Rows.InsertAt(imported, 0)
                                    End If

                                Next

                                'DISPLAY ERRORS TO USER
                                If failedItems.Count > 0 Then
                                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, failedItems.ToArray)}")
                                End If

                                'SET COUNTER AND PERMISSIONS BASED ON RESULT
                                If _cfg.Fields.ConveyorOutputGrid.ErrorData.Rows.Count > failedItems.Count Then
                                    ' The error button column is visible only when more error rows
                                    ' exist than could not be matched, that is, at least one was
                                    ' restored.
                                    Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                                Else
                                    Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                                End If
                                ' The restored rows keep their changed flag, so marking the grid
                                ' dirty lets the next save retry them.
                                _cfg.Fields.ConveyorOutputGrid.IsDirty = True

                            Else
                                Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                                _cfg.Fields.ConveyorOutputGrid.IsDirty = False

                            End If

                        End With

                        ' ErrorData is cleared after the merge, so later failures start a fresh
                        ' error table from a clone of the grid's data.
                        .ConveyorOutputGrid.ErrorData = Nothing
                        .ConveyorOutputGrid.RefreshGrid(data)
                        .ConveyorOutputGrid.ControlPermissions.DesignPermissionType = PermissionType.Editable

                    Else
                        .ConveyorOutputGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                    End If
                    .ConveyorOutputGrid.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex)

            Catch ex As System.Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub


        ''' <summary>
        ''' Same sequence as the other grids, keyed by the lane owner client ID, with two
        ''' differences. Its data is loaded without filters, and insertion is turned off while
        ''' restored error rows are pending. The owner client and lane combo columns are refreshed
        ''' before the ConfigID check, so their lists load even when the grid is hidden.
        ''' </summary>
        Public Sub Refresh_ConveyorLaneOwnerClientGrid()

            Try

                With _cfg.Fields

                    'UPDATE COMBO GRID DATA SOURCES
                    RefreshGridCombos_ConveyorLaneOwnerClientGrid()

                    ' As with the other grids, nothing is loaded and the grid is hidden until the
                    ' record has a ConfigID.
                    If .ConfigID IsNot Nothing Then

                        'UPDATE COMBO GRID DATA SOURCES
                        RefreshGridCombos_ConveyorLaneOwnerClientGrid()

                        ' The owner client rows are fetched with no arguments, so the grid is not
                        ' narrowed by this record's ConfigID.
                        ConveyorLaneOwnerClientGrid_DATA.CacheItem = APSV.DataLayer.ConveyorLaneOwnerClient.Get()
                        If Not ConveyorLaneOwnerClientGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ConveyorLaneOwnerClientGrid_DATA.CacheItem)
                        .ConveyorLaneOwnerClientGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable
                        Dim data = ConveyorLaneOwnerClientGrid_DATA.CacheItem.Data
                        ' The same five state columns are added with the same defaults before any
                        ' restore, which keeps ItemArray copies aligned with ErrorData.
                        With data

                            'ADD IN EXTRA COLUMNS
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = True})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Global.System.Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New Global.System.Data.DataColumn(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(Global.System.String)) With {.DefaultValue = ""})

                            'IF WE HAVE ERROR DATA THEN ADD THIS TO THE TABLE AND DISPLAY
                            If _cfg.Fields.ConveyorLaneOwnerClientGrid.ErrorData IsNot Nothing Then

                                'LOOP THROUGH THE ERROR DATA AND RESTORE
                                Dim failedItems As New Global.System.Collections.Generic.List(Of String)
                                ' Restores rows that failed in ConveyorLaneOwnerClientGrid_Save,
                                ' including failed deletes, since those rows are copied into
                                ' ErrorData with their deleted flag still set.
                                For Each errorRow As Global.System.Data.DataRow In _cfg.Fields.ConveyorLaneOwnerClientGrid.ErrorData.Rows

                                    'RESTORE ROW BY ITS KEY OR INSERT IT AS A NEW ROW
                                    Dim conveyorLaneOwnerClientID = errorRow.Field(Of Global.System.Int32?)(Fields.ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneOwnerClientID.ColumnName)
                                    If conveyorLaneOwnerClientID IsNot Nothing Then
                                        Dim mainRows = From row As Global.System.Data.DataRow In .Rows Where row.Field(Of Global.System.Int32?)(Fields.ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneOwnerClientID.ColumnName) = conveyorLaneOwnerClientID Select row
                                        If mainRows.Any = False Then
                                            Dim errorText As String = errorRow.Field(Of String)(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                            failedItems.Add($"{Fields.ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneOwnerClientID.ColumnName}: {conveyorLaneOwnerClientID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                                        Else
                                            .Rows(.Rows.IndexOf(mainRows(0))).ItemArray = errorRow.ItemArray
                                        End If
                                    Else
                                        Dim imported = .NewRow
                                        imported.ItemArray = errorRow.ItemArray
                                        ' A failed insert without a key is added back at the top
                                        ' of the grid.
                                        .Rows.InsertAt(imported, 0)
                                    End If

                                Next

                                'DISPLAY ERRORS TO USER
                                If failedItems.Count > 0 Then
                                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, failedItems.ToArray)}")
                                End If

                                'SET COUNTER AND PERMISSIONS BASED ON RESULT
                                If _cfg.Fields.ConveyorLaneOwnerClientGrid.ErrorData.Rows.Count > failedItems.Count Then
                                    Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                                Else
                                    Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                                End If
                                ' Turning insertion off while restored error rows are shown keeps
                                ' the user from adding rows until the pending ones have been saved
                                ' again.
                                _cfg.Fields.ConveyorLaneOwnerClientGrid.IsInsertable = False
                                _cfg.Fields.ConveyorLaneOwnerClientGrid.IsDirty = True

                            Else
                                Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                                ' With nothing to restore, insertion is turned back on and the
                                ' grid starts clean.
                                _cfg.Fields.ConveyorLaneOwnerClientGrid.IsInsertable = True
                                _cfg.Fields.ConveyorLaneOwnerClientGrid.IsDirty = False

                            End If

                        End With

                        ' Clears the merged error rows, so they are restored only once.
                        .ConveyorLaneOwnerClientGrid.ErrorData = Nothing
                        .ConveyorLaneOwnerClientGrid.RefreshGrid(data)
                        .ConveyorLaneOwnerClientGrid.ControlPermissions.DesignPermissionType = PermissionType.Editable

                    Else
                        .ConveyorLaneOwnerClientGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                    End If
                    ' Applies the design, runtime and dependency permissions set above to the grid
                    ' control.
                    .ConveyorLaneOwnerClientGrid.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex)

            Catch ex As System.Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub


        ''' <summary>
        ''' Refreshes the lane choices for the output grid's lane column. A failed load throws
        ''' ScreenDataException, which Refresh_ConveyorOutputGrid catches and turns into
        ''' abort-and-close.
        ''' </summary>
        Private Sub RefreshGridCombos_ConveyorOutputGrid()

            With _cfg.Fields

                'CONVEYOR GRID
                ConveyorOutputGrid_DATA.ConveyorLaneID_CACHEITEM = APSV.DataLayer.ConveyorLane_List.Get(False, Nothing)
                If Not ConveyorOutputGrid_DATA.ConveyorLaneID_CACHEITEM.Success Then Throw New ScreenDataException(ConveyorOutputGrid_DATA.ConveyorLaneID_CACHEITEM)
                ' The list is set as the combo data for the lane column only after the Success
                ' check above has passed.
                .ConveyorOutputGrid.SetComboData(Fields.ConveyorOutputGrid_Columns.ConveyorLaneID, ConveyorOutputGrid_DATA.ConveyorLaneID_CACHEITEM?.Data)

            End With

        End Sub


        ''' <summary>
        ''' Refreshes both combo columns of the owner client grid, owner clients first and then
        ''' conveyor lanes; either failure throws, and the caller catches it.
        ''' </summary>
        Private Sub RefreshGridCombos_ConveyorLaneOwnerClientGrid()

            With _cfg.Fields

                'CONVEYOR LANE GRID
                ConveyorLaneOwnerClientGrid_DATA.OwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
                If Not ConveyorLaneOwnerClientGrid_DATA.OwnerClientID_CACHEITEM.Success Then Throw New ScreenDataException(ConveyorLaneOwnerClientGrid_DATA.OwnerClientID_CACHEITEM)
                .ConveyorLaneOwnerClientGrid.SetComboData(Fields.ConveyorLaneOwnerClientGrid_Columns.OwnerClientID, ConveyorLaneOwnerClientGrid_DATA.OwnerClientID_CACHEITEM?.Data)

                ' The lane list is fetched with the same arguments as the output grid's lane
                ' column, but it is held in this grid's own cache slot.
                ConveyorLaneOwnerClientGrid_DATA.ConveyorLaneID_CACHEITEM = APSV.DataLayer.ConveyorLane_List.Get(False, Nothing)
                If Not ConveyorLaneOwnerClientGrid_DATA.ConveyorLaneID_CACHEITEM.Success Then Throw New ScreenDataException(ConveyorLaneOwnerClientGrid_DATA.ConveyorLaneID_CACHEITEM)
                .ConveyorLaneOwnerClientGrid.SetComboData(Fields.ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneID, ConveyorLaneOwnerClientGrid_DATA.ConveyorLaneID_CACHEITEM?.Data)

            End With

        End Sub


        ''' <summary>
        ''' Rebuilds the Conveyor Output tab's filter combos: conveyor modes first, then the stock
        ''' cages for the selected mode. With no mode selected, the stock cage filter is cleared and
        ''' disabled. Failures are handled like the grid refreshes, by setting abort-and-close and
        ''' reporting a critical error in Finally.
        ''' </summary>
        Public Sub RefreshTabFilters_ConveyorOutputTab()

            Try

                With _cfg.Fields

                    ' The mode list is fetched with True as its second argument, whereas
                    ' RefreshControls passes False for the detail combo.
                    TAB_CONVEYOROUTPUT_FILTER_DATA.ConveyorModeID_CACHEITEM = APSV.DataLayer.ConveyorMode.Get(Nothing, True)
                    If Not TAB_CONVEYOROUTPUT_FILTER_DATA.ConveyorModeID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_CONVEYOROUTPUT_FILTER_DATA.ConveyorModeID_CACHEITEM)
                    ' Events are suppressed only around Initialize, so filling the list does not
                    ' run change handlers, while the later selection changes happen with events
                    ' turned back on.
                    WFSV.IsSuppressEvents = True
                    .ConveyorOutput_ConveyorModeIDFilterComboBox.Initialize(TAB_CONVEYOROUTPUT_FILTER_DATA.ConveyorModeID_CACHEITEM.Data, Silos.ConveyorMode.Fields.CONVEYORMODEID, Silos.ConveyorMode.Fields.MODENAME)
                    WFSV.IsSuppressEvents = False

                    ' The stock cage filter is reloaded only when a mode filter is selected, and
                    ' its list comes from the selected mode's outputs.
                    If .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        TAB_CONVEYOROUTPUT_FILTER_DATA.StockCageStockLocationID_CACHEITEM = APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.Get(.ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue)
                        If Not TAB_CONVEYOROUTPUT_FILTER_DATA.StockCageStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_CONVEYOROUTPUT_FILTER_DATA.StockCageStockLocationID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        ' Value member is the stock cage location ID and display is the full stock
                        ' cage location name, the same pair used by the dispatch-pick combo in
                        ' RefreshControls.
                        .ConveyorOutput_StockCageStockLocationIDFilterComboBox.Initialize(TAB_CONVEYOROUTPUT_FILTER_DATA.StockCageStockLocationID_CACHEITEM.Data, Silos.ConveyorOutput_StockCageStockLocationName.Fields.STOCKCAGESTOCKLOCATIONID, Silos.ConveyorOutput_StockCageStockLocationName.Fields.FULLSTOCKCAGESTOCKLOCATIONNAME)
                        WFSV.IsSuppressEvents = False
                        .ConveyorOutput_StockCageStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' The stock cage filter is cleared while events are not suppressed, so a
                        ' handler attached to this combo can run here.
                        .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = Nothing
                        ' Disabling the stock cage filter without a mode means
                        ' ConveyorOutputTabFilters_IsValid returns False until a mode is chosen.
                        .ConveyorOutput_StockCageStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                    End If

                    'THIS IS SET TO AUTOMATICALLY TRIGGER WHEN SELECTED VALUE CHANGES
                    If .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex)

            Catch ex As System.Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub


        ''' <summary>
        ''' Returns True only when both tab filters have a selection. For example, a mode chosen
        ''' with no stock cage returns False, and both chosen returns True. The conveyor mode is
        ''' checked first.
        ''' </summary>
        Public Function ConveyorOutputTabFilters_IsValid() As Boolean

            ' The result is built in one place and returned after the With block instead of being
            ' returned from each branch.
            Dim result As Boolean
            With _cfg.Fields

                If .ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue Is Nothing Then
                    result = False
                ElseIf .ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue Is Nothing Then
                    result = False
                Else
                    result = True
                End If

            End With
            Return result

        End Function


        ''' <summary>
        ''' Returns True when no messages were collected, and otherwise shows every message joined
        ''' with line breaks in one OK box and returns False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            'RETRY OR CANCEL IF DATA ORPHANED
            With _cfg.Fields

                ' Messages added to this list block the save; an empty list lets Main_Save go
                ' ahead.
                Dim result As New Global.System.Collections.Generic.List(Of String)
                If result.Count > 0 Then
                    MessageBoxHelper.ShowOK(Global.System.String.Join(vbCrLf, result))
                End If
                Return result.Count = 0

            End With

        End Function


        ''' <summary>
        ''' Saves the configuration record in a single Execute call built from eight control values.
        ''' On success ConfigID takes the call's return value, which is how a new record gets its ID
        ''' before the grids become visible. On failure the error is shown, and logged unless it is
        ''' a validation error. The row-version validation flag is copied onto the configuration in
        ''' both cases.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                'NOTE: DELETION OF 1-1 OR 1-MANY NOT SUPPORTED

                'SAVE 1-1
                Dim result = APSV.DataLayer.Config_ConveyorModeID.Execute(.ConveyorModeIDComboBox.SelectedValue, .DeliveryPalletStockLocationNameTextBox.Value, .ConfigID, .DispatchPickDispatchOrderIDComboBox.SelectedValue, .DispatchPickStockCageStockLocationIDComboBox.SelectedValue, .StocktakeReSortStocktakeStockLocationIDComboBox.SelectedValue, .PostCheckInStocktakeStockLocationIDComboBox.SelectedValue, .DispatchPalletReSortStocktakeStockLocationIDComboBox.SelectedValue)
                ' A failed save leaves ConfigID and IsDirty unchanged, so the screen still holds
                ' the user's unsaved values.
                If result.Success Then
                    'NOTE: SET CHANGED AND DELETED VIA GRID CONTROLS ONLY
                    .ConfigID = result.ReturnValue
                    IsDirty = False
                Else
                    ' Only errors that are not validation errors are logged; validation messages
                    ' are just shown to the user.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If
                ' Copied even on success, so the configuration always reflects the outcome of the
                ' latest save attempt.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success

            End With

        End Function


        ''' <summary>
        ''' Saves only inserted and changed output rows; rows flagged as deleted are skipped, and no
        ''' delete is issued for this grid. Each failed row gets its error text and flag set and is
        ''' copied into ErrorData, which Refresh_ConveyorOutputGrid later restores. Nothing is sent
        ''' when the grid is not dirty, and the result comes from the grid's IsSuccess after the
        ''' counts are reset.
        ''' </summary>
        Public Function ConveyorOutputGrid_Save() As Boolean

            With _cfg.Fields

                'SAVE 1-MANY
                If .ConveyorOutputGrid.IsDirty Then

                    'SAVE INSERTED AND CHANGED ITEMS
                    .ConveyorOutputGrid.ResetCounts()
                    ' A row is sent when its changed flag is True and its deleted flag is not
                    ' True.
                    For Each changedRow In (From row In .ConveyorOutputGrid.Data Where row.Field(Of Global.System.Boolean?)(Fields.ConveyorOutputGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Global.System.Boolean?)(Fields.ConveyorOutputGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(selectedRow) selectedRow)

                        'SAVE
                        Dim result = APSV.DataLayer.ConveyorOutput.Save(changedRow.Field(Of Global.System.Int32?)(Silos.ConveyorOutput.Fields.CONVEYORLANEID), changedRow.Field(Of Global.System.Int32?)(Silos.ConveyorOutput.Fields.ID))
                        ' Failures do not stop the loop: every remaining row is still attempted,
                        ' and each failure is counted separately.
                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            changedRow.SetField(Fields.ConveyorOutputGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created on the first failure as a Clone of the grid
                            ' data, which copies the columns but not the rows, so ImportRow below
                            ' adds only failed rows.
                            If .ConveyorOutputGrid.ErrorData Is Nothing Then .ConveyorOutputGrid.ErrorData = .ConveyorOutputGrid.Data.Clone
                            ' ImportRow copies the row with its error text and flag already set,
                            ' ready for the next grid refresh to restore.
                            .ConveyorOutputGrid.ErrorData.ImportRow(changedRow)
                            ' The error and success counts were reset before the loop, so they
                            ' cover only this save.
                            .ConveyorOutputGrid.ErrorCount += 1
                        Else
                            .ConveyorOutputGrid.SuccessCount += 1
                        End If

                    Next

                End If

                ' Success is read from the grid itself, which also applies when the grid was not
                ' dirty and nothing was sent.
                Return .ConveyorOutputGrid.IsSuccess

            End With

        End Function


        ''' <summary>
        ''' Deletes rows flagged as deleted first, then saves changed rows that are not deleted, so
        ''' a row is never both deleted and saved in one pass. Failures from either loop are
        ''' recorded in ErrorData with their error text and flag, and the counts are reset once, so
        ''' they cover both loops together.
        ''' </summary>
        Public Function ConveyorLaneOwnerClientGrid_Save() As Boolean

            With _cfg.Fields

                'SAVE 1-MANY
                If .ConveyorLaneOwnerClientGrid.IsDirty Then

                    'DELETE ITEMS
                    .ConveyorLaneOwnerClientGrid.ResetCounts()
                    ' Every row with its deleted flag set is sent for deletion, whether or not it
                    ' is also marked as changed.
                    For Each deletedRow In From row In .ConveyorLaneOwnerClientGrid.Data Where row.Field(Of Global.System.Boolean?)(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISDELETED.ColumnName) = True

                        'DELETE
                        Dim result = APSV.DataLayer.ConveyorLaneOwnerClient.Delete(deletedRow.Field(Of Global.System.Int32?)(Silos.ConveyorLaneOwnerClient.Fields.CONVEYORLANEOWNERCLIENTID))
                        ' A failed delete keeps its deleted flag when it is copied to ErrorData,
                        ' so it comes back on the next refresh as a pending deletion.
                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            deletedRow.SetField(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            deletedRow.SetField(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' The error table is cloned from the grid data only once per save, and
                            ' the insert-and-change loop below appends to the same table.
                            If .ConveyorLaneOwnerClientGrid.ErrorData Is Nothing Then .ConveyorLaneOwnerClientGrid.ErrorData = .ConveyorLaneOwnerClientGrid.Data.Clone
                            .ConveyorLaneOwnerClientGrid.ErrorData.ImportRow(deletedRow)
                            .ConveyorLaneOwnerClientGrid.ErrorCount += 1
                        Else
                            .ConveyorLaneOwnerClientGrid.SuccessCount += 1
                        End If

                    Next

                    'SAVE INSERTED AND CHANGED ITEMS
                    For Each changedRow In (From row In .ConveyorLaneOwnerClientGrid.Data Where row.Field(Of Global.System.Boolean?)(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Global.System.Boolean?)(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(selectedRow) selectedRow)

                        'SAVE
                        Dim result = APSV.DataLayer.ConveyorLaneOwnerClient.Save(changedRow.Field(Of Global.System.Int32?)(Silos.ConveyorLaneOwnerClient.Fields.CONVEYORLANEID), changedRow.Field(Of Global.System.Int32?)(Silos.ConveyorLaneOwnerClient.Fields.CONVEYORLANEOWNERCLIENTID), changedRow.Field(Of Global.System.Int32?)(Silos.ConveyorLaneOwnerClient.Fields.OWNERCLIENTID))
                        ' A failed save is recorded the same way as a failed delete, so both kinds
                        ' of failure appear together when the grid is refreshed.
                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            changedRow.SetField(Fields.ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ConveyorLaneOwnerClientGrid.ErrorData Is Nothing Then .ConveyorLaneOwnerClientGrid.ErrorData = .ConveyorLaneOwnerClientGrid.Data.Clone
                            .ConveyorLaneOwnerClientGrid.ErrorData.ImportRow(changedRow)
                            .ConveyorLaneOwnerClientGrid.ErrorCount += 1
                        Else
                            .ConveyorLaneOwnerClientGrid.SuccessCount += 1
                        End If

                    Next

                End If

                ' The grid's IsSuccess covers both the delete and the save loops, because the
                ' counts were reset only once before them.
                Return .ConveyorLaneOwnerClientGrid.IsSuccess

            End With

        End Function


    End Class
End Namespace
