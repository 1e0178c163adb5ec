Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace DispatchLoad.Details

''' <summary>
''' Moves data between the DispatchLoad details screen and the data layer. It loads the load record
''' and lookup lists into _cfg.Fields, refreshes the three grids and puts back rows that failed to
''' save, and saves the load and its order grid. Loaded data lives in SCREENDATA and the *_DATA
''' holders, not in this class.
''' </summary>
Public Class DataBinder

#Region " Declarations "

  Private ReadOnly _cfg As Configuration   ' Reference to our Configuration object


  ''' <summary>
  ''' Cleared after construction, after RefreshControls and after a successful Main_Save. Nothing in
  ''' this class sets it True.
  ''' </summary>
  Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "

  Public Sub New(configuration As Configuration)

    _cfg = configuration
    IsDirty = False
  End Sub

#End Region

#Region " Methods "

#Region " Database "

  ' Loads the screen data from the database or wherever else it came from.
  Private Sub LoadScreenData()

    ' Throws ScreenDataException on a failed call, on a result that is not a single row, or on a
    ' Nothing DispatchLoadID in that row. Nothing here catches it, so it reaches the caller of
    ' RefreshControls.
    With _cfg.Fields

      ' If we have no DispatchLoadID (i.e. we are creating a new DispatchLoad), then
      ' clearly we will have no SCREENDATA.CacheItem
      If .DispatchLoadID.HasValue Then

        ' Call the API to go to the database and get the DispatchLoad data. Pass in the
        ' parameters (the Fields -> Parameters). Put the resultant data retrieved from
        ' the database (stored in the CacheItem) into the 'SCREENDATA.CacheItem' Collection
        ' (note that this is not generated).
        Dim dispatchLoadItem As Common.DAL.Framework.CacheItem = APSV.DataLayer.DispatchLoad.Get(.DispatchLoadID)
        If Not dispatchLoadItem.Success Then

          ' An unexpected Error has occurred - Critical.
          Throw New ScreenDataException(dispatchLoadItem)
        End If

        ' Check we got ONE row(and only one row) as expected... We should always receive
        ' zero or one when we expect only one using a Primary Ket.
        ' If 'EnforceSingleRowState' = True (or just 'Singular', then...
        If Not dispatchLoadItem.IsSingleRow Then

          ' An unexpected Error has occurred - Critical.
          Throw New ScreenDataException(dispatchLoadItem, True)
        End If


        ' Check that all parent level parameters are correct/filtered correctly.
        ' If we do not have the correct associated record in the database, then
        ' this would have filtered the record out, i.e. the child record belongs
        ' to a different parent... Map Primary Key columns from higher level filters...
        ' All 'key'columns for APIs and UDFs which have a dependant/parent/filtering 
        ' relationship should be checked explicitly here.
' DispatchLoadID -> Generated from config section - Filter_Lookups\ShouldCheck_APIParents_Cols
        If Not dispatchLoadItem.Data.Rows(0).Field(Of Integer?)(Silos.DispatchLoad.Fields.DISPATCHLOADID).HasValue Then

          ' An unexpected Error has occurred - Critical.
          Throw New ScreenDataException("An error occurred while filtering results for 'StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox': 'DispatchLoadID' is NULL", False, True, Nothing, dispatchLoadItem.ParameterText)
        End If
' DispatchLoadID -> Generated from config section - Filter_Lookups\ShouldCheck_APIParents_Cols
        If Not dispatchLoadItem.Data.Rows(0).Field(Of Integer?)(Silos.DispatchLoad.Fields.DISPATCHLOADID).HasValue Then

          ' An unexpected Error has occurred - Critical.
          Throw New ScreenDataException("An error occurred while filtering results for 'SalesOrderLine_DispatchToClientIDFilterComboBox': 'DispatchLoadID' is NULL", False, True, Nothing, dispatchLoadItem.ParameterText)
        End If
' DispatchLoadID -> Generated from config section - Filter_Lookups\ShouldCheck_APIParents_Cols
        If Not dispatchLoadItem.Data.Rows(0).Field(Of Integer?)(Silos.DispatchLoad.Fields.DISPATCHLOADID).HasValue Then

          ' An unexpected Error has occurred - Critical.
          Throw New ScreenDataException("An error occurred while filtering results for Grid Column 'DispatchOrderID': 'DispatchLoadID' is NULL", False, True, Nothing, dispatchLoadItem.ParameterText)
        End If

        ' The cache item is stored only after every check has passed. With no DispatchLoadID it is
        ' set to Nothing, which is why every read from it in RefreshControls is guarded by a
        ' DispatchLoadID check.
        SCREENDATA.CacheItem = dispatchLoadItem

      Else

        ' No record selected
        SCREENDATA.CacheItem = Nothing
      End If 'If .DispatchLoadID.HasValue Then

    End With ' With _cfg.Fields

  End Sub

#End Region

