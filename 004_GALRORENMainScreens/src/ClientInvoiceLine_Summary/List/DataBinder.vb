' Drives a client invoice line summary list screen: it loads the filter lists and their defaults,
' fetches the grid rows that match the chosen filters, and checks whether the filters are
' complete. RefreshMainFilters sets up the filter controls, applying spawn parameters only while
' the configuration is not initialised, and then uses Filters_IsValid to show or hide the filter
' button. Refresh_Grid reads those same filter values to fetch the grid table, merges back any
' error rows the grid still holds, and hands the result to the grid. Screen state lives in the
' shared configuration's Fields and in the GRID_DATA and FILTER_PANEL_DATA holders. In
' Refresh_Grid any exception marks the configuration to abort and close, while the other methods
' throw ScreenDataException to their caller.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers

Namespace ClientInvoiceLine_Summary.List
  
  ''' <summary>
  ''' Every member reads and writes screen state through the configuration passed to the
  ''' constructor, so this class keeps nothing of its own apart from the IsDirty flag.
  ''' </summary>
  Public Class DataBinder
#Region " Declarations "

    ''' <summary>
    ''' Supplies the Fields, the spawn parameters, the initialised flag and the abort-and-close
    ''' state that the methods below use.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    ''' <summary>
    ''' Separate from the grid's own IsDirty flag, which is the one Refresh_Grid sets.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Kept for the life of the binder; every method reaches the screen's fields and flags through
    ''' it.
    ''' </summary>
    Public Sub New(configuration As List.Configuration)

      _cfg = configuration

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Fetches rows for the current filter values, adds status columns, merges in error rows left
    ''' from an earlier attempt, then pushes the table to the grid; any exception becomes an
    ''' abort-and-close on the configuration instead of propagating.
    ''' </summary>
    Public Sub Refresh_Grid()

      With _cfg.Fields

        ' The fetch below passes the filter values positionally in the data layer's parameter
        ' order; the two check boxes are read through IsChecked.Value, which needs them to hold
        ' True or False rather than Nothing.
        Try

          '----------------------------------------------------------------------------------------------------
          'Get Grid Data Cache Item
          GRID_DATA.CacheItem = APSV.DataLayer.ClientInvoiceLine_Summary.Get(.ProcessedFromDateFilterDatePicker.Value,
                                                                             .ProcessedToDateFilterDatePicker.Value,
                                                                             .AssetModelIDFilterComboBox.SelectedValue,
                                                                             .AssetTypeIDFilterComboBox.SelectedValue,
                                                                             .ClientIDFilterComboBox.SelectedValue,
                                                                             .ClientPriceIDFilterComboBox.SelectedValue,
                                                                             .HasClientPriceFilterCheckBox.IsChecked.Value,
                                                                             .HasNoClientPriceFilterCheckBox.IsChecked.Value,
                                                                             .HazardGroupIDFilterComboBox.SelectedValue,
                                                                             .InvoiceLineTypeIDFilterComboBox.SelectedValue,
                                                                             .SmartMeterGroupIDFilterComboBox.SelectedValue,
                                                                             .ClientInvoiceID,
                                                                             .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue)

          ' An unsuccessful cache item is wrapped in ScreenDataException, whose message, parameter
          ' text and user message reach SetAbortAndClose through the first Catch.
          If Not GRID_DATA.CacheItem.Success Then Throw New ScreenDataException(GRID_DATA.CacheItem)
          '----------------------------------------------------------------------------------------------------

          '----------------------------------------------------------------------------------------------------
          'Set Screen Permissions

          'Enable the datagrid refresh button
          .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled

          '----------------------------------------------------------------------------------------------------
          'Add extra columns to the datatable before refreshing the grid

          Dim gridData = GRID_DATA.CacheItem.Data
          ' The status columns are added to the fetched table itself, so every fetched row takes
          ' their defaults: valid, not deleted, unchanged, no error flag and empty error text.
          With gridData

            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) 'Template Specific
            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            '------------
            'If we have row errors then check if we can redisplay them
            'to show which rows have still failed
            If _cfg.Fields.Grid.ErrorData IsNot Nothing Then

              'Collect any skipped invalid rows and display them in 1 message box at the end
              Dim invalidRows As New List(Of String)

              ' Error rows are copied through ItemArray, so their values land in this table's
              ' columns by position, including the five columns just added.
              For Each rowToAdd As DataRow In _cfg.Fields.Grid.ErrorData.Rows
                ' A DBNull ClientID reads as Nothing here, which sends the row down the new-row
                ' branch below.
                Dim personID? As Integer = rowToAdd.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName)

                'We have an existing PK
                If personID.HasValue Then

                  'Get the matching row in the datatable
                  Dim matchedRows = From row As DataRow In .Rows
                                    Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName) = personID
                                    Select row

                  'If the original row now matches nothing in the DataTable then tell the user we can't show the error
                  If Not matchedRows.Any Then
                    ' The text shown is cut from its first asterisk onwards, so a stored text such
                    ' as "Save failed *Duplicate ref" is listed as "*Duplicate ref" under the
                    ' client ID.
                    Dim errText As String = rowToAdd.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    'Trim the error description so that we show just the cause
                    invalidRows.Add($"{Fields.Grid_Columns.ClientID.ColumnName}: {personID}{ControlChars.CrLf}{errText.Substring(errText.IndexOf("*"c))}{ControlChars.CrLf}")
                  Else
                    'Copy the row back into the original grid at the correct position
                    .Rows(.Rows.IndexOf(matchedRows(0))).ItemArray = rowToAdd.ItemArray
                  End If
                Else
                  ' A row without a ClientID has no fresh counterpart to match, so it is added as
                  ' a new row.
                  Dim newRow As DataRow = .NewRow
                  newRow.ItemArray = rowToAdd.ItemArray
                  ' Each such row goes to index 0, so if error rows A then B both lack a ClientID,
                  ' B ends up at the top with A below it.
                  .Rows.InsertAt(newRow, 0)
                End If
              Next

              ' Rows that could not be placed are reported together in one message after the loop,
              ' rather than in one box per row.
              If invalidRows.Count > 0 Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.CrLf & ControlChars.CrLf}Rows affected:{ControlChars.CrLf & ControlChars.CrLf}{String.Join(ControlChars.CrLf, invalidRows.ToArray)}")
              End If

              'If we have any rows in the error table left then we are still dirty
              If _cfg.Fields.Grid.ErrorData.Rows.Count > invalidRows.Count Then
                ' Reached when at least one error row was merged or inserted; for example three
                ' error rows with one unplaced gives 3 > 1. The error button column then stays in
                ' place but disabled.
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
              Else
                ' Every error row was unplaceable, so there is nothing for the error button column
                ' to show and it is hidden.
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
              End If

              ' The grid stays dirty whenever error data existed, even if none of it could be
              ' shown.
              _cfg.Fields.Grid.IsDirty = True

            Else
              ' With no pending error rows, the button column is hidden and the grid is marked
              ' clean.
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
              _cfg.Fields.Grid.IsDirty = False
            End If
            '------------

          End With
          '----------------------------------------------------------------------------------------------------

          '----------------------------------------------------------------------------------------------------
          'Refresh Grid
          .Grid.ErrorData = Nothing
          ' ErrorData was cleared just before this so that the same error rows are not merged
          ' again on a later refresh.
          .Grid.RefreshGrid(gridData)
          ' Applies the Enabled runtime permission set earlier, now that the new data is in place.
          .Grid.ControlPermissions.ApplyPermissionType()
          '----------------------------------------------------------------------------------------------------

        Catch ex As ScreenDataException
          ' ScreenDataException is caught before the general handler so that its parameter text
          ' and user message are passed on as well.
          _cfg.SetAbortAndClose(DirectCast(ex, Exception), ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          ' Runs on every exit path; the critical-error handler is called only when the abort flag
          ' has been set, whether by a handler above or by earlier code.
          If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
      End With

    End Sub

    ''' <summary>
    ''' Loads every filter list, applies first-time defaults or spawn values, enables dependent
    ''' filters from their parents, and finally shows or hides the filter button; Refresh_Grid reads
    ''' the filter values this method sets.
    ''' </summary>
    Public Sub RefreshMainFilters()

      With _cfg.Fields

        ' The flag is raised before any filter is touched and lowered in the Finally, so every
        ' SelectedValue and Value change below happens while it is set, even if a data call
        ' throws.
        Settings.WFSV.IsSuppressEvents = True
        Try

        'Unset Default values for SpawnCall parameters after first grid data load
        While Not _cfg.IsInitialised

          .ClientIDFilterComboBox.SelectedValue = Nothing 'Drives some other DB calls
          .ProcessedFromDateFilterDatePicker.Value = Nothing
          .ProcessedToDateFilterDatePicker.Value = Nothing
          .InvoiceLineTypeIDFilterComboBox.SelectedValue = Nothing
          .ClientInvoiceID = Nothing
          .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue = Nothing
          .AssetTypeIDFilterComboBox.SelectedValue = Nothing
          .AssetModelIDFilterComboBox.SelectedValue = Nothing
          .SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
          .HazardGroupIDFilterComboBox.SelectedValue = Nothing
          .ClientPriceIDFilterComboBox.SelectedValue = Nothing
          .HasClientPriceFilterCheckBox.IsChecked = False
          .HasNoClientPriceFilterCheckBox.IsChecked = False

          Exit While

        End While

        '----------------------------------------------------------------------------------------------------
        'Client
        FILTER_PANEL_DATA.ClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get()
        ' Each lookup follows the same pattern: fetch into its FILTER_PANEL_DATA slot, throw
        ' ScreenDataException on failure, then initialise the combo from the data with its ID and
        ' name columns.
        If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM)

        .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data,
                                           Client_SimpleList.Fields.CLIENTID,
                                           Client_SimpleList.Fields.CLIENTNAME)

        ' Spawn values are applied only on the first pass; once the configuration is initialised,
        ' later refreshes keep whatever the user has selected.
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
          .ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
        End If
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Processed From Date

        'Default the value to the first day of the current month
        If Not _cfg.IsInitialised AndAlso
         Not _cfg.SpawnParameters.HasSpawnCallValue Then
          ' Subtracting Day - 1 days gives the first of the month: with SysDate on day 17,
          ' AddDays(-16) lands on day 1. If SysDate is Nothing, the null-conditional yields
          ' Nothing and the picker stays empty.
          .ProcessedFromDateFilterDatePicker.Value = APSV.SysDate?.AddDays((APSV.SysDate?.Day - 1) * -1)
        End If

        ' A spawn call supplies its own start date in place of the month default, so at most one
        ' of these two assignments runs.
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .ProcessedFromDateFilterDatePicker.Value = _cfg.SpawnParameters.ProcessedFromDate
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Processed To Date
        If Not _cfg.IsInitialised Then

          If Not _cfg.SpawnParameters.HasSpawnCallValue Then
            ' Without a spawn call, the default range runs from the first of the current month to
            ' SysDate.
            .ProcessedToDateFilterDatePicker.Value = APSV.SysDate
          End If

          If _cfg.SpawnParameters.HasSpawnCallValue Then .ProcessedToDateFilterDatePicker.Value = _cfg.SpawnParameters.ProcessedToDate
        End If
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Invoice Line Type
        FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM = APSV.DataLayer.InvoiceLineType_SimpleList.Get()
        If Not FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM)

        .InvoiceLineTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM.Data,
                                                    InvoiceLineType_SimpleList.Fields.INVOICELINETYPEID,
                                                    InvoiceLineType_SimpleList.Fields.INVOICELINETYPENAME)

        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
          .InvoiceLineTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.InvoiceLineTypeID
        End If
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Hazardous Battery Consignment Client
        FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get()
        ' The client list is fetched again into a separate slot for the hazardous battery
        ' consignment client filter, which offers the same client choices.
        If Not FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM)

        .HazardousBatteryConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM.Data,
                                                                      Client_SimpleList.Fields.CLIENTID,
                                                                      Client_SimpleList.Fields.CLIENTNAME)

        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
          .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.HazardousBatteryConsignmentClientID
        End If
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Asset Type
        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get()
        If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)

        .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data,
                                              AssetType_SimpleList.Fields.ASSETTYPEID,
                                              AssetType_SimpleList.Fields.ASSETTYPENAME)

        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
          .AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
        End If
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Smart Meter Group
        FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM = APSV.DataLayer.SmartMeterGroup.Get()
        ' No spawn value is applied to this filter or to the hazard group, so on the first pass
        ' both stay blank after the clear above.
        If Not FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM)

        .SmartMeterGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM.Data,
                                             SmartMeterGroup.Fields.SMARTMETERGROUPID,
                                             SmartMeterGroup.Fields.SMARTMETERGROUPNAME)
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Hazard Group
        FILTER_PANEL_DATA.HazardGroupID_CACHEITEM = APSV.DataLayer.HazardGroup.Get()
        If Not FILTER_PANEL_DATA.HazardGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.HazardGroupID_CACHEITEM)

        .HazardGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HazardGroupID_CACHEITEM.Data,
                                                HazardGroup.Fields.HAZARDGROUPID,
                                                HazardGroup.Fields.HAZARDGROUPNAME)
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Has Client Price
        If Not _cfg.IsInitialised AndAlso
         Not _cfg.SpawnParameters.HasSpawnCallValue Then .HasClientPriceFilterCheckBox.IsChecked = False
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Has No Client Price
        If Not _cfg.IsInitialised AndAlso
         Not _cfg.SpawnParameters.HasSpawnCallValue Then .HasNoClientPriceFilterCheckBox.IsChecked = False
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Client Invoice ID
        If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
          ' The spawned invoice ID is taken only when a client is selected, matching the selector
          ' button being shown only in that case.
          If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .ClientInvoiceID = _cfg.SpawnParameters.ClientInvoiceID

          .ClientInvoiceIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
        Else
          .ClientInvoiceIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Invisible
        End If
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Asset Model
        If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          ' The asset model list is filtered by the chosen asset type, so this block relies on the
          ' asset type block above having already set that value.
          FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(, .AssetTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)

          .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data,
                                                 AssetModel_SimpleList.Fields.ASSETMODELID,
                                                 AssetModel_SimpleList.Fields.ASSETMODELNAME)

          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Else
          ' Without an asset type, the model selection is cleared and the combo disabled, so no
          ' model value reaches the client price query below.
          .AssetModelIDFilterComboBox.SelectedValue = Nothing
          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
        End If
        '----------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------
        'Client Price
        If (.ClientIDFilterComboBox.SelectedValue IsNot Nothing) And
         (.InvoiceLineTypeIDFilterComboBox.SelectedValue IsNot Nothing) Then

          ' Runs only when both client and invoice line type are set; asset model, asset type,
          ' hazard group and smart meter group are passed as they stand, and any of them may be
          ' Nothing.
          FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue,
                                                                                                .AssetTypeIDFilterComboBox.SelectedValue,
                                                                                                .ClientIDFilterComboBox.SelectedValue,
                                                                                                .HazardGroupIDFilterComboBox.SelectedValue,
                                                                                                .InvoiceLineTypeIDFilterComboBox.SelectedValue,
                                                                                                .SmartMeterGroupIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)

          .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data,
                                                  ClientPrice_SimpleList.Fields.CLIENTPRICEID,
                                                  ClientPrice_SimpleList.Fields.CLIENTPRICEREF)

          .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Else
          ' Clearing the price selection when either prerequisite is missing keeps Refresh_Grid
          ' from sending a price chosen under a client or line type that is no longer selected.
          .ClientPriceIDFilterComboBox.SelectedValue = Nothing
          .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
        End If
        '----------------------------------------------------------------------------------------------------

        ClientInvoiceIDFilterSelector_SetDisplayValue()

        ' Events come back on before the validity check, even when an exception is thrown earlier
        ' in this method.
        Finally
          Settings.WFSV.IsSuppressEvents = False
        End Try

        'Grid Filters Valid
        If _cfg.DataBinder.Filters_IsValid Then
          ' The filter button is shown only when Filters_IsValid passes; otherwise it is hidden
          ' rather than disabled.
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Invisible
        End If

      End With

    End Sub

    ''' <summary>
    ''' Valid only when a client and both dates are set and each date lies within its own picker's
    ''' MinValue and MaxValue; for example, a From date earlier than that picker's MinValue returns
    ''' False.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

      With _cfg.Fields

        If Not .ClientIDFilterComboBox.SelectedValue.HasValue _
         OrElse Not .ProcessedFromDateFilterDatePicker.Value.HasValue _
         OrElse Not .ProcessedToDateFilterDatePicker.Value.HasValue _
         OrElse (.ProcessedFromDateFilterDatePicker.Value.HasValue AndAlso .ProcessedFromDateFilterDatePicker.Value < .ProcessedFromDateFilterDatePicker.MinValue) _
         OrElse (.ProcessedFromDateFilterDatePicker.Value.HasValue AndAlso .ProcessedFromDateFilterDatePicker.Value > .ProcessedFromDateFilterDatePicker.MaxValue) _
         OrElse (.ProcessedToDateFilterDatePicker.Value.HasValue AndAlso .ProcessedToDateFilterDatePicker.Value < .ProcessedToDateFilterDatePicker.MinValue) _
         OrElse (.ProcessedToDateFilterDatePicker.Value.HasValue AndAlso .ProcessedToDateFilterDatePicker.Value > .ProcessedToDateFilterDatePicker.MaxValue) Then

          ' Assigning to the function name sets the return value, and execution falls through to
          ' End Function, which returns False.
          Filters_IsValid = False
        Else
          Return True 'Valid
        End If

      End With

    End Function

    ''' <summary>
    ''' Looks up ClientInvoiceID through the invoice search, passing Nothing for the first two
    ''' arguments, and shows the reference text in the selector; a failed lookup throws
    ''' ScreenDataException to the caller.
    ''' </summary>
    Public Sub ClientInvoiceIDFilterSelector_SetDisplayValue()

      With _cfg.Fields
        If .ClientInvoiceID IsNot Nothing Then

          Dim resCacheItem As Framework.CacheItem = APSV.DataLayer.ClientInvoice_Search.Get(Nothing, Nothing, .ClientInvoiceID)
          If Not resCacheItem.Success Then Throw New ScreenDataException(resCacheItem)

          If Not resCacheItem.IsEmpty Then
            ' Only the first row's INVOICEREF is used, and an ID with no matching row clears the
            ' display.
            .ClientInvoiceIDFilterSelector.Value = resCacheItem.Data.Rows(0).Field(Of String)(ClientInvoice_Search.Fields.INVOICEREF)
          Else
            .ClientInvoiceIDFilterSelector.Value = Nothing
          End If

        Else
          .ClientInvoiceIDFilterSelector.Value = Nothing
        End If
      End With

    End Sub

#End Region

  End Class

End Namespace
