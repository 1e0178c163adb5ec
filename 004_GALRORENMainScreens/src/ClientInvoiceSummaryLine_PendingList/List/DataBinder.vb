Option Strict On
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grid
Imports RalnoRo.WinForms.Settings
Imports Security = RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Structures

Namespace ClientInvoiceSummaryLine_PendingList.List
  ''' <summary>
  ''' Loads the grid and filter panel data for the pending invoice lines screen and binds it to the
  ''' controls held by the configuration's Fields.
  ''' </summary>
  Public Class DataBinder

#Region " Fields "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

    Public Sub New(ByVal configuration As Configuration)

      _cfg = configuration

    End Sub

#End Region

#Region " P: Refresh Grid "

    ' We have our Grid_DATA which holds all the DataTables supporting the grid.
    ' In this class, we do the actual data loading, and we bind (assign) the tables
    ' to the screens Grid control.

    Public Sub Refresh_Grid()

      Dim fld As Fields = _cfg.Fields

      Try

        ' 1. DATABASE - LOAD THE PRIMARY GRID DATATABLE FROM THE DATABASE
        Grid_DATA.CacheItem = APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.Get(fld.AssetTypeIDFilterComboBox.SelectedValue, fld.ClientIDFilterComboBox.SelectedValue, fld.HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue, fld.InvoiceLineTypeIDFilterComboBox.SelectedValue, fld.ClientInvoiceGroupIDFilterComboBox.SelectedValue, fld.SalesOrderID)
        ' A failed load throws, skips the binding steps, and is turned into an abort in the
        ' handlers below.
        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

        ' 2. TRANSFER THE PRIMARY AND LOOKUP TABLES TO THE GRID CONTROL.
        fld.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.DATAENTRY
        Dim PrimaryTable As DataTable = Grid_DATA.CacheItem.Data

        ' NOTE!! - WE PROVIDE SOME OTHER COLUMNS TO THE GRID TO HELP KEEP TRACK OF EACH ROW's COMPLETE STATE AND
        ' GRID VALIDATION STATE ETC.  THESE ARE NOT ACTUALL PART OF THE GRIDS "source database table" AND AS SUCH SHOULD
        ' NOT BE EXPORTED WHEN EXPORTING THE ROWS FROM THE GRID.  IF PART OF EXTENDING THIS SCREEN YOU WANT TO ADD AN ADDITIONAL
        ' COLUMN TO THE GRID WHICH IS NOT A PART OF THE IMPLEMENTING SOURCE TABLE, (a "CALCULATED OR PLACEHOLDER COL"),
        ' DO NOT ADD IT TO THE BOTTOM OF THIS LIST!.  INSTEAD ADD IT ABOVE THIS LINE/COMMENT. AND FOLLOW THE EXTENSIVE DOCUMENTATION AND
        ' DISCSUSSION **IN THE ENHANCED eHELP** REGARDING THE USE OF THE "COLUMN_ERRORBUTTON" COLUMN/COLUMN TYPE.

        ' ADD THE ROW STATE COLUMNS
        PrimaryTable.Columns.Add( _
           New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        ' These columns must be added before the ErrorData merge below, because copying ItemArray
        ' needs both tables to have the same column count. Each DefaultValue also fills the rows
        ' already loaded, so every fresh row starts valid, not deleted, unchanged and error-free.
        PrimaryTable.Columns.Add( _
           New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        PrimaryTable.Columns.Add( _
           New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})


        ' ADD THE ERROR/VALIDATION COLUMNS
        PrimaryTable.Columns.Add( _
           New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        PrimaryTable.Columns.Add( _
           New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


        ' 2.1 DATABASE - FINALLY WE MERGE BACK IN ANY INCARNATION OF A GRID DATA ROW THAT USED TO EXIST IN THE PRIMARY GRID TABLE ALREADY THAT CAN'T NOW BE LOADED FROM THE DATABASE,
        ' OR IF THE rowfilter IS SET TO "GRIDVALIDDIRTY" ONLY INVALID ROWS,
        ' SO THEIR VALIDATION WARNING CAN CONTINUE TO [STICK] UNABATED UNTIL THE USER CORRECTS IT. AND SHOULD THIS GRID ROW STILL HAPPEN TO FALL UNDER
        ' THE CURRENTLY ACTIVE ROWFILTER CRITERIA IT WILL BE DISPLAYED WITH IT'S ORIGINAL WARNING MESSAGE INTACT BY THIS PROCESS.
        '
        ' First Kill or clean up the ErrorData if the related row no longer exists.
        '
        Dim DeletedRowMessage As String
        If fld.Grid.ErrorData IsNot Nothing Then

          Dim IDsMissing As New List(Of String)
          ' Each kept error row is matched to a reloaded row by its InvoiceLineTypeID value. Only
          ' the first match is used. A null key means the row was never saved, so it is added back
          ' as a new row.
          For Each dr As DataRow In fld.Grid.ErrorData.Rows

            ' NOTE!: Our ERRORDATA table MUST include a column called ID in this same position that it exists in the main grids primary table
            Dim ID As Int32? = dr.Field(Of Int32?)(GALROREN.Main.Screens.ClientInvoiceSummaryLine_PendingList.List.Fields.Grid_Columns.InvoiceLineTypeID.ColumnName)
            If ID.HasValue Then

              ' NOTE!: Our ERRORDATA table MUST include a column called ID in this same position that it exists in the main grids primary table
              Dim FoundRows As IEnumerable(Of DataRow) = _
                  From r In PrimaryTable.Rows Select row = CType(r, DataRow)
                  Where row.Field(Of Int32?)(Fields.Grid_Columns.InvoiceLineTypeID.ColumnName) = ID
                  Select row
              If Not FoundRows.Any Then

                ' Collect the ID and the error text so the user can fix the problem.
                Dim InvoicelinetypeName As String = If(dr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName), "")
                Dim StarIndex As Int32 = InvoicelinetypeName.IndexOf("*"c)
                ' Each entry shows the key, then the error text from its first "*" onward.
                IDsMissing.Add($"{Fields.Grid_Columns.InvoiceLineTypeID.ColumnName}: {ID}{vbCrLf}{If(StarIndex >= 0, InvoicelinetypeName.Substring(StarIndex) & vbCrLf, "")}")

              Else

                ' The whole ItemArray is overwritten so the user's pending values and error text
                ' survive the reload. This only lines up if ErrorData has the same columns, in the
                ' same order, as PrimaryTable, including the five state and error columns added
                ' above.
                PrimaryTable.Rows(PrimaryTable.Rows.IndexOf(FoundRows.ElementAtOrDefault(0))).ItemArray = dr.ItemArray

              End If

            Else

              ' New, unsaved rows have no key to match on, so they are always re-added, never
              ' reported as missing. They go at the top of the grid.
              Dim newProductRow As DataRow = PrimaryTable.NewRow
              newProductRow.ItemArray = dr.ItemArray
              PrimaryTable.Rows.InsertAt(newProductRow, 0)

            End If

          Next

          ' All missing rows are reported in a single message box, not one box per row.
          If IDsMissing.Count > 0 Then
            DeletedRowMessage = $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, IDsMissing.ToArray)}"
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(DeletedRowMessage, False)
          End If

          ' Start showing the column validation symbol for all instances of an ErrorData table for this grid.
          If fld.Grid.ErrorData.Rows.Count > IDsMissing.Count Then

            ' The error button column is shown only if at least one error row was kept. For
            ' example, 3 error rows with 1 missing shows it, and 3 error rows with 3 missing hides
            ' it.
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.READONLY

          Else

            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.HIDDEN

          End If

          ' Restored rows carry unsaved edits, so the grid must stay dirty.
          fld.Grid.IsDirty = True

        Else

          ' Stop showing the column validation symbol for all instances of an ErrorData table for this grid.
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.HIDDEN
          fld.Grid.IsDirty = False

        End If

        ' FINALLY WE CAN ASSIGN OUR NEW RELOADED TABLES TO THE GRID CONTROL HERE, THEN HANDLE ANY RESULT BECAUSE CHANGES/SETTINGS THAT WERE APPLIED AFTER THE DATA WAS ASSIGNED WERE NOT CHECKED/SELECTED BY THE GRID.  THIS IS A PART OF OUR GRID TABLE INSERT/UPDATE DIVERGENCE
        ' NOTE!: THIS STEP WIPES OUT/CLEARS ANY GRID EXISTING ErrorData IT MUST BE REBUILD IN THE RefreshGrid HANDLER AFTER RefreshGrid() NOW IF NEEDED.
        fld.Grid.ErrorData = Nothing
        ' ErrorData has already been consumed above and is cleared before rebinding. Any errors
        ' still needed must be rebuilt after RefreshGrid.
        fld.Grid.RefreshGrid(PrimaryTable, Nothing)

        ' See if there are any hidden columns to hide.
        ' This allows for the values to be changed based on
        ' other criteria.
        fld.Grid.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Exit Sub

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Exit Sub

      Finally

        ' This runs on success, on failure and after Exit Sub. It only escalates when a handler
        ' has set the abort flag.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