#Region " Controls "

  ' Sets the database-loaded data onto the controls (and controls which are not bound
  ' to the database).
  Public Sub RefreshControls()

    With _cfg.Fields

      ' Suppress our events from firing as we set our initial values.
      WFSV.IsSuppressEvents = True

      Try

      ' Only on the first refresh are the controls cleared and the key taken from the spawn
      ' parameters. Later refreshes keep the current DispatchLoadID, e.g. the one set by
      ' Main_Save, and reload that record.
      If Not _cfg.IsInitialised Then

        ' Clear/Reset our singular generic controls to their default (usually blank) state
        .DispatchLoadID = Nothing
        .DispatchPalletCount = Nothing
        .IsAllOpen = False
        .TrafficLightID = Nothing
        .AddedTextTextBox.Value = Nothing
        .CancelledTextTextBox.Value = Nothing
        .DispatchDateDatePicker.Value = Nothing
        .DispatchedTextTextBox.Value = Nothing
        .DispatchLoadNoTextTextBox.Value = Nothing
        .DispatchLoadStatusNameTextBox.Value = Nothing
        .DriverNameTextBox.Value = Nothing
        .HaulierBookingRefTextBox.Value = Nothing
        .IsChargeableCheckBox.IsChecked = False
        .LoadTypeIDComboBox.SelectedValue = Nothing
        .NotesTextBox.Value = Nothing
        .VehicleRegTextBox.Value = Nothing
        .HaulierIDComboBox.SelectedValue = Nothing

        .DispatchLoadID = _cfg.SpawnParameters.DispatchLoadID


      End If

      ' Load the screen data from the database.
      LoadScreenData()

      ' Events are turned back on before leaving; otherwise IsSuppressEvents would stay True after
      ' this method.
      If _cfg.IsAbortAndClose Then
        ' An error has occured in LoadScreenData, resume events and exit the method
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      ' Set the Static Singular Generic Controls to the database-loaded values.
      ' Also wrap in a check to make sure that our dependancies are met before
      ' bothering to set the data - i.e. this is a simple anonymous row. If we
      ' have no primary key, we have no row for this particular table.
      If .DispatchLoadID IsNot Nothing Then .DispatchPalletCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DispatchLoad.Fields.DISPATCHPALLETCOUNT)
      ' Every read from SCREENDATA.CacheItem is guarded by DispatchLoadID, because the cache item
      ' is Nothing for a new load.
      If .DispatchLoadID IsNot Nothing Then .IsAllOpen = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DispatchLoad.Fields.ISALLOPEN)
      ' A new load starts with IsAllOpen True and IsChargeable unchecked, but only on the first
      ' refresh. Later refreshes of an unsaved load keep the current values.
      If .DispatchLoadID Is Nothing AndAlso (Not _cfg.IsInitialised) Then .IsAllOpen = True
      If .DispatchLoadID IsNot Nothing Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DispatchLoad.Fields.TRAFFICLIGHTID)
      If .DispatchLoadID IsNot Nothing Then .AddedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DispatchLoad.Fields.ADDEDTEXT)
      If .DispatchLoadID IsNot Nothing Then .CancelledTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DispatchLoad.Fields.CANCELLEDTEXT)
      If .DispatchLoadID IsNot Nothing Then .DispatchDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.DispatchLoad.Fields.DISPATCHDATE)
      If .DispatchLoadID IsNot Nothing Then .DispatchedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DispatchLoad.Fields.DISPATCHEDTEXT)
      If .DispatchLoadID IsNot Nothing Then .DispatchLoadNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DispatchLoad.Fields.DISPATCHLOADNOTEXT)
      If .DispatchLoadID IsNot Nothing Then .DispatchLoadStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DispatchLoad.Fields.DISPATCHLOADSTATUSNAME)
      If .DispatchLoadID IsNot Nothing Then .DriverNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DispatchLoad.Fields.DRIVERNAME)
      If .DispatchLoadID IsNot Nothing Then .HaulierBookingRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DispatchLoad.Fields.HAULIERBOOKINGREF)
      If .DispatchLoadID IsNot Nothing Then .IsChargeableCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DispatchLoad.Fields.ISCHARGEABLE)
      If .DispatchLoadID Is Nothing AndAlso (Not _cfg.IsInitialised) Then .IsChargeableCheckBox.IsChecked = False

      ' The load type list is fetched on every refresh, new load or not. It is filled before the
      ' stored LoadTypeID is selected below.
      SCREENDATA.LoadTypeIDComboBox_CACHEITEM = APSV.DataLayer.LoadType.Get()

      If Not SCREENDATA.LoadTypeIDComboBox_CACHEITEM.Success Then

        ' An unexpected Error has occurred - Critical.
        Throw New ScreenDataException(SCREENDATA.LoadTypeIDComboBox_CACHEITEM)
      End If

      ' Set the list-of-values data
      .LoadTypeIDComboBox.Initialize(SCREENDATA.LoadTypeIDComboBox_CACHEITEM.Data, Silos.LoadType.Fields.LOADTYPEID, Silos.LoadType.Fields.LOADTYPENAME)
      If .DispatchLoadID IsNot Nothing Then .LoadTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DispatchLoad.Fields.LOADTYPEID)
      If .DispatchLoadID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DispatchLoad.Fields.NOTES)
      If .DispatchLoadID IsNot Nothing Then .VehicleRegTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DispatchLoad.Fields.VEHICLEREG)
      ' The haulier list depends on the selected load type. With none selected, as on first
      ' opening a new load, the haulier combo is made read-only and its list is not fetched. A
      ' haulier value chosen earlier is not cleared in that case.
      If .LoadTypeIDComboBox.SelectedValue IsNot Nothing Then

        .HaulierIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadWrite

        ' The first argument is True only for a load that has not been saved yet.
        SCREENDATA.HaulierIDComboBox_CACHEITEM = APSV.DataLayer.Haulier_ByDispatchLoadTypeID.Get(.DispatchLoadID Is Nothing, .LoadTypeIDComboBox.SelectedValue)

        If Not SCREENDATA.HaulierIDComboBox_CACHEITEM.Success Then

          ' An unexpected Error has occurred - Critical.
          Throw New ScreenDataException(SCREENDATA.HaulierIDComboBox_CACHEITEM)
        End If

        ' Set the list-of-values data
        .HaulierIDComboBox.Initialize(SCREENDATA.HaulierIDComboBox_CACHEITEM.Data, Silos.Haulier_ByDispatchLoadTypeID.Fields.HAULIERID, Silos.Haulier_ByDispatchLoadTypeID.Fields.HAULIERNAME)

      Else
        'We will always update this in screen
        .HaulierIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
      End If
