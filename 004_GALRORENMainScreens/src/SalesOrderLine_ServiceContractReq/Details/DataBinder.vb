' Loads the filter lists and the grid for a screen of checked-in sales order lines, keeps a
' service contract selection tied to the chosen asset type and consignment client, and saves
' edited grid rows one at a time. Every method works through the shared configuration's Fields,
' and the programmatic changes are wrapped in the global WFSV.IsSuppressEvents flag.
' RefreshMainFilters fills the filter combos that Refresh_Grid, RefreshControls and
' Filters_IsValid then read. Grid_Save copies failed rows into Grid.ErrorData, and the next
' Refresh_Grid merges those rows back into the fresh data and then clears them.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_ServiceContractReq.Details
''' <summary>
''' Keeps no data of its own apart from the configuration, and writes fetched lists into the
''' screen-wide holders SCREENDATA, FILTER_PANEL_DATA and Grid_DATA.
''' </summary>
Public Class DataBinder

#Region "Private Variables"

  ''' <summary>
  ''' Supplies the field controls, custom methods, spawn parameters, the initialisation state and
  ''' the abort-and-close handling that every method here relies on.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties / Accessors"

  ''' <summary>
  ''' RefreshControls clears this at its end, and nothing in this class sets it to True.
  ''' </summary>
  Public Property IsDirty As Boolean = False

#End Region

#Region "Constructors / Deconstructors"

  Public Sub New(configuration As Configuration)

    _cfg = configuration

  End Sub

#End Region

#Region "Business Methods"

