' Loads and binds data for a list of sales order lines needing more work. Refresh_Grid queries the
' data layer with the current value of every filter control, appends local tracking and error
' columns, and merges back any error rows left by a failed save before passing the table to the
' grid. RefreshMainFilters fills the filter combo boxes from the data layer. Combos that depend on
' other filters are loaded only when their parent filters hold values, and the filter button is
' then enabled or hidden by Filters_IsValid. All three reach the controls through the shared
' configuration's Fields, and data layer failures become ScreenDataException.
Imports GALROREN.Common.Structures
Imports GALROREN.Common
Imports GALROREN.Common.Structures.PartNo_Description
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures.Reporting
Imports GALROREN.Common.Reporting
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.Grid


Namespace SalesOrderLine_MoreWorkReq.List

''' <summary>
''' Keeps no state of its own beyond the configuration; loaded lists and grid results go into the
''' FILTER_PANEL_DATA and Grid_DATA holders rather than into fields of this class.
''' </summary>
Public Class DataBinder
   'Declarations - 
   Private ReadOnly _cfg As Configuration


   Public Property IsDirty As Boolean = False

   ''' <summary>
   ''' The configuration supplies the Fields used by every method here, and the abort-and-close
   ''' state used by Refresh_Grid.
   ''' </summary>
   Public Sub New(configuration As Configuration)
      MyBase.New()
      _cfg = configuration
   End Sub


   ''' <summary>
   ''' Fetches grid rows for the current filters, re-applies any saved error rows, and refreshes the
   ''' grid. Every exception is caught here and routed to SetAbortAndClose. The Finally block raises
   ''' the screen critical error whenever the configuration is flagged to abort, so a failed load
   ''' never leaves a half-bound grid silently.
   ''' </summary>
   Public Sub Refresh_Grid()

      Dim FLD = _cfg.Fields

      Try


         'get data
         Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_MoreWorkReq.Get(
            FLD.AssetModelIDFilterComboBox.SelectedValue,
            FLD.AssetSerialNoFilterTextBox.Value,
            FLD.AssetTypeIDFilterComboBox.SelectedValue,
            FLD.CheckedInDateFilterDatePicker.Value,
            FLD.CompositeOwnerClientIDFilterComboBox.SelectedValue,
            FLD.ConsignmentClientIDFilterComboBox.SelectedValue,
            FLD.FilterAssetMatchTypeIDFilterComboBox.SelectedValue,
            FLD.FilterAssetStatusIDFilterComboBox.SelectedValue,
            FLD.InStockHandlingUnitStockLocationNameFilterTextBox.Value,
            FLD.InStockStockLocationNameFilterTextBox.Value,
            FLD.InStockStockLocationNoFilterTextBox.Value,
            FLD.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue,
            FLD.LocationIDFilterComboBox.SelectedValue,
            FLD.ManufacturerIDFilterComboBox.SelectedValue,
            FLD.ReturnReasonIDFilterComboBox.SelectedValue,
            FLD.ModelGroupIDFilterComboBox.SelectedValue,
            FLD.WorkflowTypeIDFilterComboBox.SelectedValue,
            FLD.ServiceContractIDFilterComboBox.SelectedValue
         )

         ' A failed fetch is turned into a ScreenDataException so the Catch below can pass its
         ' message, parameter text and user message to SetAbortAndClose.
         If Not Grid_DATA.CacheItem.Success Then
            Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
         End If

         ' The grid is switched to Enabled only after a successful fetch; on failure the method
         ' leaves before this point.
         FLD.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

         'get main grid collection
         Dim dataTable As DataTable = Grid_DATA.CacheItem.Data

         'need to add the additional columns that are not in data query
         dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
         ' These local columns must exist before error rows are copied in below, because ItemArray
         ' copies match values to columns by position and the error table carries the same column
         ' layout as the grid table.
         dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
         dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})


         'set values for the error columns
         dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
         ' Rows created later with NewRow start with an empty error text and a False error flag
         ' unless their ItemArray overwrites them.
         dataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

         'has an error occured in the SAVE step, re-apply errorData to the current grid rows (new rows do not get any changes as the save

         If FLD.Grid.ErrorData IsNot Nothing Then
            ' Only rows that already have an ID can fail to match; new unsaved rows are always
            ' inserted. The list is used for the user message and for deciding whether the error
            ' button is shown.
            Dim noMatchIDs As New List(Of String) 'cache of of any IDs that no longer exist in the grid (which can occur due to edit conflicts with other users)
            ' ErrorData holds the rows from the last failed save, with the same columns as the
            ' grid table, including the error flag and error text.
            For Each errorRow As DataRow In FLD.Grid.ErrorData.Rows

               'target the ID for the row
               Dim BUSCOL = errorRow.Field(Of Int32?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
               ' A null SalesOrderLineID marks a row that was never saved, so there is nothing in
               ' the fetched data to match it against.
               If BUSCOL.HasValue Then

                  'search the grid for that ID and add the error col values if found
                  Dim match = From row As DataRow In dataTable.Rows _
                              Where row.Field(Of Int32?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = BUSCOL _
                              Select row

                  ' The whole ItemArray of the error row is copied, not just the error columns.
                  ' The fetched row therefore takes the user's pending values along with the error
                  ' flag and text. With duplicate IDs only the first match is overwritten.
                  If match.Any Then
                     'ia a match of row ID was found - in case there are dups (which should not happen) - just transfer the error cols to the first match found
                     dataTable.Rows(dataTable.Rows.IndexOf(match(0))).ItemArray = errorRow.ItemArray
                  Else
                     'no match is a row issue - sometimes a row no longer shows in grid due to it no longer meeting filters - meaning the error cannot be displayed
                     Dim errorNofity As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                     ' Each entry holds the ID column name, the ID, a line break, then the error
                     ' text from its first '*' onward. For example, ID 42 with text "Save failed
                     ' *Qty too high" gives "<column name>: 42", a line break, "*Qty too high" and
                     ' a trailing line break.
                     noMatchIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.SalesOrderLineID.ColumnName, BUSCOL, vbCrLf, errorNofity.Substring(errorNofity.IndexOf("*"c)) & vbCrLf & ""))
                  End If

               Else
                  'new row needs to use ItemArray (with same structure) - as these are new unsaved grid rows, they will have no row changes from ItemArray, only error cols (will not be performing edit comparison too)
                  Dim newRow As DataRow = dataTable.NewRow
                  ' The error row's full ItemArray is copied into a fresh row, so the unsaved
                  ' values reappear along with the error columns.
                  newRow.ItemArray = errorRow.ItemArray
                  ' Each new row is inserted at index 0, so new rows show above fetched rows in
                  ' reverse ErrorData order. For example, error rows A then B end up as B at index
                  ' 0 and A at index 1.
                  dataTable.Rows.InsertAt(newRow, 0)
               End If
            Next

            ' A single message lists every unmatched row, so the user learns about errors that
            ' cannot be shown on any grid row.
            If noMatchIDs.Count > 0 Then

               'one or more errors did not find the matching row in the fetched grid data rows - notify user and display type of error hint
               MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, noMatchIDs.ToArray())), False)

            End If

            'Show the 'Error Data' Button if error data contains more than just those rows that match grid rows (the noMatchIDs)
            If FLD.Grid.ErrorData.Rows.Count > noMatchIDs.Count Then
               ' The button is shown when at least one error row landed in the grid. For example,
               ' 3 error rows with 1 unmatched gives 3 > 1, so it is visible; 2 error rows with
               ' both unmatched gives 2 > 2 false, so it is hidden.
               Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
            Else
               Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            End If

            ' The grid is marked dirty because the restored rows carry unsaved edits that still
            ' need saving.
            FLD.Grid.IsDirty = True
         Else

            'Hide the 'Error Data' Button, as there is no error data
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' With no error data the fetched rows match the store, so the grid starts clean.
            FLD.Grid.IsDirty = False
         End If

         'default reload data to empty
         FLD.Grid.ErrorData = Nothing
         ' Binds the table, with its added local columns and merged error rows, to the grid.
         FLD.Grid.RefreshGrid(dataTable, Nothing)

         'force the re-evaluation of menu item permissions
         FLD.Grid.ControlPermissions.ApplyPermissionType()

      Catch dex As ScreenDataException
         ' ScreenDataException carries parameter text and a user-facing message, which are passed
         ' on. Any other exception below is passed with only the exception itself.
         _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
         ' The abort state is checked on every path, including success, so the critical-error
         ' handling runs whenever the configuration is flagged to abort and close.
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try

   End Sub

   ''' <summary>
   ''' Loads every filter list and sets the dependent combos' availability from their parent
   ''' selections. This method catches nothing, so a ScreenDataException thrown here goes to the
   ''' caller. The order matters: parent combos are loaded and settled before the dependent lists
   ''' that read their values.
   ''' </summary>
   Public Sub RefreshMainFilters()

      Dim FLD = _cfg.Fields

      ' The flag is set while values and lists are changed in code, and cleared again once all
      ' filters are populated.
      WFSV.IsSuppressEvents = True

      ' On first use every filter is cleared, so the screen starts with no criteria except the
      ' remembered location applied below.
      If Not _cfg.IsInitialised Then
         FLD.AssetSerialNoFilterTextBox.Value = Nothing
         FLD.LocationIDFilterComboBox.SelectedValue = Nothing
         FLD.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
         FLD.InStockHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
         FLD.InStockStockLocationNameFilterTextBox.Value = Nothing
         FLD.InStockStockLocationNoFilterTextBox.Value = Nothing
         FLD.AssetTypeIDFilterComboBox.SelectedValue = Nothing
         FLD.AssetModelIDFilterComboBox.SelectedValue = Nothing
         FLD.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
         FLD.CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
         FLD.ServiceContractIDFilterComboBox.SelectedValue = Nothing
         FLD.WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
         FLD.ModelGroupIDFilterComboBox.SelectedValue = Nothing
         FLD.FilterAssetMatchTypeIDFilterComboBox.SelectedValue = Nothing
         FLD.FilterAssetStatusIDFilterComboBox.SelectedValue = Nothing
         FLD.ReturnReasonIDFilterComboBox.SelectedValue = Nothing
         FLD.ManufacturerIDFilterComboBox.SelectedValue = Nothing
         FLD.CheckedInDateFilterDatePicker.Value = Nothing

      End If

      ' Every list below follows the same pattern: fetch, throw ScreenDataException on failure,
      ' then bind the data to the combo using the ID and name columns.
      FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
      If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
         Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
      End If
      FLD.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)

      ' The remembered location is applied only on first use and only when the screen was not
      ' opened with a spawn call value. The combo's value is then stored back, so the helper
      ' always ends up holding the location this screen starts with.
      If Not _cfg.IsInitialised Then
         If Not _cfg.SpawnParameters.HasSpawnCallValue Then
            FLD.LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
         End If
         FilterAutoPopulateHelper.LocationID = FLD.LocationIDFilterComboBox.SelectedValue
      End If

      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
      If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then
         Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
      End If
      FLD.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)

      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
      If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
         Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
      End If
      FLD.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

      FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
      If Not FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Success Then
         Throw New ScreenDataException(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM, False, False)
      End If
      FLD.CompositeOwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Data, Client_OwnerList.Fields.CLIENTID, Client_OwnerList.Fields.CLIENTNAME)

      FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = APSV.DataLayer.WorkflowType.Get()
      If Not FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Success Then
         Throw New ScreenDataException(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM, False, False)
      End If
      FLD.WorkflowTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Data, WorkflowType.Fields.WORKFLOWTYPEID, WorkflowType.Fields.WORKFLOWTYPENAME)

      FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM = APSV.DataLayer.AssetMatchType.Get(True)
      If Not FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM.Success Then
         Throw New ScreenDataException(FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM, False, False)
      End If
      FLD.FilterAssetMatchTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM.Data, AssetMatchType.Fields.ASSETMATCHTYPEID, AssetMatchType.Fields.ASSETMATCHTYPENAME)

      FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = APSV.DataLayer.AssetStatus.Get(Nothing, False, True, False, False, False, False, False)
      If Not FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Success Then
         Throw New ScreenDataException(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM, False, False)
      End If
      FLD.FilterAssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Data, AssetStatus.Fields.ASSETSTATUSID, AssetStatus.Fields.ASSETSTATUSNAME)

      FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = APSV.DataLayer.ReturnReason.Get(False)
      If Not FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Success Then
         Throw New ScreenDataException(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM, False, False)
      End If
      FLD.ReturnReasonIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Data, DAL.Silos.ReturnReason.Fields.RETURNREASONID, DAL.Silos.ReturnReason.Fields.RETURNREASONNAME)

      FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get()
      If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then
         Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM, False, False)
      End If
      FLD.ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)

      ' The stock location list is loaded for the selected location only. Without a location the
      ' stock location filter is cleared and its dependency permission drops from Enabled to
      ' Visible, so it shows but cannot be used.
      If FLD.LocationIDFilterComboBox.SelectedValue.HasValue Then
         FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, FLD.LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
         If Not FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM, False, False)
         End If
         FLD.InStockStockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
         FLD.InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Else
         FLD.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
         FLD.InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
      End If

      ' Models are loaded only for the selected asset type; otherwise the model filter is cleared
      ' and left visible but not enabled.
      If FLD.AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
         FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, FLD.AssetTypeIDFilterComboBox.SelectedValue, False)
         If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
         End If
         FLD.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
         FLD.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Else
         FLD.AssetModelIDFilterComboBox.SelectedValue = Nothing
         FLD.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
      End If

      ' Service contracts need both an asset type and a consignment client. If either is missing
      ' the contract filter is cleared, which also affects the model group query below.
      If FLD.AssetTypeIDFilterComboBox.SelectedValue.HasValue And FLD.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
         FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, FLD.AssetTypeIDFilterComboBox.SelectedValue, Nothing, FLD.ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
         If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)
         End If
         FLD.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
         FLD.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Else
         FLD.ServiceContractIDFilterComboBox.SelectedValue = Nothing
         FLD.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
      End If

      ' This block runs last because the model group query reads the model, consignment client,
      ' owner and service contract values, which may have just been cleared above. It needs only
      ' an asset type and a workflow type; the other values may be Nothing.
      If FLD.AssetTypeIDFilterComboBox.SelectedValue.HasValue And FLD.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then
         FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(FLD.AssetModelIDFilterComboBox.SelectedValue, FLD.AssetTypeIDFilterComboBox.SelectedValue, FLD.ConsignmentClientIDFilterComboBox.SelectedValue, False, FLD.CompositeOwnerClientIDFilterComboBox.SelectedValue, FLD.ServiceContractIDFilterComboBox.SelectedValue, FLD.WorkflowTypeIDFilterComboBox.SelectedValue)
         If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
         End If
         FLD.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup_SimpleList.Fields.MODELGROUPID, ModelGroup_SimpleList.Fields.MODELGROUPNAME)
         FLD.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Else
         FLD.ModelGroupIDFilterComboBox.SelectedValue = Nothing
         FLD.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
      End If


      WFSV.IsSuppressEvents = False

      ' The filter button is hidden rather than disabled when the filters fail validation,
      ' including when no filter is chosen at all.
      If _cfg.DataBinder.Filters_IsValid Then
         FLD.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
         FLD.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
      End If

      FLD = Nothing

   End Sub

   ''' <summary>
   ''' Returns False if the stock location number or checked-in date lies outside its control's
   ''' MinValue to MaxValue range, or if no filter is chosen. An empty value skips its range checks.
   ''' A range failure returns before Filters_IsSelected runs, so the validation label is not
   ''' updated in that case.
   ''' </summary>
   Public Function Filters_IsValid() As Boolean

      Dim FLD = _cfg.Fields


      'VALIDATE low and high ranges...
      'ensure InStockStockLocationNoFilterTextBox is within allowed range
      If FLD.InStockStockLocationNoFilterTextBox.Value IsNot Nothing AndAlso FLD.InStockStockLocationNoFilterTextBox.Value < FLD.InStockStockLocationNoFilterTextBox.MinValue Then
         Return False
      End If

      ' For example, a value equal to MaxValue passes, because only values strictly below MinValue
      ' or above MaxValue are rejected.
      If FLD.InStockStockLocationNoFilterTextBox.Value IsNot Nothing AndAlso FLD.InStockStockLocationNoFilterTextBox.Value > FLD.InStockStockLocationNoFilterTextBox.MaxValue Then
         Return False
      End If


      'VALIDATE low and high ranges...
      'ensure CheckedInDateFilterDatePicker is within allowed range
      If FLD.CheckedInDateFilterDatePicker.Value IsNot Nothing AndAlso FLD.CheckedInDateFilterDatePicker.Value < FLD.CheckedInDateFilterDatePicker.MinValue Then
         Return False
      End If

      ' The date range checks work like the number checks above: an empty date passes, and only
      ' values strictly outside the bounds fail.
      If FLD.CheckedInDateFilterDatePicker.Value IsNot Nothing AndAlso FLD.CheckedInDateFilterDatePicker.Value > FLD.CheckedInDateFilterDatePicker.MaxValue Then
         Return False
      End If


      'now check that the required combinations are met
      If Not Filters_IsSelected() Then Return False

      Return True

   End Function
   ''' <summary>
   ''' Returns True as soon as any one of the filters that Refresh_Grid passes to the query has a
   ''' value. The order of the checks does not change the result.
   ''' </summary>
   Public Function Filters_IsSelected() As Boolean

      Dim FLD = _cfg.Fields

      ' The caption is cleared first so a message left from an earlier failed check goes away once
      ' any filter is set.
      FLD.Filter_ValidationLabel.Caption = ""


      If FLD.AssetSerialNoFilterTextBox.Value IsNot Nothing Then
         Return True
      End If
      If FLD.LocationIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.InStockHandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing Then
         Return True
      End If
      If FLD.InStockStockLocationNameFilterTextBox.Value IsNot Nothing Then
         Return True
      End If
      If FLD.InStockStockLocationNoFilterTextBox.Value IsNot Nothing Then
         Return True
      End If
      If FLD.AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.AssetModelIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.CompositeOwnerClientIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.ServiceContractIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.ModelGroupIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.FilterAssetMatchTypeIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.FilterAssetStatusIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.ReturnReasonIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.ManufacturerIDFilterComboBox.SelectedValue.HasValue Then
         Return True
      End If
      If FLD.CheckedInDateFilterDatePicker.Value.HasValue Then
         Return True
      End If


      ' Reached only when every filter is empty, so this is the only place that sets the message.
      FLD.Filter_ValidationLabel.Caption = "Please select at least one filter"
      Return False

   End Function


End Class
End Namespace