' You must check if you have a parent ID to call parent level lookups. Otherwise the query takes forever to run.
      If .DispatchLoadID IsNot Nothing Then .HaulierIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DispatchLoad.Fields.HAULIERID)

      Finally

      ' Re-instate our events
      WFSV.IsSuppressEvents = False
      End Try

      ' Values set above are not user edits, so the screen starts clean.
      IsDirty = False

    End With ' With _cfg.Fields

  End Sub


  ' Sets the initial values of certain controls, to be used later on to determine if
  ' the values have been changed - for example, on a SaveAs event, or when selecting 
  ' another record. The initial values need to be known to determine if the prev.
  ' record is to be saved or not. (Good UI would prompt the user to save the record
  ' if any value has changed from the initial).
  Public Sub SetControlInitialValues()

    ' Only the dispatch date gets an initial value here; no other control's InitialValue is set.
    With _cfg.Fields

      With .DispatchDateDatePicker

        .InitialValue = .Value
      End With

    End With

  End Sub


#Region " Grids "

#Region " Grid:  StockLocation_DispatchPalletGrid "

  ' Refreshes the data and formatting of the StockLocation_DispatchPalletGrid.
  Public Sub Refresh_StockLocation_DispatchPalletGrid()

    ' Fetches the pallets for this load under the current client filter, adds the front-end flag
    ' columns, merges back rows that failed on the last save, then rebuilds the grid. With no
    ' DispatchLoadID the grid is hidden. Errors are not rethrown: they set abort-and-close, and
    ' the Finally raises the critical error.
    With _cfg.Fields

      Try

        ' 1.  Check that all parent filters have been applied.
        If .DispatchLoadID IsNot Nothing Then

          StockLocation_DispatchPalletGrid_DATA.CacheItem = APSV.DataLayer.StockLocation_DispatchPalletList.Get(Nothing, Nothing, Nothing, .DispatchLoadID, .StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox.SelectedValue, Nothing, Nothing)

          If Not StockLocation_DispatchPalletGrid_DATA.CacheItem.Success Then

            ' An unexpected Error has occurred - Critical.
            Throw New ScreenDataException(StockLocation_DispatchPalletGrid_DATA.CacheItem)
          End If

          ' 3.  Set the runtime permission type to fill the data in.
          .StockLocation_DispatchPalletGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.ReadWrite

          ' Set the data to a local datatable.
          Dim gridData As DataTable = StockLocation_DispatchPalletGrid_DATA.CacheItem.Data

          ' 5.  Add additional columns required on the front-end.
          gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          ' The front-end columns are added before error rows are merged, since the merge copies
          ' whole rows by position. IsValid defaults to True, the other flags to False, and the
          ' error text to empty.
          gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' 6.  If there are any errors, then re-populate those rows onto the grid with
          '     their error masks (after creating the appropriate columns).
          If .StockLocation_DispatchPalletGrid.ErrorData IsNot Nothing Then

            '     A.  If any datatable rows cannot be re-populated because the key has been
            '         deleted by another user, keep them for reporting.
            Dim noAffectRowIDs As New List(Of String)

            ' Set the errored data columns to display
            For Each rw As DataRow In .StockLocation_DispatchPalletGrid.ErrorData.Rows

              '     B.  Find any rows that already exist on the grid - these will be errored-inserts
              '         or errored-updates of a record that already exists or has already been saved.
              '         Tip: Group the rows to correct by key value.
              Dim primaryKey_DispatchPalletStockLocationID As Integer? = rw.Field(Of Integer?)(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID.ColumnName)

              ' A keyed error row replaces the fetched row with the same key. A row with no key
              ' has never been saved and is added as a new row.
              If primaryKey_DispatchPalletStockLocationID IsNot Nothing Then

                ' Rows are matched on the key with a nullable '=', so a fetched row whose key is
                ' Nothing never matches. The query is deferred and runs again for Any and for
                ' origErrorRows(0). Only the first matching row is replaced.
                Dim origErrorRows = From row As DataRow In gridData.AsEnumerable
                                    Where row.Field(Of Integer?)(Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID.ColumnName) = primaryKey_DispatchPalletStockLocationID
                                    Select row

                ' A keyed error row with no fetched match is reported, not shown. This also
                ' happens when the current client filter excludes that row, not only when the row
                ' was deleted.
                If Not origErrorRows.Any() Then

                  ' The row/s affected by the error no longer exist(s) on the grid.
                  ' Add message for this row to the list of missing rows.
                  Dim msg As String = rw.Field(Of String)(Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Only the part of the error text from its first '*' is listed, so every stored
                  ' error text must contain a '*'. With none, IndexOf gives -1 and Substring
                  ' throws; a Nothing text throws as well. E.g. "Save failed *Order is closed" for
                  ' key 12 is listed as "DispatchPalletStockLocationID: 12", a new line, then
                  ' "*Order is closed".
                  noAffectRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.StockLocation_DispatchPalletGrid_Columns.DispatchPalletStockLocationID.ColumnName, primaryKey_DispatchPalletStockLocationID, vbNewLine, msg.Substring(msg.IndexOf("*"c)) + vbNewLine))

                Else

                  ' Apply the error-status to the updated data row.
                  gridData.Rows(gridData.Rows.IndexOf(origErrorRows(0))).ItemArray = rw.ItemArray
                End If

              Else

                '     D.  All other row states should be added as individual rows 
                '         (original errored states, update or delete, and new-inserts).
                Dim insertRow As DataRow

                ' ItemArray is copied by position, so ErrorData must have the same columns in the
                ' same order as gridData, including the five front-end columns added above. A row
                ' with a different column count or order lands in the wrong columns or fails.
                insertRow = gridData.NewRow
                insertRow.ItemArray = rw.ItemArray

                ' Keyless error rows are placed at index 0, ahead of the fetched rows. Several
                ' such rows therefore end up in reverse of their ErrorData order.
                gridData.Rows.InsertAt(insertRow, 0)
              End If
            Next

            ' Display the user message of rows that could not be displayed.
            If noAffectRowIDs.Count > 0 Then

              ' All missing rows are reported in one message. Each shows the key column name and
              ' key, then the error text from its '*'.
              RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." + vbNewLine + vbNewLine + "Rows affected:" + vbNewLine + vbNewLine + String.Join(vbNewLine, noAffectRowIDs.ToArray()), False)
            End If

            ' We will always allow users to see and interact with the error chrome button when there are errors.
            If .StockLocation_DispatchPalletGrid.ErrorData.Rows.Count > noAffectRowIDs.Count Then
              ' Reached when at least one error row is on the grid: keyless rows always are, and
              ' keyed ones are unless reported missing. E.g. 3 error rows with 1 missing gives 3 >
              ' 1, so the button column is shown read-only. 2 rows both missing gives 2 > 2, which
              ' is false, so it is hidden.
              Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            Else
              'all errors affect missing rows, so disable the error button
              Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
            End If
            'Set grid dirty so user knows above state
            .StockLocation_DispatchPalletGrid.IsDirty = True

          Else

            ' Hide the chrome error state column.
            Fields.StockLocation_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
            ' Set grid dirty state to false
            .StockLocation_DispatchPalletGrid.IsDirty = False
          End If

          ' Clear the error data
          .StockLocation_DispatchPalletGrid.ErrorData = Nothing
          ' 7.  Rebuild the grid rows and set the follow-on formatting required at runtime.
          .StockLocation_DispatchPalletGrid.RefreshGrid(gridData)

          ' 8.  Set the design permission type to read/write to allow the grid to be edited.
          .StockLocation_DispatchPalletGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite
        Else

          ' 8.  Hide the grid as its parent filters have not been set.
          .StockLocation_DispatchPalletGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        End If


        'Ensure our final setting of permissiontype is applied to the grid before exit the grid control routine
        .StockLocation_DispatchPalletGrid.ControlPermissions.ApplyPermissionType()

      Catch screenDataException As ScreenDataException

        ' The user message carried by the exception is passed on. The Finally below then raises
        ' the critical error.
        _cfg.SetAbortAndClose(screenDataException, screenDataException.Message, screenDataException.ParameterText, screenDataException.UserErrorMessage)
      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)
      Finally

        If _cfg.IsAbortAndClose Then

          ' Runs after either catch, and also when the flag was already set before this method.
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try


    End With

  End Sub

