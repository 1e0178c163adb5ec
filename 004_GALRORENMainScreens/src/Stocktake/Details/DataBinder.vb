' Loads one stocktake header record and its lookup lists into the screen fields held by the shared
' Configuration, fills the stocktake's grids and tab filter combos, and writes header and stock
' location grid edits back through the data layer. RefreshControls drives header binding through
' LoadScreenData, which caches the single stocktake row in ScreenData for every later field read.
' Each grid refresh fetches a table, appends status columns, merges rows a failed save left in the
' grid's ErrorData, then sets permissions. Each grid save sends deletes before changes and copies
' failed rows into ErrorData for the next refresh to re-show.
#Region "Imports"

Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.BusinessObjects
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Enumerations
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

Imports Fields = GALROREN.Main.Screens.Stocktake.Details.Configuration.Fields
Imports SCREENDATA = GALROREN.Main.Screens.Stocktake.Details.ScreenData

#End Region 'Imports

Namespace Stocktake.Details

	''' <summary>
	''' Holds no screen values of its own: controls, screen values, spawn parameters and abort state
	''' all live in the Configuration, and fetched tables live in ScreenData and the per-grid data
	''' modules, so every method reads and writes through those shared holders.
	''' </summary>
	Public Class DataBinder

#Region "Class Variables"

		''' <summary>
		''' The one Configuration this binder works on; its Fields, SpawnParameters, IsInitialised
		''' flags and IsAbortAndClose state are read and set by every method below.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		'''   Indicates that data has been updated.
		'''   This is used to block the AutoScroll option of the Screen and stop the weird jump effect when the BlinkControl method flashes and highlights
		'''   the controls as the user tabs between textboxes.
		'''   Suspect bug in the control with .Net 2+ as the default viewpoint is at location 0,0.
		'''   The default control X,Y point is the top-left corner and it causes the viewpoint to jump to the left and up each time the screen is refreshed.
		'''   --- 
		'''   This can now be cleared with AutoScrollPosition property.
		''' </summary>
		Public Property IsDirty As Boolean = False

#End Region 'Class Variables

#Region "Constructors"

		''' <summary>
		''' Only stores the configuration; no data is fetched until RefreshControls or a grid
		''' refresh is called.
		''' </summary>
		Public Sub New(configuration As Configuration)
			MyBase.New

			_cfg = configuration

			Me.IsDirty = False
		End Sub

#End Region 'Constructors

#Region "Methods"