#End Region

#Region " S: Refresh Main Filters "

    Public Sub RefreshMainFilters()

      Dim fld As Fields = _cfg.Fields
      ' Suppresses events while filter values and combo lists are set here, so this code's own
      ' assignments are not handled as user filter changes.
      WFSV.IsSuppressEvents = True
      Try

      ' 1. SET DEFAULT FILTER VALUES
      If Not _cfg.IsInitialised Then

        ' For an Individual Record (modal) Screen:
        ' Set the default value for each main Filter here (i.e. for a newly added row, when used as search criteria, etc.)
        fld.ClientIDFilterComboBox.SelectedValue = Nothing

        fld.SalesOrderID = Nothing

        fld.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing

        fld.InvoiceLineTypeIDFilterComboBox.SelectedValue = Nothing

        fld.AssetTypeIDFilterComboBox.SelectedValue = Nothing

        fld.HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue = Nothing

      End If

      ' 2. DATABASE CALL TO GET COMPLETE FILTER PANEL DATA
      FILTER_PANEL_DATA.ClientID_CACHEITEM = _
      APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)
      If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False, False)

      ' 3. TRANSFER FILTER PANEl DATA INTO PANEL
      fld.ClientIDFilterComboBox.Initialize( _
        FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

      ' 2. DATABASE CALL TO GET COMPLETE FILTER PANEL DATA
      FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM = _
      APSV.DataLayer.InvoiceLineType_SimpleList.Get(Nothing)
      If Not FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM, False, False)

      ' 3. TRANSFER FILTER PANEl DATA INTO PANEL
      fld.InvoiceLineTypeIDFilterComboBox.Initialize( _
        FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM.Data, DAL.Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPEID, DAL.Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPENAME)

      ' 2. DATABASE CALL TO GET COMPLETE FILTER PANEL DATA
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = _
      APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
      If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)

      ' 3. TRANSFER FILTER PANEl DATA INTO PANEL
      fld.AssetTypeIDFilterComboBox.Initialize( _
        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

      ' 2. DATABASE CALL TO GET COMPLETE FILTER PANEL DATA
      FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM = _
      APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)
      If Not FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM, False, False)

      ' 3. TRANSFER FILTER PANEl DATA INTO PANEL
      fld.HazardousBatteryConsignmentClientIDFilterComboBox.Initialize( _
        FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)


      ' A sales order can only be picked once a client is chosen.
      If fld.ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
        fld.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.DATAENTRY
      Else
        fld.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.HIDDEN
      End If

      If fld.ClientIDFilterComboBox.SelectedValue IsNot Nothing Then

        ' Invoice groups are loaded per client, so this list is rebuilt on every refresh that has
        ' a client selected.
        FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = APSV.DataLayer.ClientInvoiceGroup.Get(fld.ClientIDFilterComboBox.SelectedValue, False)
        If Not FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM, False, False)
        fld.ClientInvoiceGroupIDFilterComboBox.Initialize( _
          FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Data, DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
        fld.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.DATAENTRY

      Else

        ' With no client, any previous group selection is cleared so it is not sent to the grid
        ' load, and the combo is locked.
        fld.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
        fld.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.READONLY

      End If

      SalesOrderIDFilterSelector_SetDisplayValue()
      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' 5 HIDE OR SHOW CONTROLS DEPENDING ON THE USER OPTIONS.
      If _cfg.DataBinder.Filters_IsValid Then
        ' The filter button only appears when Filters_IsValid holds, which requires a client.
        fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DATAENTRY
      Else
        fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.HIDDEN
      End If

      fld = Nothing

    End Sub

    ''' <summary>
    ''' A client is the only required filter. All other filters may stay empty.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

      If _cfg.Fields.ClientIDFilterComboBox.SelectedValue Is Nothing Then
        Return False
      Else
        Return True
      End If

    End Function

    ''' <summary>
    ''' Shows the full name of the selected sales order. If the search returns no rows, the display
    ''' is cleared while SalesOrderID keeps its value.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_SetDisplayValue()

      Dim fld As Fields = _cfg.Fields

      If fld.SalesOrderID IsNot Nothing Then

        Dim CacheItem As DAL.Framework.CacheItem
        CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, fld.SalesOrderID, False, False, False, False)
        If Not CacheItem.Success Then Throw New ScreenDataException(CacheItem, False, False)

        If Not CacheItem.IsEmpty Then
          ' Only the first returned row is used for the display name.
          fld.SalesOrderIDFilterSelector.Value = CacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrder_Search.Fields.SALESORDERFULLNAME)
        Else
          fld.SalesOrderIDFilterSelector.Value = Nothing
        End If

      Else

        fld.SalesOrderIDFilterSelector.Value = Nothing

      End If

      fld = Nothing

    End Sub

#End Region

  End Class
End Namespace