#End Region


#Region " Grid:  SalesOrderLineGrid "

  ' Refreshes the data and formatting of the SalesOrderLineGrid.
  Public Sub Refresh_SalesOrderLineGrid()

    With _cfg.Fields

      Try

        ' 1.  Check that all parent filters have been applied.
        If .DispatchLoadID IsNot Nothing Then

          ' All three filter values and the load key go to the query; a filter left empty is
          ' passed as Nothing.
          SalesOrderLineGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.Get(.SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue, .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue, .DispatchLoadID, .SalesOrderLine_DispatchToClientIDFilterComboBox.SelectedValue)

          If Not SalesOrderLineGrid_DATA.CacheItem.Success Then

            ' An unexpected Error has occurred - Critical.
            Throw New ScreenDataException(SalesOrderLineGrid_DATA.CacheItem)
          End If

          ' 3.  Set the runtime permission type to fill the data in.
          .SalesOrderLineGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.ReadWrite

          ' Set the data to a local datatable.
          Dim gridData As DataTable = SalesOrderLineGrid_DATA.CacheItem.Data

          ' 5.  Add additional columns required on the front-end.
          gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          ' Same front-end columns and defaults as the pallet grid.
          gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' 6.  If there are any errors, then re-populate those rows onto the grid with
          '     their error masks (after creating the appropriate columns).
          If .SalesOrderLineGrid.ErrorData IsNot Nothing Then

            '     A.  If any datatable rows cannot be re-populated because the key has been
            '         deleted by another user, keep them for reporting.
            Dim noAffectRowIDs As New List(Of String)

            ' Set the errored data columns to display
            For Each rw As DataRow In .SalesOrderLineGrid.ErrorData.Rows

              '     B.  Find any rows that already exist on the grid - these will be errored-inserts
              '         or errored-updates of a record that already exists or has already been saved.
              '         Tip: Group the rows to correct by key value.
              Dim primaryKey_SalesOrderLineID As Integer? = rw.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName)

              If primaryKey_SalesOrderLineID IsNot Nothing Then

                Dim origErrorRows = From row As DataRow In gridData.AsEnumerable
                                    Where row.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName) = primaryKey_SalesOrderLineID
                                    Select row

                If Not origErrorRows.Any() Then

                  ' The row/s affected by the error no longer exist(s) on the grid.
                  ' Add message for this row to the list of missing rows.
                  Dim msg As String = rw.Field(Of String)(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Same '*' rule as the pallet grid: the error text must contain a '*'.
                  noAffectRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName, primaryKey_SalesOrderLineID, vbNewLine, msg.Substring(msg.IndexOf("*"c)) + vbNewLine))

                Else

                  ' Apply the error-status to the updated data row.
                  gridData.Rows(gridData.Rows.IndexOf(origErrorRows(0))).ItemArray = rw.ItemArray
                End If

              Else

                '     D.  All other row states should be added as individual rows 
                '         (original errored states, update or delete, and new-inserts).
                Dim insertRow As DataRow

                insertRow = gridData.NewRow
                insertRow.ItemArray = rw.ItemArray

                gridData.Rows.InsertAt(insertRow, 0)
              End If
            Next

            ' Display the user message of rows that could not be displayed.
            If noAffectRowIDs.Count > 0 Then

              RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." + vbNewLine + vbNewLine + "Rows affected:" + vbNewLine + vbNewLine + String.Join(vbNewLine, noAffectRowIDs.ToArray()), False)
            End If

            ' We will always allow users to see and interact with the error chrome button when there are errors.
            If .SalesOrderLineGrid.ErrorData.Rows.Count > noAffectRowIDs.Count Then
              Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            Else
              'all errors affect missing rows, so disable the error button
              Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
            End If
            'Set grid dirty so user knows above state
            .SalesOrderLineGrid.IsDirty = True

          Else

            ' Hide the chrome error state column.
            Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
            ' Set grid dirty state to false
            .SalesOrderLineGrid.IsDirty = False
          End If

          ' Clear the error data
          .SalesOrderLineGrid.ErrorData = Nothing
          ' 7.  Rebuild the grid rows and set the follow-on formatting required at runtime.
          .SalesOrderLineGrid.RefreshGrid(gridData)

          ' 8.  Set the design permission type to read/write to allow the grid to be edited.
          .SalesOrderLineGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite
        Else

          ' 8.  Hide the grid as its parent filters have not been set.
          .SalesOrderLineGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        End If


        'Ensure our final setting of permissiontype is applied to the grid before exit the grid control routine
        .SalesOrderLineGrid.ControlPermissions.ApplyPermissionType()

      Catch screenDataException As ScreenDataException

        _cfg.SetAbortAndClose(screenDataException, screenDataException.Message, screenDataException.ParameterText, screenDataException.UserErrorMessage)
      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)
      Finally

        If _cfg.IsAbortAndClose Then

          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try


    End With

  End Sub