#Region "Refresh Screen / Controls"

  ''' <summary>
  ''' Works out the asset type and consignment client IDs from the two filter combos, and loads the
  ''' service contract combo only when both IDs are known, so the contract list is narrowed to that
  ''' pair.
  ''' </summary>
  Public Sub RefreshControls()

    With _cfg.Fields
      ' Suppression stops the value changes below from firing the screen's change handlers, and it
      ' is lifted near the end of the method.
      WFSV.IsSuppressEvents = True

      'set main variables
      If Not _cfg.IsInitialised Then

        ' Before first initialisation the stored IDs and the contract selection are cleared, so
        ' the first load starts from empty values.
        .AssetTypeID = Nothing
        .ConsignmentClientID = Nothing
        .ServiceContractIDComboBox.SelectedValue = Nothing

      End If

      ' Each ID is read by fetching the record for the selected filter value and taking its ID
      ' column; a filter with no selection leaves the previous ID unchanged rather than clearing
      ' it.
      If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
        .AssetTypeID = APSV.DataLayer.AssetType.Get(.AssetTypeIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.AssetType.Fields.ASSETTYPEID, True)
      End If
      If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
        .ConsignmentClientID = APSV.DataLayer.Client.Get(.ConsignmentClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.Client.Fields.CLIENTID, True)
      End If

      ' Example: with asset type 3 and client 12 set, the combo is enabled and filled with
      ' contracts for that pair; if either ID is missing, the combo is disabled but keeps whatever
      ' list and selection it already had.
      If .AssetTypeID.HasValue And .ConsignmentClientID.HasValue Then

        .ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        SCREENDATA.ServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, Nothing, .ConsignmentClientID, True, True, False, True)
        ' This method has no handler for the exception, so the caller must deal with a failed
        ' fetch.
        If Not SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Success Then
          Throw New ScreenDataException(SCREENDATA.ServiceContractIDComboBox_CACHEITEM, False, False)
        End If
        .ServiceContractIDComboBox.Initialize(SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Data, Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)

      Else
        .ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
      End If

      If .ServiceContractIDComboBox.SelectedValue.HasValue Then
        ' Change events are suppressed at this point, so the combo's SelectedValueChanged custom
        ' method is called directly for an existing selection, and any user message it returns is
        ' shown.
        _cfg.CustomMethodResult = _cfg.CustomMethods.ServiceContractIDComboBox_SelectedValueChanged(_cfg.Fields.ServiceContractIDComboBox, Nothing)
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

      WFSV.IsSuppressEvents = False
      Me.IsDirty = False
    End With

  End Sub

  Public Sub SetControlInitialValues()

  End Sub

#End Region

#Region "Grid Controls"

#Region "Refresh Grid"

  ''' <summary>
  ''' Fetches the grid rows with every filter value, adds the client-side status columns, merges in
  ''' rows from the last failed save and rebinds. Any exception becomes an abort-and-close on the
  ''' configuration.
  ''' </summary>
  Public Sub Refresh_Grid()

    With _cfg.Fields
      Try

        ' The text box values are converted with CStr, and the other filters are passed as their
        ' nullable selections, so an unset filter goes through without a value.
        Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.Get(
        .CheckedInDateFromFilterDatePicker.Value,
        .CheckedInDateToFilterDatePicker.Value,
        .AssetModelIDFilterComboBox.SelectedValue,
        CStr(.AssetSerialNoFilterTextBox.Value),
        .AssetTypeIDFilterComboBox.SelectedValue,
        .BadgeClientIDFilterComboBox.SelectedValue,
        .ConsignmentClientIDFilterComboBox.SelectedValue,
        .LabelClientIDFilterComboBox.SelectedValue,
        .ManufacturerIDFilterComboBox.SelectedValue,
        .ManufactureYearFromFilterComboBox.SelectedValue,
        .ManufactureYearToFilterComboBox.SelectedValue,
        CStr(.StockCageStockLocationNameFilterTextBox.Value),
        .ReturnReasonIDFilterComboBox.SelectedValue)

        If Not Grid_DATA.CacheItem.Success Then
          Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
        End If

        ' This step is reached only after a successful fetch; a failure throws and skips the whole
        ' rebuild.
        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

        'build grid table
        Dim dt As DataTable = Grid_DATA.CacheItem.Data
        'add custom columns (bound/unbound)
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        ' With COLUMN_ISVALID, these columns exist only in the local table and give each fetched
        ' row the defaults not deleted, unchanged and error-free. Grid_Save later picks the rows
        ' whose HASCHANGED is set and whose ISDELETED is not.
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

        ' Defaults to an empty string, so fetched rows carry empty error text rather than DBNull.
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

        'add errors back into grid
        If .Grid.ErrorData IsNot Nothing Then
          ' Gathers the errors whose row is missing from the fresh data, so they can be reported
          ' together rather than dropped.
          Dim errorList As New List(Of String)
          For Each errorRow As DataRow In .Grid.ErrorData.Rows
            ' Error rows are matched to fetched rows by SalesOrderLineID; an error row without
            ' that key is handled as a new row.
            Dim primaryKeyValue = errorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
            If primaryKeyValue.HasValue Then
              ' existing error row
              Dim rows = From row As DataRow In dt.AsEnumerable() Where row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = primaryKeyValue

              Dim gridRow = (From row In rows Select row).ToArray
              If Not gridRow.Any Then
                Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' Example: key 42 gives "SalesOrderLineID: 42", a line break, then the error text
                ' from its first asterisk onward.
                errorList.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.SalesOrderLineID.ColumnName, primaryKeyValue, vbCrLf, String.Concat(errorText.Substring(errorText.IndexOf("*"c)), vbCrLf) & ""))
              Else
                ' The whole failed row replaces the fetched values, so the user's edits, error
                ' flag and error text reappear instead of the database values.
                dt.Rows(dt.Rows.IndexOf(gridRow(0))).ItemArray = errorRow.ItemArray
              End If
            Else
              ' new error row
              Dim newRow As DataRow = dt.NewRow()
              newRow.ItemArray = errorRow.ItemArray
              ' Failed new rows are inserted at the top of the table, so they are shown first.
              dt.Rows.InsertAt(newRow, 0)
            End If
          Next
          ' Lists all unmatched errors in one message after the loop, rather than one message per
          ' row.
          If errorList.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorList.ToArray)), False)
          End If

          ' set the Errors button state according to remaining, unresolved errors
          If .Grid.ErrorData.Rows.Count > errorList.Count Then
            ' Example: three error rows with one unmatched leaves two shown, so the button stays
            ' but is disabled; if all three were unmatched, the button is hidden.
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          End If

          ' Marking the grid dirty lets the next Grid_Save pick up the re-shown rows, which still
          ' carry their changed flag.
          .Grid.IsDirty = True
        Else
          ' hide the Errors button to prevent users from re-showing error rows
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          ' A load with no carried-over errors leaves nothing to save.
          .Grid.IsDirty = False
        End If
        ' Error data is used once: after this, a later refresh shows only fresh rows unless
        ' Grid_Save records new failures.
        .Grid.ErrorData = Nothing
        .Grid.RefreshGrid(dt, Nothing)
        ' Reapplying permissions after the rebind makes the enabled state and the error button
        ' setting above take effect.
        .Grid.ControlPermissions.ApplyPermissionType()

      Catch sde As ScreenDataException
        ' Both handlers only record the failure on the configuration; the Finally block then
        ' reports it.
        _cfg.SetAbortAndClose(sde)
        Exit Sub
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
      Finally
        ' Runs on every exit path, so a critical screen error is raised whenever the abort flag is
        ' set, whether by these handlers or earlier.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End With
  End Sub