#Region "Private Methods"

		''' <summary>
		''' Fetches the stocktake row for Fields.StocktakeID and caches it in ScreenData.CacheItem,
		''' where RefreshControls reads every header value. A failed fetch or a result that is not
		''' exactly one row throws ScreenDataException, which this method does not catch, so it
		''' reaches RefreshControls' caller.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields
				If .StocktakeID Is Nothing = False Then
					Dim stockTakeCacheItem As CacheItem = APSV.DataLayer.StockTake.Get(.StocktakeID)
					' A failed fetch is raised with the cache item itself, so its parameter text
					' travels with the exception.
					If stockTakeCacheItem.Success = False Then Throw New ScreenDataException(stockTakeCacheItem, False)
					' Zero or several rows is also fatal; the second argument is True here and
					' False for the failed-fetch case above.
					If stockTakeCacheItem.IsSingleRow = False Then Throw New ScreenDataException(stockTakeCacheItem, True)

					' The returned row must carry a non-null STOCKTAKEID; if it does not, a
					' ScreenDataException is thrown whose message names a stocktake-location
					' filter combo, with the fetch's parameter text attached.
					If stockTakeCacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEID) Is Nothing Then Throw New ScreenDataException(String.Format("{0} filtering results for 'StocktakeItem_StocktakeStockLocationIDFilterComboBox': 'StocktakeID' is NULL", "An error occurred while"), False, True, Nothing, stockTakeCacheItem.ParameterText)
					If stockTakeCacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEID) Is Nothing Then Throw New ScreenDataException(String.Format("{0} filtering results for 'StocktakeAsset_StocktakeStockLocationIDFilterComboBox': 'StocktakeID' is NULL", "An error occurred while"), False, True, Nothing, stockTakeCacheItem.ParameterText)
					If stockTakeCacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEID) Is Nothing Then Throw New ScreenDataException(String.Format("{0} filtering results for 'Movement_StocktakeStockLocationIDFilterComboBox': 'StocktakeID' is NULL", "An error occurred while"), False, True, Nothing, stockTakeCacheItem.ParameterText)
					If stockTakeCacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEID) Is Nothing Then Throw New ScreenDataException(String.Format("{0} filtering results for 'StockLocationMovement_StocktakeStockLocationIDFilterComboBox': 'StocktakeID' is NULL", "An error occurred while"), False, True, Nothing, stockTakeCacheItem.ParameterText)

					' Only a row that passed every check above is cached; the header reads in
					' RefreshControls index this single row.
					SCREENDATA.CacheItem = stockTakeCacheItem
				Else
					' With no StocktakeID the cache is cleared, so no row from an earlier
					' stocktake stays in ScreenData.
					SCREENDATA.CacheItem = Nothing
				End If
			End With

		End Sub

#End Region 'Private Methods

		''' <summary>
		''' Binds the header: resets values on first use, loads the stocktake row, then copies each
		''' column into its field or control. Lookup combos are loaded on every call whether or not
		''' a stocktake exists, while column copies run only when StocktakeID is set. A
		''' ScreenDataException from LoadScreenData or a lookup fetch is not caught here and passes
		''' to the caller.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields

				' The suppression flag is raised before the first control assignment and cleared
				' at both exits, the early abort return and the normal end.
				WFSV.IsSuppressEvents = True

				' Before the screen is initialised every value is cleared, so nothing from an
				' earlier binding survives. On later refreshes this block is skipped and the
				' current StocktakeID is kept, which is how the ID that Main_Save stores is
				' reloaded by the next refresh.
				If Not _cfg.IsInitialised Then
					' Ensure no orphaned data: 
					.HasNoStocktakeAssetAudit = False
					.HasNoStocktakeAssetAuditImport = False
					.HasStocktakeAssetAudit = False
					.HasStocktakeAssetAuditImport = False
					.IsCancelled = False
					.IsComplete = False
					.IsDispatchPalletAssetWithReSort = False
					.IsNotCancelled = False
					.IsStockCageAssetWithoutReSort = False
					.MovementCount = Nothing
					.StockLocationMovementCount = Nothing
					.StocktakeFullName = Nothing
					.StocktakeID = Nothing
					.StocktakeStockLocationCount = Nothing
					.TotalStocktakeAssetCount = Nothing
					.TotalStocktakeItemCount = Nothing
					.TrafficLightID = Nothing
					.AllExpectedPercentTextBox.Value = Nothing
					.AllExpectedTextTextBox.Value = Nothing
					.AllUnexpectedCountTextBox.Value = Nothing
					.ConsignmentClientIDComboBox.SelectedValue = Nothing
					.ExpectedInDifferentHUPercentTextBox.Value = Nothing
					.ExpectedInDifferentHUTextTextBox.Value = Nothing
					.ExpectedInUnexpectedHUCountTextBox.Value = Nothing
					.LocationIDComboBox.SelectedValue = Nothing
					.MissingFromUnexpectedHUCountTextBox.Value = Nothing
					.MissingInMissingHUPercentTextBox.Value = Nothing
					.MissingInMissingHUTextTextBox.Value = Nothing
					.MissingPercentTextBox.Value = Nothing
					.MissingTextTextBox.Value = Nothing
					.PendingInPendingHUPercentTextBox.Value = Nothing
					.PendingInPendingHUTextTextBox.Value = Nothing
					.PendingInUnexpectedHUCountTextBox.Value = Nothing
					.PendingPercentTextBox.Value = Nothing
					.PendingTextTextBox.Value = Nothing
					.StocktakeDateTextBox.Value = Nothing
					.StocktakeRefTextBox.Value = Nothing
					.StocktakeStatusNameTextBox.Value = Nothing
					.StockTakeTypeIDComboBox.SelectedValue = Nothing
					.IsAssetAudit = False
					.IsNotAssetAudit = False
					.FoundInAssetAuditPercentTextBox.Value = Nothing
					.FoundInAssetAuditTextTextBox.Value = Nothing
					.MissingFromAssetAuditPercentTextBox.Value = Nothing
					.MissingFromAssetAuditTextTextBox.Value = Nothing
					.PendingInAssetAuditPercentTextBox.Value = Nothing
					.PendingInAssetAuditTextTextBox.Value = Nothing

					' The starting StocktakeID comes from the spawn parameters; Nothing here means
					' the screen opens for a new stocktake and every value-copy guarded below is
					' skipped.
					.StocktakeID = _cfg.SpawnParameters.StocktakeID
				End If

				' Must run after StocktakeID is settled above, because LoadScreenData fetches by
				' that ID.
				LoadScreenData()

				' Stops before touching any control when the configuration is already marked for
				' abort, clearing the suppression flag first so it is not left raised.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Return
				End If

				If .StocktakeID Is Nothing = False Then
					' Each header value is read from the cached single row only for an existing
					' stocktake; for a new one the value cleared in the reset block above stays.
					.HasNoStocktakeAssetAudit = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.HASNOSTOCKTAKEASSETAUDIT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.HasNoStocktakeAssetAuditImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.HASNOSTOCKTAKEASSETAUDITIMPORT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.HasStocktakeAssetAudit = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.HASSTOCKTAKEASSETAUDIT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.HasStocktakeAssetAuditImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.HASSTOCKTAKEASSETAUDITIMPORT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISCANCELLED, True)
				End If
				' For a new stocktake on first binding the cancelled flag is held at False rather
				' than taken from a row that does not exist.
				If .StocktakeID Is Nothing AndAlso _cfg.IsInitialised = False Then
					.IsCancelled = False
				End If
				If .StocktakeID Is Nothing = False Then
					.IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISCOMPLETE, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.IsDispatchPalletAssetWithReSort = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISDISPATCHPALLETASSETWITHRESORT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.IsNotCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISNOTCANCELLED, True)
				End If
				' Same rule as for IsCancelled: a new, uninitialised stocktake is treated as not
				' cancelled.
				If .StocktakeID Is Nothing AndAlso _cfg.IsInitialised = False Then
					.IsNotCancelled = False
				End If
				If .StocktakeID Is Nothing = False Then
					.IsStockCageAssetWithoutReSort = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISSTOCKCAGEASSETWITHOUTRESORT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.MovementCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.MOVEMENTCOUNT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.StockLocationMovementCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKLOCATIONMOVEMENTCOUNT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.StocktakeFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEFULLNAME, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.StocktakeStockLocationCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKESTOCKLOCATIONCOUNT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.TotalStocktakeAssetCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.TOTALSTOCKTAKEASSETCOUNT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.TotalStocktakeItemCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.TOTALSTOCKTAKEITEMCOUNT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.TRAFFICLIGHTID, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.AllExpectedPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.StockTake.Fields.ALLEXPECTEDPERCENT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.AllExpectedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.ALLEXPECTEDTEXT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.AllUnexpectedCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.ALLUNEXPECTEDCOUNT, True)
				End If
				' The client lookup is fetched on every refresh, and its second argument is True
				' exactly when the stocktake is new, so the list offered can differ between new
				' and existing stocktakes.
				SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, .StocktakeID Is Nothing, False, False, False, False, False, False, False, Nothing)
				' A failed lookup fetch throws before the combo is touched, leaving its previous
				' items in place.
				If SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM)
				' The combo is filled before SelectedValue is assigned below, so the stored client
				' ID can match an item from the fresh list.
				.ConsignmentClientIDComboBox.Initialize(SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
				If .StocktakeID Is Nothing = False Then
					' Selection is only assigned for an existing stocktake; a new one keeps
					' whatever selection the freshly initialised combo has.
					.ConsignmentClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.CONSIGNMENTCLIENTID, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.ExpectedInDifferentHUPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.StockTake.Fields.EXPECTEDINDIFFERENTHUPERCENT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.ExpectedInDifferentHUTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.EXPECTEDINDIFFERENTHUTEXT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.ExpectedInUnexpectedHUCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.EXPECTEDINUNEXPECTEDHUCOUNT, True)
				End If
				' Locations are loaded with no filter and bound by LOCATIONID and LOCATIONNAME;
				' the selected location also drives the stock location grid combo in
				' RefreshGridCombos_StocktakeStockLocationGrid.
				SCREENDATA.LocationIDComboBox_CACHEITEM = APSV.DataLayer.Location.Get()
				If SCREENDATA.LocationIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM)
				.LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)
				' The stored LOCATIONID is applied only after the list is bound, for the same
				' reason as the client combo.
				If .StocktakeID Is Nothing = False Then
					.LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.LOCATIONID, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.MissingFromUnexpectedHUCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.MISSINGFROMUNEXPECTEDHUCOUNT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.MissingInMissingHUPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.StockTake.Fields.MISSINGINMISSINGHUPERCENT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.MissingInMissingHUTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.MISSINGINMISSINGHUTEXT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.MissingPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.StockTake.Fields.MISSINGPERCENT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.MissingTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.MISSINGTEXT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.PendingInPendingHUPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.StockTake.Fields.PENDINGINPENDINGHUPERCENT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.PendingInPendingHUTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.PENDINGINPENDINGHUTEXT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.PendingInUnexpectedHUCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.PENDINGINUNEXPECTEDHUCOUNT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.PendingPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.StockTake.Fields.PENDINGPERCENT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.PendingTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.PENDINGTEXT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					' The date is read as a nullable Date, so a stocktake row with no date leaves
					' the box empty.
					.StocktakeDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEDATE, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.StocktakeRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEREF, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.StocktakeStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKESTATUSNAME, True)
				End If
				' Stocktake types are loaded before IsAssetAudit and IsNotAssetAudit are worked
				' out, because for a new stocktake those flags come from the type selected in this
				' combo.
				SCREENDATA.StockTakeTypeIDComboBox_CACHEITEM = APSV.DataLayer.StocktakeType.Get()
				If SCREENDATA.StockTakeTypeIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.StockTakeTypeIDComboBox_CACHEITEM)
				.StockTakeTypeIDComboBox.Initialize(SCREENDATA.StockTakeTypeIDComboBox_CACHEITEM.Data, StocktakeType.Fields.STOCKTAKETYPEID, StocktakeType.Fields.STOCKTAKETYPENAME)
				If .StocktakeID Is Nothing = False Then
					' For an existing stocktake the type comes from the row; the asset-audit flags
					' below then also come from the row rather than from a type lookup.
					.StockTakeTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKETYPEID, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.FoundInAssetAuditPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.StockTake.Fields.FOUNDINASSETAUDITPERCENT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.FoundInAssetAuditTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.FOUNDINASSETAUDITTEXT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.MissingFromAssetAuditPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.StockTake.Fields.MISSINGFROMASSETAUDITPERCENT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.MissingFromAssetAuditTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.MISSINGFROMASSETAUDITTEXT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.PendingInAssetAuditPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.StockTake.Fields.PENDINGINASSETAUDITPERCENT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.PendingInAssetAuditTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.PENDINGINASSETAUDITTEXT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					' Existing stocktake: the asset-audit flag is read from the stocktake row.
					.IsAssetAudit = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISASSETAUDIT, True)
				End If
				' New stocktake with a type chosen: the flag is read from that type's own row
				' instead. For example, choosing a type whose ISASSETAUDIT is True sets
				' IsAssetAudit True before any stocktake row exists. With no type chosen the flag
				' keeps its current value, which is False on first binding.
				If .StocktakeID Is Nothing AndAlso
						.StockTakeTypeIDComboBox.SelectedValue Is Nothing = False Then

					' A second StocktakeType fetch, for the selected ID only; its Success is not
					' checked before GetSingleValue reads the value.
					.IsAssetAudit = APSV.DataLayer.StocktakeType.Get(.StockTakeTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(StocktakeType.Fields.ISASSETAUDIT, True)
				End If
				If .StocktakeID Is Nothing = False Then
					.IsNotAssetAudit = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISNOTASSETAUDIT, True)
				End If
				If .StocktakeID Is Nothing AndAlso
						.StockTakeTypeIDComboBox.SelectedValue Is Nothing = False Then

					' Same derivation as IsAssetAudit, reading the type's ISNOTASSETAUDIT column.
					.IsNotAssetAudit = APSV.DataLayer.StocktakeType.Get(.StockTakeTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(StocktakeType.Fields.ISNOTASSETAUDIT, True)
				End If
				' The caption follows IsNotAssetAudit as just derived: True gives "Location: *",
				' False gives "Location: ". So for a new stocktake the asterisk appears once a
				' type flagged ISNOTASSETAUDIT is selected and the controls are refreshed.
				If .IsNotAssetAudit Then
					.LocationIDComboBox_Label.Caption = "Location: *"
				Else
					.LocationIDComboBox_Label.Caption = "Location: "
				End If

				WFSV.IsSuppressEvents = False

				' Every value now matches its source, so the binder is clean again.
				Me.IsDirty = False
			End With

		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		''' <summary>
		''' The pattern shared by every grid refresh below: fetch the grid's table for the
		''' stocktake, append five status columns, merge rows from ErrorData that a failed save left
		''' behind, show or hide the error button, clear ErrorData, bind, then apply permissions. A
		''' new stocktake skips the fetch and hides the grid. Any exception marks the configuration
		''' for abort instead of propagating.
		''' </summary>
		Public Sub Refresh_StocktakeAssetAuditGrid()

			Try
				With _cfg.Fields
					If .StocktakeID Is Nothing = False Then
						' Fetched by StocktakeID alone; the result is kept in the grid's data
						' module and its Data table is changed in place below.
						StocktakeAssetAuditGrid_DATA.CacheItem = APSV.DataLayer.StocktakeAssetAudit.Get(.StocktakeID)
						If StocktakeAssetAuditGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(StocktakeAssetAuditGrid_DATA.CacheItem)
						' Runtime permission is set before the design permission further down;
						' ApplyPermissionType combines them at the end.
						.StocktakeAssetAuditGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
						Dim gridData = StocktakeAssetAuditGrid_DATA.CacheItem.Data
						With gridData
							' These five columns must be added in this order. ErrorData is a clone
							' of an earlier grid Data table that already had them, and the
							' ItemArray copies below map values by position, so both tables need
							' the same column layout. The defaults give every fetched row valid,
							' not deleted, unchanged, no error and empty error text.
							.Columns.Add(New DataColumn(Fields.StocktakeAssetAuditGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							.Columns.Add(New DataColumn(Fields.StocktakeAssetAuditGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeAssetAuditGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeAssetAuditGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeAssetAuditGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						End With
						' ErrorData is only non-null when a save left failed rows in it; merging
						' them lets the user see their unsaved edits and the error messages in
						' place of the freshly fetched values.
						If .StocktakeAssetAuditGrid.ErrorData Is Nothing = False Then
							Dim errorDeletedRowIDs As New List(Of String)

							For Each errorRow As DataRow In .StocktakeAssetAuditGrid.ErrorData.Rows
								' The row key decides the merge: a key means an existing record,
								' no key means a row that was never saved.
								Dim stocktakeAssetAuditID As Integer? = errorRow.Field(Of Integer?)(Fields.StocktakeAssetAuditGrid_Columns.StocktakeAssetAuditID.ColumnName)
								If stocktakeAssetAuditID Is Nothing = False Then
									' Finds the freshly fetched row with the same key. For
									' example, an error row with key 42 matches fetched row 42 and
									' its values replace that row's; if no row 42 came back, the
									' record was removed or changed elsewhere and the error is
									' listed for the message instead.
									Dim sourceRows = gridData.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.StocktakeAssetAuditGrid_Columns.StocktakeAssetAuditID.ColumnName) = stocktakeAssetAuditID).Select(Function(row) row)
									If sourceRows.Any = False Then
										Dim errorMessage As String = errorRow.Field(Of String)(Fields.StocktakeAssetAuditGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										' The listed entry is the key column name and value, then
										' the error text from its first "*" onward, each followed
										' by a new line.
										errorDeletedRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.StocktakeAssetAuditGrid_Columns.StocktakeAssetAuditID.ColumnName, stocktakeAssetAuditID, vbNewLine, String.Format("{0}{1}", errorMessage.Substring(errorMessage.IndexOf("*"c)), vbNewLine) & ""))
									Else
										' Overwrites the fetched row with every value of the error
										' row, including its error flag and text, so the grid
										' shows the user's edit with its error.
										gridData.Rows(gridData.Rows.IndexOf(sourceRows(0))).ItemArray = errorRow.ItemArray
									End If
								Else
									' Handle new-row errors, add to top of grid data:
									Dim newRow As DataRow = gridData.NewRow
									newRow.ItemArray = errorRow.ItemArray

									' Unsaved rows go to the top of the grid so they are seen
									' first.
									gridData.Rows.InsertAt(newRow, 0)
								End If
							Next errorRow
							If errorDeletedRowIDs.Count > 0 Then
								' One message lists every error that could not be placed, rather
								' than one message per row.
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorDeletedRowIDs.ToArray)))
							End If
							' The error button is shown read-only when at least one error row was
							' placed in the grid, and hidden when every one was listed as missing.
							' For example, three error rows with one missing gives 3 > 1, so the
							' button shows; three with three missing gives 3 > 3 false, so it is
							' hidden.
							If .StocktakeAssetAuditGrid.ErrorData.Rows.Count > errorDeletedRowIDs.Count Then
								Fields.StocktakeAssetAuditGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.StocktakeAssetAuditGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							' Merged rows still hold unsaved changes, so the grid stays dirty and
							' the next save retries them.
							.StocktakeAssetAuditGrid.IsDirty = True
						Else
							Fields.StocktakeAssetAuditGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							' A clean load has nothing pending for save.
							.StocktakeAssetAuditGrid.IsDirty = False
						End If
						' Cleared after merging so the same errors are not merged again on the
						' next refresh.
						.StocktakeAssetAuditGrid.ErrorData = Nothing

						.StocktakeAssetAuditGrid.RefreshGrid(gridData)
						' Design permission is set ReadWrite only after the data is bound.
						.StocktakeAssetAuditGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
					Else
						' With no stocktake there are no child rows, so the grid is hidden rather
						' than shown empty.
						.StocktakeAssetAuditGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If
					' Runs on both branches so the hidden or read-write state actually takes
					' effect.
					.StocktakeAssetAuditGrid.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As ScreenDataException
				' A ScreenDataException hands over its parameter text and user message; any other
				' exception is passed on its own.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Checked in Finally, so an abort state set by this method or already set
				' beforehand brings up the critical-error handling.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Follows the shared grid refresh pattern, keyed on StocktakeStockLocationID, and also
		''' loads the stock location combo data for the grid and controls whether new rows may be
		''' inserted.
		''' </summary>
		Public Sub Refresh_StocktakeStockLocationGrid()

			Try
				With _cfg.Fields
					' Combo data comes from the header location selection, so RefreshControls
					' needs to have bound LocationIDComboBox before this runs.
					RefreshGridCombos_StocktakeStockLocationGrid()
					If .StocktakeID Is Nothing = False Then
						RefreshGridCombos_StocktakeStockLocationGrid()
						' Fetches the stock location list for the whole stocktake with no further
						' filter.
						StocktakeStockLocationGrid_DATA.CacheItem = APSV.DataLayer.StocktakeStockLocation_StockLocationList.Get(.StocktakeID)
						If StocktakeStockLocationGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(StocktakeStockLocationGrid_DATA.CacheItem)
						.StocktakeStockLocationGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
						Dim gridData = StocktakeStockLocationGrid_DATA.CacheItem.Data
						With gridData
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocationGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						End With
						If .StocktakeStockLocationGrid.ErrorData Is Nothing = False Then
							Dim errorDeletedRowIDs As New List(Of String)

							For Each errorRow As DataRow In .StocktakeStockLocationGrid.ErrorData.Rows
								Dim stocktakeStockLocationID As Integer? = errorRow.Field(Of Integer?)(Fields.StocktakeStockLocationGrid_Columns.StocktakeStockLocationID.ColumnName)
								If stocktakeStockLocationID Is Nothing = False Then
									Dim sourceRows = gridData.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.StocktakeStockLocationGrid_Columns.StocktakeStockLocationID.ColumnName) = stocktakeStockLocationID).Select(Function(row) row)
									If sourceRows.Any = False Then
										Dim errorMessage As String = errorRow.Field(Of String)(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										errorDeletedRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.StocktakeStockLocationGrid_Columns.StocktakeStockLocationID.ColumnName, stocktakeStockLocationID, vbNewLine, String.Format("{0}{1}", errorMessage.Substring(errorMessage.IndexOf("*"c)), vbNewLine) & ""))
									Else
										gridData.Rows(gridData.Rows.IndexOf(sourceRows(0))).ItemArray = errorRow.ItemArray
									End If
								Else
									' Handle new-row errors, add to top of grid data:
									Dim newRow As DataRow = gridData.NewRow
									newRow.ItemArray = errorRow.ItemArray

									gridData.Rows.InsertAt(newRow, 0)
								End If
							Next errorRow
							If errorDeletedRowIDs.Count > 0 Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorDeletedRowIDs.ToArray)))
							End If
							If .StocktakeStockLocationGrid.ErrorData.Rows.Count > errorDeletedRowIDs.Count Then
								Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							' While error rows are on show, inserting new rows is turned off; a
							' clean load below turns it back on.
							.StocktakeStockLocationGrid.IsInsertable = False
							.StocktakeStockLocationGrid.IsDirty = True
						Else
							Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.StocktakeStockLocationGrid.IsInsertable = True
							.StocktakeStockLocationGrid.IsDirty = False
						End If
						.StocktakeStockLocationGrid.ErrorData = Nothing

						.StocktakeStockLocationGrid.RefreshGrid(gridData)
						.StocktakeStockLocationGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
					Else
						.StocktakeStockLocationGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If
					.StocktakeStockLocationGrid.ControlPermissions.ApplyPermissionType()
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

		''' <summary>
		''' Follows the shared grid refresh pattern for stock cage locations, with IsInsertable
		''' turned off while error rows are displayed; the fetch passes Nothing as its first
		''' argument and the StocktakeID as its second.
		''' </summary>
		Public Sub Refresh_StocktakeStockLocation_StockCageGrid()

			Try
				With _cfg.Fields
					If .StocktakeID Is Nothing = False Then
						StocktakeStockLocation_StockCageGrid_DATA.CacheItem = APSV.DataLayer.StocktakeStockLocation_StockCageList.Get(Nothing, .StocktakeID)
						If StocktakeStockLocation_StockCageGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(StocktakeStockLocation_StockCageGrid_DATA.CacheItem)
						.StocktakeStockLocation_StockCageGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
						Dim gridData = StocktakeStockLocation_StockCageGrid_DATA.CacheItem.Data
						With gridData
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						End With
						If .StocktakeStockLocation_StockCageGrid.ErrorData Is Nothing = False Then
							Dim errorDeletedRowIDs As New List(Of String)

							For Each errorRow As DataRow In .StocktakeStockLocation_StockCageGrid.ErrorData.Rows
								' Error rows are matched on StocktakeStockLocationID, the key this
								' grid's delete call also uses.
								Dim stocktakeStockLocationID As Integer? = errorRow.Field(Of Integer?)(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID.ColumnName)
								If stocktakeStockLocationID Is Nothing = False Then
									Dim sourceRows = gridData.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID.ColumnName) = stocktakeStockLocationID).Select(Function(row) row)
									If sourceRows.Any = False Then
										Dim errorMessage As String = errorRow.Field(Of String)(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										errorDeletedRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID.ColumnName, stocktakeStockLocationID, vbNewLine, String.Format("{0}{1}", errorMessage.Substring(errorMessage.IndexOf("*"c)), vbNewLine) & ""))
									Else
										gridData.Rows(gridData.Rows.IndexOf(sourceRows(0))).ItemArray = errorRow.ItemArray
									End If
								Else
									' Handle new-row errors, add to top of grid data:
									Dim newRow As DataRow = gridData.NewRow
									newRow.ItemArray = errorRow.ItemArray

									gridData.Rows.InsertAt(newRow, 0)
								End If
							Next errorRow
							If errorDeletedRowIDs.Count > 0 Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorDeletedRowIDs.ToArray)))
							End If
							If .StocktakeStockLocation_StockCageGrid.ErrorData.Rows.Count > errorDeletedRowIDs.Count Then
								Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							' Same insert rule as the stock location grid: no new rows while
							' merged errors are present.
							.StocktakeStockLocation_StockCageGrid.IsInsertable = False
							.StocktakeStockLocation_StockCageGrid.IsDirty = True
						Else
							Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.StocktakeStockLocation_StockCageGrid.IsInsertable = True
							.StocktakeStockLocation_StockCageGrid.IsDirty = False
						End If
						.StocktakeStockLocation_StockCageGrid.ErrorData = Nothing

						.StocktakeStockLocation_StockCageGrid.RefreshGrid(gridData)
						.StocktakeStockLocation_StockCageGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
					Else
						.StocktakeStockLocation_StockCageGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If
					.StocktakeStockLocation_StockCageGrid.ControlPermissions.ApplyPermissionType()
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

		''' <summary>
		''' Follows the shared grid refresh pattern for dispatch pallet locations, with the same
		''' IsInsertable handling and key as the stock cage grid.
		''' </summary>
		Public Sub Refresh_StocktakeStockLocation_DispatchPalletGrid()

			Try
				With _cfg.Fields
					If .StocktakeID Is Nothing = False Then
						' Fetched with Nothing as the first argument and the StocktakeID as the
						' second, the same shape as the stock cage fetch.
						StocktakeStockLocation_DispatchPalletGrid_DATA.CacheItem = APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.Get(Nothing, .StocktakeID)
						If StocktakeStockLocation_DispatchPalletGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(StocktakeStockLocation_DispatchPalletGrid_DATA.CacheItem)
						.StocktakeStockLocation_DispatchPalletGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
						Dim gridData = StocktakeStockLocation_DispatchPalletGrid_DATA.CacheItem.Data
						With gridData
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						End With
						If .StocktakeStockLocation_DispatchPalletGrid.ErrorData Is Nothing = False Then
							Dim errorDeletedRowIDs As New List(Of String)

							For Each errorRow As DataRow In .StocktakeStockLocation_DispatchPalletGrid.ErrorData.Rows
								Dim stocktakeStockLocationID As Integer? = errorRow.Field(Of Integer?)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeStockLocationID.ColumnName)
								If stocktakeStockLocationID Is Nothing = False Then
									Dim sourceRows = gridData.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeStockLocationID.ColumnName) = stocktakeStockLocationID).Select(Function(row) row)
									If sourceRows.Any = False Then
										Dim errorMessage As String = errorRow.Field(Of String)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										errorDeletedRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeStockLocationID.ColumnName, stocktakeStockLocationID, vbNewLine, String.Format("{0}{1}", errorMessage.Substring(errorMessage.IndexOf("*"c)), vbNewLine) & ""))
									Else
										gridData.Rows(gridData.Rows.IndexOf(sourceRows(0))).ItemArray = errorRow.ItemArray
									End If
								Else
									' Handle new-row errors, add to top of grid data:
									Dim newRow As DataRow = gridData.NewRow
									newRow.ItemArray = errorRow.ItemArray

									gridData.Rows.InsertAt(newRow, 0)
								End If
							Next errorRow
							If errorDeletedRowIDs.Count > 0 Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorDeletedRowIDs.ToArray)))
							End If
							If .StocktakeStockLocation_DispatchPalletGrid.ErrorData.Rows.Count > errorDeletedRowIDs.Count Then
								Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							' Inserting is off while error rows are shown and back on for a clean
							' load.
							.StocktakeStockLocation_DispatchPalletGrid.IsInsertable = False
							.StocktakeStockLocation_DispatchPalletGrid.IsDirty = True
						Else
							Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.StocktakeStockLocation_DispatchPalletGrid.IsInsertable = True
							.StocktakeStockLocation_DispatchPalletGrid.IsDirty = False
						End If
						.StocktakeStockLocation_DispatchPalletGrid.ErrorData = Nothing

						.StocktakeStockLocation_DispatchPalletGrid.RefreshGrid(gridData)
						.StocktakeStockLocation_DispatchPalletGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
					Else
						.StocktakeStockLocation_DispatchPalletGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If
					.StocktakeStockLocation_DispatchPalletGrid.ControlPermissions.ApplyPermissionType()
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

		''' <summary>
		''' Follows the shared grid refresh pattern, but the fetch also takes the item tab's stock
		''' location and status filter selections, so RefreshTabFilters_StocktakeItemTab needs to
		''' have set those combos for the filters to apply; whatever they hold at call time is
		''' passed.
		''' </summary>
		Public Sub Refresh_StocktakeItemGrid()

			Try
				With _cfg.Fields
					If .StocktakeID Is Nothing = False Then
						' The location and status filters go in the third and fifth positions; an
						' empty selection is passed on as Nothing.
						StocktakeItemGrid_DATA.CacheItem = APSV.DataLayer.StocktakeItem_FullList.Get(False, False, .StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue, Nothing, .StocktakeItem_StocktakeItemStatusIDFilterComboBox.SelectedValue, .StocktakeID, False, False)
						If StocktakeItemGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(StocktakeItemGrid_DATA.CacheItem)
						.StocktakeItemGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
						Dim gridData = StocktakeItemGrid_DATA.CacheItem.Data
						With gridData
							.Columns.Add(New DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							.Columns.Add(New DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						End With
						If .StocktakeItemGrid.ErrorData Is Nothing = False Then
							Dim errorDeletedRowIDs As New List(Of String)

							For Each errorRow As DataRow In .StocktakeItemGrid.ErrorData.Rows
								' Error rows are matched on CompositeStocktakeItemID rather than a
								' plain item ID.
								Dim stocktakeItemID As Integer? = errorRow.Field(Of Integer?)(Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID.ColumnName)
								If stocktakeItemID Is Nothing = False Then
									Dim sourceRows = gridData.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID.ColumnName) = stocktakeItemID).Select(Function(row) row)
									If sourceRows.Any = False Then
										Dim errorMessage As String = errorRow.Field(Of String)(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										errorDeletedRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID.ColumnName, stocktakeItemID, vbNewLine, String.Format("{0}{1}", errorMessage.Substring(errorMessage.IndexOf("*"c)), vbNewLine) & ""))
									Else
										gridData.Rows(gridData.Rows.IndexOf(sourceRows(0))).ItemArray = errorRow.ItemArray
									End If
								Else
									' Handle new-row errors, add to top of grid data:
									Dim newRow As DataRow = gridData.NewRow
									newRow.ItemArray = errorRow.ItemArray

									gridData.Rows.InsertAt(newRow, 0)
								End If
							Next errorRow
							If errorDeletedRowIDs.Count > 0 Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorDeletedRowIDs.ToArray)))
							End If
							If .StocktakeItemGrid.ErrorData.Rows.Count > errorDeletedRowIDs.Count Then
								Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							.StocktakeItemGrid.IsDirty = True
						Else
							Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.StocktakeItemGrid.IsDirty = False
						End If
						.StocktakeItemGrid.ErrorData = Nothing

						.StocktakeItemGrid.RefreshGrid(gridData)
						.StocktakeItemGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
					Else
						.StocktakeItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If
					.StocktakeItemGrid.ControlPermissions.ApplyPermissionType()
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

		''' <summary>
		''' Follows the shared grid refresh pattern, filtered by the asset tab's stock location and
		''' status combos, which RefreshTabFilters_StocktakeAssetTab fills.
		''' </summary>
		Public Sub Refresh_StocktakeAssetGrid()

			Try
				With _cfg.Fields
					If .StocktakeID Is Nothing = False Then
						' Here the StocktakeID is the fourth argument and the status filter the
						' fifth, an order that differs from the item list fetch.
						StocktakeAssetGrid_DATA.CacheItem = APSV.DataLayer.StocktakeAsset_FullList.Get(False, False, .StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue, .StocktakeID, .StocktakeAsset_StocktakeItemStatusIDFilterComboBox.SelectedValue, Nothing)
						If StocktakeAssetGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(StocktakeAssetGrid_DATA.CacheItem)
						.StocktakeAssetGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
						Dim gridData = StocktakeAssetGrid_DATA.CacheItem.Data
						With gridData
							.Columns.Add(New DataColumn(Fields.StocktakeAssetGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							.Columns.Add(New DataColumn(Fields.StocktakeAssetGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						End With
						If .StocktakeAssetGrid.ErrorData Is Nothing = False Then
							Dim errorDeletedRowIDs As New List(Of String)

							For Each errorRow As DataRow In .StocktakeAssetGrid.ErrorData.Rows
								' Error rows are matched on CompositeStocktakeAssetID.
								Dim stocktakeAssetID As Integer? = errorRow.Field(Of Integer?)(Fields.StocktakeAssetGrid_Columns.CompositeStocktakeAssetID.ColumnName)
								If stocktakeAssetID Is Nothing = False Then
									Dim sourceRows = gridData.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.StocktakeAssetGrid_Columns.CompositeStocktakeAssetID.ColumnName) = stocktakeAssetID).Select(Function(row) row)
									If sourceRows.Any = False Then
										Dim errorMessage As String = errorRow.Field(Of String)(Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										errorDeletedRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.StocktakeAssetGrid_Columns.CompositeStocktakeAssetID.ColumnName, stocktakeAssetID, vbNewLine, String.Format("{0}{1}", errorMessage.Substring(errorMessage.IndexOf("*"c)), vbNewLine) & ""))
									Else
										gridData.Rows(gridData.Rows.IndexOf(sourceRows(0))).ItemArray = errorRow.ItemArray
									End If
								Else
									' Handle new-row errors, add to top of grid data:
									Dim newRow As DataRow = gridData.NewRow
									newRow.ItemArray = errorRow.ItemArray

									gridData.Rows.InsertAt(newRow, 0)
								End If
							Next errorRow
							If errorDeletedRowIDs.Count > 0 Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorDeletedRowIDs.ToArray)))
							End If
							If .StocktakeAssetGrid.ErrorData.Rows.Count > errorDeletedRowIDs.Count Then
								Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							.StocktakeAssetGrid.IsDirty = True
						Else
							Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.StocktakeAssetGrid.IsDirty = False
						End If
						.StocktakeAssetGrid.ErrorData = Nothing

						.StocktakeAssetGrid.RefreshGrid(gridData)
						.StocktakeAssetGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
					Else
						.StocktakeAssetGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If
					.StocktakeAssetGrid.ControlPermissions.ApplyPermissionType()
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

		''' <summary>
		''' Follows the shared grid refresh pattern for movements, filtered by the movement tab's
		''' stock location combo, which RefreshTabFilters_MovementTab sets.
		''' </summary>
		Public Sub Refresh_MovementGrid()

			Try
				With _cfg.Fields
					If .StocktakeID Is Nothing = False Then
						MovementGrid_DATA.CacheItem = APSV.DataLayer.Movement_StocktakeList.Get(.StocktakeID, .Movement_StocktakeStockLocationIDFilterComboBox.SelectedValue)
						If MovementGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(MovementGrid_DATA.CacheItem)
						.MovementGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
						Dim gridData = MovementGrid_DATA.CacheItem.Data
						With gridData
							.Columns.Add(New DataColumn(Fields.MovementGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							.Columns.Add(New DataColumn(Fields.MovementGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.MovementGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.MovementGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.MovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						End With
						If .MovementGrid.ErrorData Is Nothing = False Then
							Dim errorDeletedRowIDs As New List(Of String)

							For Each errorRow As DataRow In .MovementGrid.ErrorData.Rows
								' Error rows are matched on MovementID.
								Dim movementID As Integer? = errorRow.Field(Of Integer?)(Fields.MovementGrid_Columns.MovementID.ColumnName)
								If movementID Is Nothing = False Then
									Dim sourceRows = gridData.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.MovementGrid_Columns.MovementID.ColumnName) = movementID).Select(Function(row) row)
									If sourceRows.Any = False Then
										Dim errorMessage As String = errorRow.Field(Of String)(Fields.MovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										errorDeletedRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.MovementGrid_Columns.MovementID.ColumnName, movementID, vbNewLine, String.Format("{0}{1}", errorMessage.Substring(errorMessage.IndexOf("*"c)), vbNewLine) & ""))
									Else
										gridData.Rows(gridData.Rows.IndexOf(sourceRows(0))).ItemArray = errorRow.ItemArray
									End If
								Else
									' Handle new-row errors, add to top of grid data:
									Dim newRow As DataRow = gridData.NewRow
									newRow.ItemArray = errorRow.ItemArray

									gridData.Rows.InsertAt(newRow, 0)
								End If
							Next errorRow
							If errorDeletedRowIDs.Count > 0 Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorDeletedRowIDs.ToArray)))
							End If
							If .MovementGrid.ErrorData.Rows.Count > errorDeletedRowIDs.Count Then
								Fields.MovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.MovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							.MovementGrid.IsDirty = True
						Else
							Fields.MovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.MovementGrid.IsDirty = False
						End If
						.MovementGrid.ErrorData = Nothing

						.MovementGrid.RefreshGrid(gridData)
						.MovementGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
					Else
						.MovementGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If
					.MovementGrid.ControlPermissions.ApplyPermissionType()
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

		''' <summary>
		''' Follows the shared grid refresh pattern, filtered by the stock location movement tab's
		''' location combo, and also matches error rows on MovementID.
		''' </summary>
		Public Sub Refresh_StockLocationMovementGrid()

			Try
				With _cfg.Fields
					If .StocktakeID Is Nothing = False Then
						' The StocktakeID and the tab's selected location are passed in that
						' order.
						StockLocationMovementGrid_DATA.CacheItem = APSV.DataLayer.StockLocationMovement_StocktakeList.Get(.StocktakeID, .StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValue)
						If StockLocationMovementGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(StockLocationMovementGrid_DATA.CacheItem)
						.StockLocationMovementGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
						Dim gridData = StockLocationMovementGrid_DATA.CacheItem.Data
						With gridData
							.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						End With
						If .StockLocationMovementGrid.ErrorData Is Nothing = False Then
							Dim errorDeletedRowIDs As New List(Of String)

							For Each errorRow As DataRow In .StockLocationMovementGrid.ErrorData.Rows
								Dim movementID As Integer? = errorRow.Field(Of Integer?)(Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName)
								If movementID Is Nothing = False Then
									Dim sourceRows = gridData.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName) = movementID).Select(Function(row) row)
									If sourceRows.Any = False Then
										Dim errorMessage As String = errorRow.Field(Of String)(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										errorDeletedRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName, movementID, vbNewLine, String.Format("{0}{1}", errorMessage.Substring(errorMessage.IndexOf("*"c)), vbNewLine) & ""))
									Else
										gridData.Rows(gridData.Rows.IndexOf(sourceRows(0))).ItemArray = errorRow.ItemArray
									End If
								Else
									' Handle new-row errors, add to top of grid data:
									Dim newRow As DataRow = gridData.NewRow
									newRow.ItemArray = errorRow.ItemArray

									gridData.Rows.InsertAt(newRow, 0)
								End If
							Next errorRow
							If errorDeletedRowIDs.Count > 0 Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorDeletedRowIDs.ToArray)))
							End If
							If .StockLocationMovementGrid.ErrorData.Rows.Count > errorDeletedRowIDs.Count Then
								Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							.StockLocationMovementGrid.IsDirty = True
						Else
							Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.StockLocationMovementGrid.IsDirty = False
						End If
						.StockLocationMovementGrid.ErrorData = Nothing

						.StockLocationMovementGrid.RefreshGrid(gridData)
						.StockLocationMovementGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
					Else
						.StockLocationMovementGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If
					.StockLocationMovementGrid.ControlPermissions.ApplyPermissionType()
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

		''' <summary>
		''' Loads the stock location choices for the grid's StockLocationID column from the header
		''' location. With no location selected no fetch is made, and the grid gets whatever list is
		''' already cached, which is Nothing if none was ever loaded.
		''' </summary>
		Private Sub RefreshGridCombos_StocktakeStockLocationGrid()
			With _cfg.Fields
				If .LocationIDComboBox.SelectedValue Is Nothing = False Then
					' Filtered by the selected LocationID; the other arguments are fixed.
					StocktakeStockLocationGrid_DATA.StockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDComboBox.SelectedValue, Nothing, True, Nothing, Nothing)
					' This throw is not caught here; Refresh_StocktakeStockLocationGrid catches it
					' and marks the screen for abort.
					If StocktakeStockLocationGrid_DATA.StockLocationID_CACHEITEM.Success = False Then Throw New ScreenDataException(StocktakeStockLocationGrid_DATA.StockLocationID_CACHEITEM)
				End If
				' The null-conditional passes Nothing instead of failing when the cache item has
				' never been set.
				.StocktakeStockLocationGrid.SetComboData(Fields.StocktakeStockLocationGrid_Columns.StockLocationID, StocktakeStockLocationGrid_DATA.StockLocationID_CACHEITEM?.Data)
			End With
		End Sub

		''' <summary>
		''' Fills the item tab's stock location and status filters. The location is chosen in order:
		''' the spawn parameter on the tab's first setup, otherwise the location shared through
		''' FilterAutoPopulateHelper, and if neither leaves a selection, the first item. The chosen
		''' value is written back to the helper so other tabs start on the same location.
		''' </summary>
		Public Sub RefreshTabFilters_StocktakeItemTab()

			Try
				With _cfg.Fields
					' Lists the stock locations belonging to this stocktake; the first argument is
					' omitted.
					TAB_STOCKTAKEITEM_FILTER_DATA.StocktakeStockLocationID_CACHEITEM = APSV.DataLayer.StocktakeStockLocation_SimpleList.Get(, .StocktakeID)
					If TAB_STOCKTAKEITEM_FILTER_DATA.StocktakeStockLocationID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_STOCKTAKEITEM_FILTER_DATA.StocktakeStockLocationID_CACHEITEM)

					' Only the Initialize call is wrapped in the suppression flag; the
					' SelectedValue assignments below happen after it is cleared.
					WFSV.IsSuppressEvents = True
					.StocktakeItem_StocktakeStockLocationIDFilterComboBox.Initialize(TAB_STOCKTAKEITEM_FILTER_DATA.StocktakeStockLocationID_CACHEITEM.Data, StocktakeStockLocation_SimpleList.Fields.STOCKTAKESTOCKLOCATIONID, StocktakeStockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
					WFSV.IsSuppressEvents = False
					' With no spawn parameter the shared location is used. For example, if another
					' tab last stored 7, this combo is set to 7.
					If _cfg.SpawnParameters.StocktakeItem_StocktakeStockLocationID Is Nothing Then
						.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.StocktakeStockLocationID
					End If
					' The spawn parameter wins only until the tab is marked initialised; after
					' that, refreshes keep the current selection.
					If _cfg.SpawnParameters.StocktakeItem_StocktakeStockLocationID Is Nothing = False AndAlso
							_cfg.StocktakeItemTab_IsInitialised = False Then

						.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StocktakeItem_StocktakeStockLocationID
					End If
					' Falls back to the first item when neither source left anything selected.
					If .StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue Is Nothing Then
						.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectFirstItem()
					End If
					If .StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue Is Nothing = False Then
						' Stores the final choice so the asset and movement tabs pick up the same
						' location.
						FilterAutoPopulateHelper.StocktakeStockLocationID = .StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue
					End If
					' Status choices for items are fetched with flags True, False, True; the asset
					' tab uses True, True, False, so the two status lists can differ.
					TAB_STOCKTAKEITEM_FILTER_DATA.StocktakeItemStatusID_CACHEITEM = APSV.DataLayer.StocktakeItemStatus.Get(, True, False, True)
					If TAB_STOCKTAKEITEM_FILTER_DATA.StocktakeItemStatusID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_STOCKTAKEITEM_FILTER_DATA.StocktakeItemStatusID_CACHEITEM)

					WFSV.IsSuppressEvents = True
					' No status is selected by this method, so the item grid fetch receives
					' whatever the combo holds after Initialize.
					.StocktakeItem_StocktakeItemStatusIDFilterComboBox.Initialize(TAB_STOCKTAKEITEM_FILTER_DATA.StocktakeItemStatusID_CACHEITEM.Data, StocktakeItemStatus.Fields.STOCKTAKEITEMSTATUSID, StocktakeItemStatus.Fields.STOCKTAKEITEMSTATUSNAME)
					WFSV.IsSuppressEvents = False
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

		''' <summary>
		''' Same selection order as the item tab, using the asset tab's own spawn parameter and
		''' initialised flag, and writing the result back to FilterAutoPopulateHelper.
		''' </summary>
		Public Sub RefreshTabFilters_StocktakeAssetTab()

			Try
				With _cfg.Fields
					TAB_STOCKTAKEASSET_FILTER_DATA.StocktakeStockLocationID_CACHEITEM = APSV.DataLayer.StocktakeStockLocation_SimpleList.Get(, .StocktakeID)
					If TAB_STOCKTAKEASSET_FILTER_DATA.StocktakeStockLocationID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_STOCKTAKEASSET_FILTER_DATA.StocktakeStockLocationID_CACHEITEM)

					WFSV.IsSuppressEvents = True
					.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.Initialize(TAB_STOCKTAKEASSET_FILTER_DATA.StocktakeStockLocationID_CACHEITEM.Data, StocktakeStockLocation_SimpleList.Fields.STOCKTAKESTOCKLOCATIONID, StocktakeStockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
					WFSV.IsSuppressEvents = False
					If _cfg.SpawnParameters.StocktakeAsset_StocktakeStockLocationID Is Nothing Then
						.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.StocktakeStockLocationID
					End If
					' The spawn parameter applies only before the asset tab is initialised.
					If _cfg.SpawnParameters.StocktakeAsset_StocktakeStockLocationID Is Nothing = False AndAlso
							_cfg.StocktakeAssetTab_IsInitialised = False Then

						.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StocktakeAsset_StocktakeStockLocationID
					End If
					If .StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue Is Nothing Then
						.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectFirstItem()
					End If
					If .StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue Is Nothing = False Then
						FilterAutoPopulateHelper.StocktakeStockLocationID = .StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue
					End If
					' Status list for assets, fetched with a different flag set from the item
					' tab's.
					TAB_STOCKTAKEASSET_FILTER_DATA.StocktakeItemStatusID_CACHEITEM = APSV.DataLayer.StocktakeItemStatus.Get(, True, True, False)
					If TAB_STOCKTAKEASSET_FILTER_DATA.StocktakeItemStatusID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_STOCKTAKEASSET_FILTER_DATA.StocktakeItemStatusID_CACHEITEM)

					WFSV.IsSuppressEvents = True
					.StocktakeAsset_StocktakeItemStatusIDFilterComboBox.Initialize(TAB_STOCKTAKEASSET_FILTER_DATA.StocktakeItemStatusID_CACHEITEM.Data, StocktakeItemStatus.Fields.STOCKTAKEITEMSTATUSID, StocktakeItemStatus.Fields.STOCKTAKEITEMSTATUSNAME)
					WFSV.IsSuppressEvents = False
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

		''' <summary>
		''' Fills the movement tab's location filter. There is no spawn parameter here: the shared
		''' FilterAutoPopulateHelper value is applied directly, with the first item as fallback, and
		''' the result is stored back for the other tabs.
		''' </summary>
		Public Sub RefreshTabFilters_MovementTab()

			Try
				With _cfg.Fields
					TAB_MOVEMENT_FILTER_DATA.StocktakeStockLocationID_CACHEITEM = APSV.DataLayer.StocktakeStockLocation_SimpleList.Get(, .StocktakeID)
					If TAB_MOVEMENT_FILTER_DATA.StocktakeStockLocationID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_MOVEMENT_FILTER_DATA.StocktakeStockLocationID_CACHEITEM)

					WFSV.IsSuppressEvents = True
					.Movement_StocktakeStockLocationIDFilterComboBox.Initialize(TAB_MOVEMENT_FILTER_DATA.StocktakeStockLocationID_CACHEITEM.Data, StocktakeStockLocation_SimpleList.Fields.STOCKTAKESTOCKLOCATIONID, StocktakeStockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
					WFSV.IsSuppressEvents = False
					' The stored location is applied on every refresh, so moving between tabs
					' keeps the same location selected when this stocktake lists it.
					.Movement_StocktakeStockLocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.StocktakeStockLocationID
					If .Movement_StocktakeStockLocationIDFilterComboBox.SelectedValue Is Nothing Then
						.Movement_StocktakeStockLocationIDFilterComboBox.SelectFirstItem()
					End If
					If .Movement_StocktakeStockLocationIDFilterComboBox.SelectedValue Is Nothing = False Then
						FilterAutoPopulateHelper.StocktakeStockLocationID = .Movement_StocktakeStockLocationIDFilterComboBox.SelectedValue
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

		''' <summary>
		''' Same as the movement tab filter, for the stock location movement tab's combo and the
		''' shared location value.
		''' </summary>
		Public Sub RefreshTabFilters_StockLocationMovementTab()

			Try
				With _cfg.Fields
					TAB_STOCKLOCATIONMOVEMENT_FILTER_DATA.StocktakeStockLocationID_CACHEITEM = APSV.DataLayer.StocktakeStockLocation_SimpleList.Get(, .StocktakeID)
					If TAB_STOCKLOCATIONMOVEMENT_FILTER_DATA.StocktakeStockLocationID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_STOCKLOCATIONMOVEMENT_FILTER_DATA.StocktakeStockLocationID_CACHEITEM)

					WFSV.IsSuppressEvents = True
					.StockLocationMovement_StocktakeStockLocationIDFilterComboBox.Initialize(TAB_STOCKLOCATIONMOVEMENT_FILTER_DATA.StocktakeStockLocationID_CACHEITEM.Data, StocktakeStockLocation_SimpleList.Fields.STOCKTAKESTOCKLOCATIONID, StocktakeStockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
					WFSV.IsSuppressEvents = False
					' The shared location is applied directly, with the first item as fallback
					' below.
					.StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.StocktakeStockLocationID
					If .StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValue Is Nothing Then
						.StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectFirstItem()
					End If
					If .StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValue Is Nothing = False Then
						FilterAutoPopulateHelper.StocktakeStockLocationID = .StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValue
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

#Region "Tab Methods"

		''' <summary>
		''' Makes no checks on the item tab filters and returns True for any selection.
		''' </summary>
		Public Function StocktakeItemTabFilters_IsValid() As Boolean
			With _cfg.Fields
			End With
			Return True
		End Function

		''' <summary>
		''' Returns True for any asset tab filter selection.
		''' </summary>
		Public Function StocktakeAssetTabFilters_IsValid() As Boolean
			With _cfg.Fields
			End With
			Return True
		End Function

		''' <summary>
		''' Returns True for any movement tab filter selection.
		''' </summary>
		Public Function MovementTabFilters_IsValid() As Boolean
			With _cfg.Fields
			End With
			Return True
		End Function

		''' <summary>
		''' Returns True for any stock location movement tab filter selection.
		''' </summary>
		Public Function StockLocationMovementTabFilters_IsValid() As Boolean
			With _cfg.Fields
			End With
			Return True
		End Function

#End Region 'Tab Methods

#Region "Save Data"

		''' <summary>
		''' Returns the full name that RefreshControls read from the stocktake row; for a new
		''' stocktake this is Nothing until a save and refresh load a row.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			With _cfg.Fields
				Return .StocktakeFullName
			End With
		End Function

		''' <summary>
		''' Any messages collected in the list are shown together, one per line, and any message
		''' makes the function return False so the save does not go ahead; an empty list returns
		''' True.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			Dim errors As New List(Of String)

			With _cfg.Fields
			End With
			If errors.Count > 0 Then MessageBoxHelper.ShowOK(Join(errors.ToArray, vbNewLine))

			Return errors.Count = 0
		End Function

		''' <summary>
		''' Saves the header from the location, type and client combos. StocktakeID is Nothing for a
		''' new stocktake, and on success the returned ID replaces it, so the next RefreshControls
		''' and grid refreshes load the saved record instead of hiding the grids. On failure the
		''' message is shown, and errors other than validation errors are also logged.
		''' </summary>
		Public Function Main_Save() As Boolean
			With _cfg.Fields
				Dim stockTakeProc As ProcResult = APSV.DataLayer.StockTake.Save(.LocationIDComboBox.SelectedValue, .StocktakeID, .StockTakeTypeIDComboBox.SelectedValue, .ConsignmentClientIDComboBox.SelectedValue)
				If stockTakeProc.Success Then
					' Storing ReturnValue here is what turns a new screen into one bound to an
					' existing stocktake.
					.StocktakeID = stockTakeProc.ReturnValue
					Me.IsDirty = False
				Else
					If stockTakeProc.IsNotValidation Then MainForm.LogScreenProcResultError(stockTakeProc)
					MessageBoxHelper.ShowOK(stockTakeProc.UserErrorMessage())
				End If
				' Copied on success and failure alike, so the configuration always reflects the
				' latest save attempt.
				_cfg.HasRowVersionValidation = stockTakeProc.HasRowVersionValidation
				Return stockTakeProc.Success
			End With
		End Function

		''' <summary>
		''' Runs only when the grid is dirty, with counts reset first. Rows marked deleted are
		''' deleted first, then rows marked changed and not deleted are saved, so a row both edited
		''' and deleted gets only the delete. For example, A deleted, B changed, and C changed and
		''' deleted gives Delete(A), Delete(C), Save(B). The result is the grid's IsSuccess.
		''' </summary>
		Public Function StocktakeStockLocationGrid_Save() As Boolean
			With _cfg.Fields
				If .StocktakeStockLocationGrid.IsDirty Then
					.StocktakeStockLocationGrid.ResetCounts()
					' Picks rows whose IsDeleted helper column is True; these columns exist
					' because the refresh appended them.
					For Each deletedGridRow As DataRow In From deletedRow In .StocktakeStockLocationGrid.Data Where deletedRow.Field(Of Boolean?)(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ISDELETED.ColumnName) Select deletedRow
						' Deletes by the row's STOCKTAKESTOCKLOCATIONID.
						Dim proc As ProcResult = APSV.DataLayer.StocktakeStockLocation.Delete(deletedGridRow.Field(Of Integer?)(StocktakeStockLocation_StockLocationList.Fields.STOCKTAKESTOCKLOCATIONID))
						If proc.Success = False Then
							If proc.IsNotValidation Then MainForm.LogScreenProcResultError(proc)
							' The error text and flag are written onto the grid row itself before
							' it is copied, so the copy in ErrorData carries them into the next
							' refresh.
							deletedGridRow.SetField(Of String)(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORTEXT.ColumnName, proc.UserErrorMessage)
							deletedGridRow.SetField(Of Boolean)(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
							' ErrorData is created on the first failure as a schema-only clone of
							' Data, which is why the ItemArray copies in the refresh line up by
							' position.
							If .StocktakeStockLocationGrid.ErrorData Is Nothing Then .StocktakeStockLocationGrid.ErrorData = .StocktakeStockLocationGrid.Data.Clone
							' ImportRow copies the failed row into ErrorData, where the next
							' Refresh_StocktakeStockLocationGrid merges it back into the fetched
							' data.
							.StocktakeStockLocationGrid.ErrorData.ImportRow(deletedGridRow)
							.StocktakeStockLocationGrid.ErrorCount += 1
						Else
							.StocktakeStockLocationGrid.SuccessCount += 1
						End If
					Next deletedGridRow

					' The not-deleted condition keeps rows that were already sent to Delete from
					' being saved as well.
					For Each changedGridRow As DataRow In From changedRow In .StocktakeStockLocationGrid.Data Where changedRow.Field(Of Boolean?)(Fields.StocktakeStockLocationGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not changedRow.Field(Of Boolean?)(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ISDELETED.ColumnName) Select changedRow
						' Saves with the stock location ID, stocktake ID and stocktake stock
						' location ID, in that order.
						Dim proc As ProcResult = APSV.DataLayer.StocktakeStockLocation_StockLocation.Save(changedGridRow.Field(Of Integer?)(StocktakeStockLocation_StockLocationList.Fields.STOCKLOCATIONID), changedGridRow.Field(Of Integer?)(StocktakeStockLocation_StockLocationList.Fields.STOCKTAKEID), changedGridRow.Field(Of Integer?)(StocktakeStockLocation_StockLocationList.Fields.STOCKTAKESTOCKLOCATIONID))
						If proc.Success = False Then
							If proc.IsNotValidation Then MainForm.LogScreenProcResultError(proc)
							changedGridRow.SetField(Of String)(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORTEXT.ColumnName, proc.UserErrorMessage)
							changedGridRow.SetField(Of Boolean)(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
							If .StocktakeStockLocationGrid.ErrorData Is Nothing Then .StocktakeStockLocationGrid.ErrorData = .StocktakeStockLocationGrid.Data.Clone
							.StocktakeStockLocationGrid.ErrorData.ImportRow(changedGridRow)
							.StocktakeStockLocationGrid.ErrorCount += 1
						Else
							.StocktakeStockLocationGrid.SuccessCount += 1
						End If
					Next changedGridRow
				End If
				' Reported whether or not any rows were processed; when the grid is not dirty the
				' counts were not reset by this call.
				Return .StocktakeStockLocationGrid.IsSuccess
			End With
		End Function

		''' <summary>
		''' Same delete-then-save sequence and error capture as the stock location grid save, for
		''' stock cage rows.
		''' </summary>
		Public Function StocktakeStockLocation_StockCageGrid_Save() As Boolean
			With _cfg.Fields
				If .StocktakeStockLocation_StockCageGrid.IsDirty Then
					.StocktakeStockLocation_StockCageGrid.ResetCounts()
					For Each deletedGridRow As DataRow In From deletedRow In .StocktakeStockLocation_StockCageGrid.Data Where deletedRow.Field(Of Boolean?)(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ISDELETED.ColumnName) Select deletedRow
						' Deletes go through the same StocktakeStockLocation delete call as the
						' other location grids, keyed on STOCKTAKESTOCKLOCATIONID.
						Dim proc As ProcResult = APSV.DataLayer.StocktakeStockLocation.Delete(deletedGridRow.Field(Of Integer?)(StocktakeStockLocation_StockCageList.Fields.STOCKTAKESTOCKLOCATIONID))
						If proc.Success = False Then
							If proc.IsNotValidation Then MainForm.LogScreenProcResultError(proc)
							deletedGridRow.SetField(Of String)(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, proc.UserErrorMessage)
							deletedGridRow.SetField(Of Boolean)(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
							If .StocktakeStockLocation_StockCageGrid.ErrorData Is Nothing Then .StocktakeStockLocation_StockCageGrid.ErrorData = .StocktakeStockLocation_StockCageGrid.Data.Clone
							.StocktakeStockLocation_StockCageGrid.ErrorData.ImportRow(deletedGridRow)
							.StocktakeStockLocation_StockCageGrid.ErrorCount += 1
						Else
							.StocktakeStockLocation_StockCageGrid.SuccessCount += 1
						End If
					Next deletedGridRow

					For Each changedGridRow As DataRow In From changedRow In .StocktakeStockLocation_StockCageGrid.Data Where changedRow.Field(Of Boolean?)(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not changedRow.Field(Of Boolean?)(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ISDELETED.ColumnName) Select changedRow
						' The save takes the stocktake ID, the stocktake stock location ID and the
						' stock location name as text, rather than a stock location ID.
						Dim proc As ProcResult = APSV.DataLayer.StocktakeStockLocation_StockCage.Save(changedGridRow.Field(Of Integer?)(StocktakeStockLocation_StockCageList.Fields.STOCKTAKEID), changedGridRow.Field(Of Integer?)(StocktakeStockLocation_StockCageList.Fields.STOCKTAKESTOCKLOCATIONID), changedGridRow.Field(Of String)(StocktakeStockLocation_StockCageList.Fields.STOCKLOCATIONNAME))
						If proc.Success = False Then
							If proc.IsNotValidation Then MainForm.LogScreenProcResultError(proc)
							changedGridRow.SetField(Of String)(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, proc.UserErrorMessage)
							changedGridRow.SetField(Of Boolean)(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
							If .StocktakeStockLocation_StockCageGrid.ErrorData Is Nothing Then .StocktakeStockLocation_StockCageGrid.ErrorData = .StocktakeStockLocation_StockCageGrid.Data.Clone
							.StocktakeStockLocation_StockCageGrid.ErrorData.ImportRow(changedGridRow)
							.StocktakeStockLocation_StockCageGrid.ErrorCount += 1
						Else
							.StocktakeStockLocation_StockCageGrid.SuccessCount += 1
						End If
					Next changedGridRow
				End If
				Return .StocktakeStockLocation_StockCageGrid.IsSuccess
			End With
		End Function

		''' <summary>
		''' Same delete-then-save sequence and error capture, for dispatch pallet rows.
		''' </summary>
		Public Function StocktakeStockLocation_DispatchPalletGrid_Save() As Boolean
			With _cfg.Fields
				If .StocktakeStockLocation_DispatchPalletGrid.IsDirty Then
					.StocktakeStockLocation_DispatchPalletGrid.ResetCounts()
					For Each deletedGridRow As DataRow In From deletedRow In .StocktakeStockLocation_DispatchPalletGrid.Data Where deletedRow.Field(Of Boolean?)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ISDELETED.ColumnName) Select deletedRow
						Dim proc As ProcResult = APSV.DataLayer.StocktakeStockLocation.Delete(deletedGridRow.Field(Of Integer?)(StocktakeStockLocation_DispatchPalletList.Fields.STOCKTAKESTOCKLOCATIONID))
						If proc.Success = False Then
							If proc.IsNotValidation Then MainForm.LogScreenProcResultError(proc)
							deletedGridRow.SetField(Of String)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName, proc.UserErrorMessage)
							deletedGridRow.SetField(Of Boolean)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
							If .StocktakeStockLocation_DispatchPalletGrid.ErrorData Is Nothing Then .StocktakeStockLocation_DispatchPalletGrid.ErrorData = .StocktakeStockLocation_DispatchPalletGrid.Data.Clone
							.StocktakeStockLocation_DispatchPalletGrid.ErrorData.ImportRow(deletedGridRow)
							.StocktakeStockLocation_DispatchPalletGrid.ErrorCount += 1
						Else
							.StocktakeStockLocation_DispatchPalletGrid.SuccessCount += 1
						End If
					Next deletedGridRow

					For Each changedGridRow As DataRow In From changedRow In .StocktakeStockLocation_DispatchPalletGrid.Data Where changedRow.Field(Of Boolean?)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not changedRow.Field(Of Boolean?)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ISDELETED.ColumnName) Select changedRow
						' Here the stock location name comes first, then the stocktake ID and the
						' stocktake stock location ID, an order that differs from the stock cage
						' save.
						Dim proc As ProcResult = APSV.DataLayer.StocktakeStockLocation_DispatchPallet.Save(changedGridRow.Field(Of String)(StocktakeStockLocation_DispatchPalletList.Fields.STOCKLOCATIONNAME), changedGridRow.Field(Of Integer?)(StocktakeStockLocation_DispatchPalletList.Fields.STOCKTAKEID), changedGridRow.Field(Of Integer?)(StocktakeStockLocation_DispatchPalletList.Fields.STOCKTAKESTOCKLOCATIONID))
						If proc.Success = False Then
							If proc.IsNotValidation Then MainForm.LogScreenProcResultError(proc)
							changedGridRow.SetField(Of String)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName, proc.UserErrorMessage)
							changedGridRow.SetField(Of Boolean)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
							If .StocktakeStockLocation_DispatchPalletGrid.ErrorData Is Nothing Then .StocktakeStockLocation_DispatchPalletGrid.ErrorData = .StocktakeStockLocation_DispatchPalletGrid.Data.Clone
							.StocktakeStockLocation_DispatchPalletGrid.ErrorData.ImportRow(changedGridRow)
							.StocktakeStockLocation_DispatchPalletGrid.ErrorCount += 1
						Else
							.StocktakeStockLocation_DispatchPalletGrid.SuccessCount += 1
						End If
					Next changedGridRow
				End If
				' The grid's success result is what the caller receives for this grid.
				Return .StocktakeStockLocation_DispatchPalletGrid.IsSuccess
			End With
		End Function

#End Region 'Save Data

#End Region 'Methods

	End Class

End Namespace