#End Region


#Region " Grid:  DispatchLoadOrderGrid "

  ' Refreshes the data and formatting of the DispatchLoadOrderGrid.
  Public Sub Refresh_DispatchLoadOrderGrid()

    ' Same steps as the pallet grid, with two additions. The DispatchOrderID combo list is loaded
    ' first. New-row insert is turned off while error rows are shown and turned back on only by a
    ' refresh that finds no error data.
    With _cfg.Fields

      Try

        ' 1.  Check that all parent filters have been applied.
        ' 2.  For performance reasons, build up lookups (after populating the arrays)
        '     This should be done even if the filters are not set to show something on the grid, so
        '     that combos are applied and ready for when data is entered.
        '     If the grid is editable, then populate the combobox display lists for combobox columns
        RefreshGridCombos_DispatchLoadOrderGrid()


        ' 3.  Populate the grid with the normal data from the query.
        If .DispatchLoadID IsNot Nothing Then

          ' 2.  For performance reasons, build up lookups (after populating the arrays)
          '     This should be done even if the filters are not set to show something on the grid, so
          '     that combos are applied and ready for when data is entered.
          '     If the grid is editable, then populate the combobox display lists for combobox columns
          RefreshGridCombos_DispatchLoadOrderGrid()

          DispatchLoadOrderGrid_DATA.CacheItem = APSV.DataLayer.DispatchLoadOrder.Get(.DispatchLoadID, Nothing)

          If Not DispatchLoadOrderGrid_DATA.CacheItem.Success Then

            ' An unexpected Error has occurred - Critical.
            Throw New ScreenDataException(DispatchLoadOrderGrid_DATA.CacheItem)
          End If

          ' 3.  Set the runtime permission type to fill the data in.
          .DispatchLoadOrderGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.ReadWrite

          ' Set the data to a local datatable.
          Dim gridData As DataTable = DispatchLoadOrderGrid_DATA.CacheItem.Data

          ' 5.  Add additional columns required on the front-end.
          gridData.Columns.Add(New DataColumn(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          ' Same front-end columns and defaults as the pallet grid.
          gridData.Columns.Add(New DataColumn(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.DispatchLoadOrderGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' 6.  If there are any errors, then re-populate those rows onto the grid with
          '     their error masks (after creating the appropriate columns).
          If .DispatchLoadOrderGrid.ErrorData IsNot Nothing Then

            '     A.  If any datatable rows cannot be re-populated because the key has been
            '         deleted by another user, keep them for reporting.
            Dim noAffectRowIDs As New List(Of String)

            ' Set the errored data columns to display
            For Each rw As DataRow In .DispatchLoadOrderGrid.ErrorData.Rows

              '     B.  Find any rows that already exist on the grid - these will be errored-inserts
              '         or errored-updates of a record that already exists or has already been saved.
              '         Tip: Group the rows to correct by key value.
              Dim primaryKey_DispatchLoadOrderID As Integer? = rw.Field(Of Integer?)(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID.ColumnName)

              If primaryKey_DispatchLoadOrderID IsNot Nothing Then

                Dim origErrorRows = From row As DataRow In gridData.AsEnumerable
                                    Where row.Field(Of Integer?)(Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID.ColumnName) = primaryKey_DispatchLoadOrderID
                                    Select row

                If Not origErrorRows.Any() Then

                  ' The row/s affected by the error no longer exist(s) on the grid.
                  ' Add message for this row to the list of missing rows.
                  Dim msg As String = rw.Field(Of String)(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  noAffectRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.DispatchLoadOrderGrid_Columns.DispatchLoadOrderID.ColumnName, primaryKey_DispatchLoadOrderID, vbNewLine, msg.Substring(msg.IndexOf("*"c)) + vbNewLine))

                Else

                  ' Apply the error-status to the updated data row.
                  gridData.Rows(gridData.Rows.IndexOf(origErrorRows(0))).ItemArray = rw.ItemArray
                End If

              Else

                '     D.  All other row states should be added as individual rows 
                '         (original errored states, update or delete, and new-inserts).
                Dim insertRow As DataRow

                ' For this grid, ErrorData is cloned from the grid's Data in
                ' DispatchLoadOrderGrid_Save, so the positional copy lines up with gridData.
                insertRow = gridData.NewRow
                insertRow.ItemArray = rw.ItemArray

                gridData.Rows.InsertAt(insertRow, 0)
              End If
            Next

            ' Display the user message of rows that could not be displayed.
            If noAffectRowIDs.Count > 0 Then

              RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." + vbNewLine + vbNewLine + "Rows affected:" + vbNewLine + vbNewLine + String.Join(vbNewLine, noAffectRowIDs.ToArray()), False)
            End If

            ' We will always allow users to see and interact with the error chrome button when there are errors.
            If .DispatchLoadOrderGrid.ErrorData.Rows.Count > noAffectRowIDs.Count Then
              Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            Else
              'all errors affect missing rows, so disable the error button
              Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
            End If
            'disable insert (NEW empty row at bottom of grid), as errored rows exist
            .DispatchLoadOrderGrid.IsInsertable = False
            'Set grid dirty so user knows above state
            .DispatchLoadOrderGrid.IsDirty = True

          Else

            ' Hide the chrome error state column.
            Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
            'enable insert (NEW empty row at bottom of grid), as NO errored rows exist
            .DispatchLoadOrderGrid.IsInsertable = True
            ' Set grid dirty state to false
            .DispatchLoadOrderGrid.IsDirty = False
          End If

          ' Clear the error data
          .DispatchLoadOrderGrid.ErrorData = Nothing
          ' 7.  Rebuild the grid rows and set the follow-on formatting required at runtime.
          .DispatchLoadOrderGrid.RefreshGrid(gridData)

          ' 8.  Set the design permission type to read/write to allow the grid to be edited.
          .DispatchLoadOrderGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite
        Else

          ' 8.  Hide the grid as its parent filters have not been set.
          .DispatchLoadOrderGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
        End If


        'Ensure our final setting of permissiontype is applied to the grid before exit the grid control routine
        .DispatchLoadOrderGrid.ControlPermissions.ApplyPermissionType()

      Catch screenDataException As ScreenDataException

        _cfg.SetAbortAndClose(screenDataException, screenDataException.Message, screenDataException.ParameterText, screenDataException.UserErrorMessage)
      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)
      Finally

        If _cfg.IsAbortAndClose Then

          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try


    End With

  End Sub


  ' Refreshes the (populates the) internal lookup arrays.
  Private Sub RefreshGridCombos_DispatchLoadOrderGrid()

    With _cfg.Fields
      ' 1.  Build filtering parameters.

      ' 2.  Query the data for the combos
      If .DispatchLoadID IsNot Nothing Then

        ' With no DispatchLoadID the cache item keeps whatever it held before. When it is Nothing,
        ' the null-conditional below passes Nothing as the combo data.
        DispatchLoadOrderGrid_DATA.DispatchOrderID_CACHEITEM = APSV.DataLayer.DispatchOrder_SimpleList.Get(Nothing, False, .DispatchLoadID)

        If Not DispatchLoadOrderGrid_DATA.DispatchOrderID_CACHEITEM.Success Then

          ' An unexpected Error has occurred - Critical.
          Throw New ScreenDataException(DispatchLoadOrderGrid_DATA.DispatchOrderID_CACHEITEM)
        End If
      End If
      ' 3.  Set the data to the combos
      .DispatchLoadOrderGrid.SetComboData(Fields.DispatchLoadOrderGrid_Columns.DispatchOrderID, DispatchLoadOrderGrid_DATA.DispatchOrderID_CACHEITEM?.Data)

    End With

  End Sub

#End Region


#End Region

#Region " Filters "

#Region " Filters:  StockLocation_DispatchPalletTab "

  ' Refreshes the filters available to the user for the StockLocation_DispatchPalletTab.
  Public Sub RefreshTabFilters_StockLocation_DispatchPalletTab()

    Try

      With _cfg.Fields

        ' Called even when DispatchLoadID is Nothing; the key is passed through as it is.
        TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.DispatchToClientID_CACHEITEM = APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.Get(.DispatchLoadID)

        If Not TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.DispatchToClientID_CACHEITEM.Success Then

          ' An unexpected Error has occurred - Critical.
          Throw New ScreenDataException(TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.DispatchToClientID_CACHEITEM)
        End If

        ' Events are suppressed only while the list is filled. Afterwards they are set to False
        ' whatever they were before this call.
        WFSV.IsSuppressEvents = True

        .StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox.Initialize(TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.DispatchToClientID_CACHEITEM.Data, Silos.Client_DispatchToClientByDispatchLoadID.Fields.DISPATCHTOCLIENTID, Silos.Client_DispatchToClientByDispatchLoadID.Fields.DISPATCHTOCLIENTNAME)

        ' Events are resumed before the initial 0 is assigned below, so that assignment raises the
        ' combo's events. The 0 is set only on the tab's first initialisation; later refreshes
        ' keep the user's choice.
        WFSV.IsSuppressEvents = False

        ' Set the SelectedValue to the currently selected value and
        ' reset it after initialising the combobox
        If Not _cfg.StockLocation_DispatchPalletTab_IsInitialised Then .StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox.SelectedValue = 0

      End With

    Catch screenDataException As ScreenDataException

      _cfg.SetAbortAndClose(screenDataException, screenDataException.Message, screenDataException.ParameterText, screenDataException.UserErrorMessage)
    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)
    Finally

      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

#End Region


#Region " Filters:  SalesOrderLineTab "

  ' Refreshes the filters available to the user for the SalesOrderLineTab.
  Public Sub RefreshTabFilters_SalesOrderLineTab()

    Try

      With _cfg.Fields

        ' Get the data from the DB using this method
        TAB_SALESORDERLINE_FILTER_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)


        If Not TAB_SALESORDERLINE_FILTER_DATA.AssetTypeID_CACHEITEM.Success Then

          ' An unexpected Error has occurred - Critical.
          Throw New ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.AssetTypeID_CACHEITEM)
        End If

        WFSV.IsSuppressEvents = True

        .SalesOrderLine_AssetTypeIDFilterComboBox.Initialize(TAB_SALESORDERLINE_FILTER_DATA.AssetTypeID_CACHEITEM.Data, Silos.AssetType_SimpleList.Fields.ASSETTYPEID, Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

        WFSV.IsSuppressEvents = False

        TAB_SALESORDERLINE_FILTER_DATA.DispatchToClientID_CACHEITEM = APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.Get(.DispatchLoadID)

        If Not TAB_SALESORDERLINE_FILTER_DATA.DispatchToClientID_CACHEITEM.Success Then

          ' An unexpected Error has occurred - Critical.
          Throw New ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.DispatchToClientID_CACHEITEM)
        End If

        WFSV.IsSuppressEvents = True

        .SalesOrderLine_DispatchToClientIDFilterComboBox.Initialize(TAB_SALESORDERLINE_FILTER_DATA.DispatchToClientID_CACHEITEM.Data, Silos.Client_DispatchToClientByDispatchLoadID.Fields.DISPATCHTOCLIENTID, Silos.Client_DispatchToClientByDispatchLoadID.Fields.DISPATCHTOCLIENTNAME)

        WFSV.IsSuppressEvents = False

        ' The model list depends on the chosen asset type. With no type, the model filter is
        ' cleared and made read-only; the clearing happens with events on.
        If .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then


          TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue, False)

          If Not TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM.Success Then

            ' An unexpected Error has occurred - Critical.
            Throw New ScreenDataException(TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM)
          End If

          WFSV.IsSuppressEvents = True

          .SalesOrderLine_AssetModelIDFilterComboBox.Initialize(TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM.Data, Silos.AssetModel_SimpleList.Fields.ASSETMODELID, Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)

          WFSV.IsSuppressEvents = False

          'Re-enable the combobox control permmission
          .SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadWrite

        Else

          .SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue = Nothing

          .SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly

        End If

      End With

    Catch screenDataException As ScreenDataException

      _cfg.SetAbortAndClose(screenDataException, screenDataException.Message, screenDataException.ParameterText, screenDataException.UserErrorMessage)
    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)
    Finally

      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