#End Region

#End Region

#Region "Filters"
#Region "Refresh"

  ''' <summary>
  ''' Loads every filter combo's list, storing each result in FILTER_PANEL_DATA. On first
  ''' initialisation it clears all filters and applies any spawn values for the client and the asset
  ''' type. A fetch failure throws ScreenDataException to the caller and skips the rest of the
  ''' method.
  ''' </summary>
  Public Sub RefreshMainFilters()

    With _cfg.Fields

      WFSV.IsSuppressEvents = True

      'set main variables
      If Not _cfg.IsInitialised Then

        .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
        .AssetTypeIDFilterComboBox.SelectedValue = Nothing
        .ReturnReasonIDFilterComboBox.SelectedValue = Nothing
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        .ManufacturerIDFilterComboBox.SelectedValue = Nothing
        .ManufactureYearFromFilterComboBox.SelectedValue = Nothing
        .ManufactureYearToFilterComboBox.SelectedValue = Nothing
        .BadgeClientIDFilterComboBox.SelectedValue = Nothing
        .LabelClientIDFilterComboBox.SelectedValue = Nothing
        .AssetSerialNoFilterTextBox.Value = Nothing
        .StockCageStockLocationNameFilterTextBox.Value = Nothing
        .CheckedInDateFromFilterDatePicker.Value = Nothing
        .CheckedInDateToFilterDatePicker.Value = Nothing

      End If

      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
      If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
      End If
      .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
      If Not _cfg.IsInitialised Then
        ' A spawn value is applied only before initialisation, and only after the combo's list has
        ' been loaded, so the spawned ID can be selected from that list.
        If _cfg.SpawnParameters.HasSpawnCallValue Then
          .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
        End If
      End If


      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
      If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
      End If
      .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)
      If Not _cfg.IsInitialised Then
        If _cfg.SpawnParameters.HasSpawnCallValue Then
          .AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
        End If
      End If


      FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = APSV.DataLayer.ReturnReason.Get(False)
      If Not FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM, False, False)
      End If
      .ReturnReasonIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONID, GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONNAME)


      FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer_InclUnknown.Get()
      If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM, False, False)
      End If
      .ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer_InclUnknown.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer_InclUnknown.Fields.MANUFACTURERNAME)


      FILTER_PANEL_DATA.ManufactureYearFrom_CACHEITEM = APSV.DataLayer.ManufactureYear.Get(True)
      If Not FILTER_PANEL_DATA.ManufactureYearFrom_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ManufactureYearFrom_CACHEITEM, False, False)
      End If
      .ManufactureYearFromFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufactureYearFrom_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEAR, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEARTEXT)


      ' The To combo fetches its own year list and cache item instead of reusing the From result.
      FILTER_PANEL_DATA.ManufactureYearTo_CACHEITEM = APSV.DataLayer.ManufactureYear.Get(True)
      If Not FILTER_PANEL_DATA.ManufactureYearTo_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ManufactureYearTo_CACHEITEM, False, False)
      End If
      .ManufactureYearToFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufactureYearTo_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEAR, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEARTEXT)

      FILTER_PANEL_DATA.BadgeClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
      If Not FILTER_PANEL_DATA.BadgeClientID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.BadgeClientID_CACHEITEM, False, False)
      End If
      .BadgeClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.BadgeClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

      ' The label client combo runs the same owner-list query with the same arguments as the badge
      ' combo, but keeps its own cache item.
      FILTER_PANEL_DATA.LabelClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
      If Not FILTER_PANEL_DATA.LabelClientID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.LabelClientID_CACHEITEM, False, False)
      End If
      .LabelClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LabelClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

      'asset model id is dependant on asset type id
      If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
        ' Asset models depend on the chosen asset type, so this must run after the asset type
        ' combo and its spawn value are set.
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_InclUnknown.Get(.AssetTypeIDFilterComboBox.SelectedValue, False, Nothing)
        If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
        End If
        .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_InclUnknown.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_InclUnknown.Fields.ASSETMODELNAME)
        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Else
        ' Without an asset type, the model selection is cleared and the combo disabled, so the
        ' grid query receives no model.
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
      End If

      WFSV.IsSuppressEvents = False

      If _cfg.DataBinder.Filters_IsValid() Then
        ' Checked after suppression is lifted; an invalid filter set hides the filter button
        ' rather than disabling it.
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
      End If

    End With

  End Sub

  ''' <summary>
  ''' Repeats the ID lookups from RefreshControls without touching the service contract combo; as
  ''' there, an empty filter keeps the previous ID.
  ''' </summary>
  Public Sub RefreshTabDataChildFilters_GridTab()

    With _cfg.Fields
      WFSV.IsSuppressEvents = True

      If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
        .AssetTypeID = APSV.DataLayer.AssetType.Get(.AssetTypeIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.AssetType.Fields.ASSETTYPEID, True)
      End If

      If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
        .ConsignmentClientID = APSV.DataLayer.Client.Get(.ConsignmentClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.Client.Fields.CLIENTID, True)
      End If

      WFSV.IsSuppressEvents = False

    End With

  End Sub