#End Region


#End Region


  ' Validates the Filters of the Tab with the same name - StockLocation_DispatchPalletTab
  Public Function StockLocation_DispatchPalletTabFilters_IsValid() As Boolean

    With _cfg.Fields

      Return True

    End With

  End Function


  ' Validates the Filters of the Tab with the same name - SalesOrderLineTab
  Public Function SalesOrderLineTabFilters_IsValid() As Boolean

    With _cfg.Fields

      Return True

    End With

  End Function

#End Region

#Region " General "

  ' Gets a String to be displayed to the user as the screen's Tab's subtitle.
  Public Function GetScreenSubTitle() As String

    With _cfg.Fields


      ' CStr of an empty value gives Nothing, so a load that has not been saved has no subtitle.
      Return CStr(.DispatchLoadNoTextTextBox.Value)

    End With

  End Function

#End Region

#Region " CRUD Routines "

#Region " PreSave Validation "

  ''' <summary>
  ''' Any message added to the list blocks the save and is shown once, joined by new lines. An empty
  ''' list returns True.
  ''' </summary>
  Public Function Main_PreSave() As Boolean

    With _cfg.Fields

      Dim preSaveFailActionList As New List(Of String)

      If preSaveFailActionList.Count > 0 Then

        'If the pre-save actions fails, then do not try to save, we display the message here instead
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, preSaveFailActionList), False)

      End If

      Return preSaveFailActionList.Count = 0

    End With
  End Function

#End Region

#Region " Save "

  ' Saves the Main form - DispatchLoad database table.
  Public Function Main_Save() As Boolean

    ' IsChecked is read with .Value, so the checkbox must hold True or False, never Nothing, when
    ' this runs. RefreshControls gives it a value on the first refresh. DispatchLoadID is Nothing
    ' for a load that has not been saved yet.
    With _cfg.Fields

      ' Try to call the save method of the DispatchLoad Class. Save method has it's calls
      ' set up via the ExactCodeGen tool.
      Dim result As Common.DAL.Framework.ProcResult = APSV.DataLayer.DispatchLoad.Save(.DispatchDateDatePicker.Value, .DispatchLoadID, CStr(.DriverNameTextBox.Value), .HaulierIDComboBox.SelectedValue, .LoadTypeIDComboBox.SelectedValue, CStr(.NotesTextBox.Value), CStr(.VehicleRegTextBox.Value), CStr(.HaulierBookingRefTextBox.Value), .IsChargeableCheckBox.IsChecked.Value)

      ' Set the new or existing Primary Key of this table and clear the dirty flag
      ' if saved.
      If result.Success Then

        ' The returned key is stored, so later refreshes of the controls and grids load the saved
        ' record instead of treating the load as new.
        .DispatchLoadID = result.ReturnValue

        IsDirty = False

      Else 'If result.Success Then

        ' Only non-validation failures are logged. Validation failures are only shown to the user,
        ' like every failure.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(), False)

      End If

      'Set rowversion mismatch flag on configuration
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation

      ' HasRowVersionValidation is overwritten on every save, success or failure, so it reflects
      ' the latest attempt only.
      Return result.Success

    End With

  End Function