#End Region

#Region "Validation"

  ''' <summary>
  ''' Requires both a consignment client and an asset type, the same pair RefreshControls needs
  ''' before it loads contracts. Each date that is set must fall between its own picker's MinValue
  ''' and MaxValue; an unset date always passes.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean

    With _cfg.Fields
      If Not .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
        Return False
      End If
      If Not .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
        Return False
      End If

      If .CheckedInDateFromFilterDatePicker.Value.HasValue AndAlso .CheckedInDateFromFilterDatePicker.Value < .CheckedInDateFromFilterDatePicker.MinValue Then
        Return False
      End If
      If .CheckedInDateFromFilterDatePicker.Value.HasValue AndAlso .CheckedInDateFromFilterDatePicker.Value > .CheckedInDateFromFilterDatePicker.MaxValue Then
        Return False
      End If

      If .CheckedInDateToFilterDatePicker.Value.HasValue AndAlso .CheckedInDateToFilterDatePicker.Value < .CheckedInDateToFilterDatePicker.MinValue Then
        Return False
      End If
      If .CheckedInDateToFilterDatePicker.Value.HasValue AndAlso .CheckedInDateToFilterDatePicker.Value > .CheckedInDateToFilterDatePicker.MaxValue Then
        Return False
      End If

      Return True

    End With

  End Function

#End Region

#End Region

#Region "Save Operations"

#Region "Grid"

  ''' <summary>
  ''' Saves each changed, non-deleted row through the custom Grid_GridSave method and keeps going
  ''' after a failure. Returns whatever Grid.IsSuccess reports afterwards; when the grid is not
  ''' dirty, nothing is saved and the counts are not reset.
  ''' </summary>
  Public Function Grid_Save() As Boolean
    With _cfg.Fields

      If .Grid.IsDirty Then
        ' Resetting the counts makes the success and error counts, and so IsSuccess, cover only
        ' this save pass.
        .Grid.ResetCounts()

        For Each changedRow In (From row In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select row)

          Dim result As ProcResult = _cfg.CustomMethods.Grid_GridSave(changedRow)
          If Not result.Success Then
            ' Only non-validation failures are logged; a validation failure is just written onto
            ' its row.
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            ' On the first failure, ErrorData is created as an empty copy of the grid table's
            ' schema. The imported rows then keep every column, including the status ones, for
            ' Refresh_Grid to merge back.
            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
            .Grid.ErrorData.ImportRow(changedRow)
            .Grid.ErrorCount += 1
          Else
            .Grid.SuccessCount += 1
          End If

        Next
      End If

      Return .Grid.IsSuccess

    End With
  End Function

#End Region

#End Region

#End Region

End Class
End Namespace