#End Region

#Region " SaveGrid ( DispatchLoadOrderGrid ) "

  ' Saves the DispatchLoadOrderGrid grid back to the DispatchLoadOrder silo.
  Public Function DispatchLoadOrderGrid_Save() As Boolean

    ' Writes the order grid row by row: deletes first, then inserts and updates. Failed rows are
    ' kept in ErrorData so the next Refresh_DispatchLoadOrderGrid puts them back on the grid with
    ' their error text.
    With _cfg.Fields

      ' Perform operation if grid requires a refresh or hasn't been initialised before.
      If .DispatchLoadOrderGrid.IsDirty Then

        Dim result As Common.DAL.Framework.ProcResult

        ' Reset all the counts.
        .DispatchLoadOrderGrid.ResetCounts()

        'Perform deletes first.
        For Each deletedRow In From dr As DataRow In .DispatchLoadOrderGrid.Data Where dr.Field(Of Nullable(Of Boolean))(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISDELETED.ColumnName) Select dr

          ' Deletes run before inserts and updates, so a row that is both changed and deleted is
          ' only deleted. The key comes from the row, so a row added and marked deleted before it
          ' was ever saved passes Nothing here.
          result = APSV.DataLayer.DispatchLoadOrder.Delete(deletedRow.Field(Of Integer?)(Silos.DispatchLoadOrder.Fields.DISPATCHLOADORDERID))

          If Not result.Success Then

            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

            ' The error text and flag are written onto the grid row before ImportRow, so the
            ' copied row carries them into the next refresh.
            deletedRow.SetField(Of String)(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORTEXT.columnName, result.UserErrorMessage())
            deletedRow.SetField(Of Boolean)(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORFLAG.columnName, True)

            ' Clone copies the columns but no rows. ErrorData is created on the first failure with
            ' the grid's own layout, then collects one copied row per failure.
            ' Refresh_DispatchLoadOrderGrid later merges these rows back by position and clears
            ' ErrorData.
            If .DispatchLoadOrderGrid.ErrorData Is Nothing Then .DispatchLoadOrderGrid.ErrorData = .DispatchLoadOrderGrid.Data.Clone()

            .DispatchLoadOrderGrid.ErrorData.ImportRow(deletedRow)

            ' Each row goes through its own call. A failure is recorded and counted, and the loop
            ' carries on with the remaining rows.
            .DispatchLoadOrderGrid.ErrorCount += 1

          Else
            .DispatchLoadOrderGrid.SuccessCount += 1
          End If
        Next

        ' Perform inserts and updates.
        For Each changedRow In From cr As DataRow In .DispatchLoadOrderGrid.Data Where cr.Field(Of Nullable(Of Boolean))(Fields.DispatchLoadOrderGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not cr.Field(Of Nullable(Of Boolean))(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ISDELETED.ColumnName) Select cr

          ' The load key is read from each row, not from the screen's DispatchLoadID. Rows marked
          ' deleted were handled by the delete loop and are skipped here. Because the flags are
          ' nullable, a row whose HasChanged or IsDeleted is Nothing is not saved either.
          result = APSV.DataLayer.DispatchLoadOrder.Save(changedRow.Field(Of Integer?)(Silos.DispatchLoadOrder.Fields.DISPATCHLOADID), changedRow.Field(Of Integer?)(Silos.DispatchLoadOrder.Fields.DISPATCHLOADORDERID), changedRow.Field(Of Integer?)(Silos.DispatchLoadOrder.Fields.DISPATCHORDERID), changedRow.Field(Of Decimal?)(Silos.DispatchLoadOrder.Fields.TRANSPORTCOST))

          If Not result.Success Then

            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

            changedRow.SetField(Of String)(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORTEXT.columnName, result.UserErrorMessage())
            changedRow.SetField(Of Boolean)(Fields.DispatchLoadOrderGrid_Columns.COLUMN_ERRORFLAG.columnName, True)

            If .DispatchLoadOrderGrid.ErrorData Is Nothing Then .DispatchLoadOrderGrid.ErrorData = .DispatchLoadOrderGrid.Data.Clone()

            .DispatchLoadOrderGrid.ErrorData.ImportRow(changedRow)

            .DispatchLoadOrderGrid.ErrorCount += 1
          Else

            .DispatchLoadOrderGrid.SuccessCount += 1
          End If
        Next

      End If
        ' Returned on both paths. When the grid is not dirty, nothing is saved and the counts are
        ' not reset here.
        Return .DispatchLoadOrderGrid.IsSuccess

    End With

  End Function

#End Region


#End Region

#End Region

End Class

End Namespace
