Option Strict Off

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ListBoxes

Namespace ClientInvoice.Details

  ''' <summary>
  ''' Binds one client invoice to the screen. It loads the header into _cfg.Fields and its controls,
  ''' fills each grid with its error rows merged back in, and saves the header, grid rows and
  ''' uploaded files.
  ''' </summary>
  Public Class DataBinder

#Region "Constucor & Private Methods"

    ''' <summary>
    ''' The Form configuration
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after every control refresh and every successful header save, so it only reflects
    ''' changes made after the last load or save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      ' Writes the auto-property's backing field directly, so any logic in a property setter is
      ' bypassed here.
      _IsDirty = False
    End Sub

    ''' <summary>
    ''' Fetches the header row for ClientInvoiceID into SCREENDATA. It throws a ScreenDataException
    ''' when the fetch fails, and throws one flagged True when the result is not exactly one row.
    ''' Later code can therefore read single values without checking the row count. With no ID the
    ''' cache is set to Nothing, so data from an earlier invoice cannot be read by mistake.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields

        If .ClientInvoiceID.HasValue Then
          Dim cacheItem As GALROREN.Common.DAL.Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.Get(
            .ClientInvoiceID
          )
          If Not cacheItem.Success Then
            Throw New GALROREN.Common.Structures.ScreenDataException(cacheItem)

          ElseIf Not cacheItem.IsSingleRow Then
            Throw New GALROREN.Common.Structures.ScreenDataException(cacheItem, True)
          End If
          ' Stored only after both checks pass, so SCREENDATA never holds a failed or multi-row
          ' result from this method.
          SCREENDATA.CacheItem = cacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' Fills every header field and control from the cached row. On the first call (not yet
    ''' initialised) it resets everything and takes ClientInvoiceID from the spawn parameters. On
    ''' later calls it keeps the current ID, which Main_Save may have replaced after a save.
    ''' Exceptions from LoadScreenData are not caught here and reach the caller.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        ' Events are suppressed while values are pushed into the controls. Every exit from this
        ' method must set the flag back to False, as the abort branch does before it leaves.
        WFSV.IsSuppressEvents = True
        Try

        If Not _cfg.IsInitialised Then

          .ClientID = Nothing
          .ClientInvoiceGroupID = Nothing
          .ClientInvoiceID = Nothing
          .HasClientInvoiceEmail = False
          .IsComplete = False
          .IsInvoiceConfirmed = False
          .IsInvoiceGroup = False
          .IsInvoiceSent = False
          .IsManual = False
          .IsManufacturerClient = False
          .IsSeparate = False
          .IsStatementApprovalExceeded = False
          .IsStatementApprovalWarning = False
          .IsStatementCancelled = False
          .IsStatementConfirmed = False
          .IsStatementConfirmedPendingFile = False
          .IsStatementOpenQuery = False
          .IsStatementPending = False
          .IsStatementPendingMissingPrices = False
          .PrevIsAccrueToActivityDates = False
          .SalesOrderID = Nothing
          .TrafficLightID = Nothing

          .ClientInvoiceGroupNameTextBox.Value = Nothing
          .ClientInvoiceGroupTypeNameTextBox.Value = Nothing
          .ClientNameTextBox.Value = Nothing
          .ClientPORefTextBox.Value = Nothing
          .FromDateTextBox.Value = Nothing
          .FullAddressTextBox.Value = Nothing
          .InvoiceDateTextBox.Value = Nothing
          .InvoiceDueDateTextBox.Value = Nothing
          .InvoiceFrequencyNameTextBox.Value = Nothing
          .InvoiceRefTextBox.Value = Nothing
          .InvoiceStatusNameTextBox.Value = Nothing
          .InvoiceTypeNameTextBox.Value = Nothing
          .IsAccrueToActivityDatesCheckBox.IsChecked = False
          .SageInvoiceNoTextBox.Value = Nothing
          .SalesOrderNoTextBox.Value = Nothing
          .StatementDateTextBox.Value = Nothing
          .StatementVersionNoTextBox.Value = Nothing
          .ToDateTextBox.Value = Nothing
          .TotalPriceExcVATTextBox.Value = Nothing
          .TotalPriceIncVATTextBox.Value = Nothing
          .TotalPriceVATTextBox.Value = Nothing
          .VATRateTextBox.Value = Nothing

          .FileSubTypeID = Nothing
          .IsClientVisible = False
          .IsInvoice = False
          .IsStatement = False

          .ApprovalMethodNameTextBox.Value = Nothing
          .ApprovalNotesTextBox.Value = Nothing
          .InvoiceSentTextTextBox.Value = Nothing
          .LastUpdatedTextTextBox.Value = Nothing
          .StatementApprovedContactNameTextBox.Value = Nothing
          .StatementApprovedTextTextBox.Value = Nothing
          .StatementCancelledTextTextBox.Value = Nothing
          .StatementConfirmedTextTextBox.Value = Nothing

          ' Only the first load reads the ID from the spawn parameters. Later refreshes keep
          ' whatever ID the fields already hold.
          .ClientInvoiceID = _cfg.SpawnParameters.ClientInvoiceID

        End If

        ' Must run after the ID is settled above, because it fetches by that ID.
        LoadScreenData()

        ' If the screen has been marked to abort, the controls are left as they are. Events are
        ' re-enabled before leaving so they are not left suppressed.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False

          Exit Sub

        End If

        ' With an ID present, LoadScreenData has already guaranteed exactly one cached row, so
        ' each GetSingleValue reads from that row.
        If Not .ClientInvoiceID Is Nothing Then
          .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTID)
          .ClientInvoiceGroupID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEGROUPID)
          .HasClientInvoiceEmail = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.HASCLIENTINVOICEEMAIL)
          .IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISCOMPLETE)
          .IsInvoiceConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISINVOICECONFIRMED)
          .IsInvoiceGroup = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISINVOICEGROUP)
          .IsInvoiceSent = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISINVOICESENT)
          .IsManual = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISMANUAL)
          .IsManufacturerClient = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISMANUFACTURERCLIENT)
          .IsSeparate = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISSEPARATE)
          .IsStatementApprovalExceeded = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISSTATEMENTAPPROVALEXCEEDED)
          .IsStatementApprovalWarning = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISSTATEMENTAPPROVALWARNING)
          .IsStatementCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISSTATEMENTCANCELLED)
          .IsStatementConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISSTATEMENTCONFIRMED)
          .IsStatementConfirmedPendingFile = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISSTATEMENTCONFIRMEDPENDINGFILE)
          .IsStatementOpenQuery = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISSTATEMENTOPENQUERY)
          .IsStatementPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISSTATEMENTPENDING)
          .IsStatementPendingMissingPrices = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISSTATEMENTPENDINGMISSINGPRICES)
          ' Holds the loaded accrue flag apart from the check box (set further down from the same
          ' field). The stored value stays as loaded even after the user changes the box.
          .PrevIsAccrueToActivityDates = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISACCRUETOACTIVITYDATES)
          .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.SALESORDERID)
          .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.TRAFFICLIGHTID)
          .ClientInvoiceGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEGROUPNAME)
          .ClientInvoiceGroupTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTINVOICEGROUPTYPENAME)
          .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTNAME)
          .ClientPORefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.CLIENTPOREF)
          .FromDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.ClientInvoice.Fields.FROMDATE)
          .FullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.FULLADDRESS)
          .InvoiceDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.ClientInvoice.Fields.INVOICEDATE)
          .InvoiceDueDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.ClientInvoice.Fields.INVOICEDUEDATE)
          .InvoiceFrequencyNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.INVOICEFREQUENCYNAME)
          .InvoiceRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.INVOICEREF)
          .InvoiceStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.INVOICESTATUSNAME)
          .InvoiceTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.INVOICETYPENAME)
          .IsAccrueToActivityDatesCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.ISACCRUETOACTIVITYDATES)
        ElseIf Not _cfg.IsInitialised Then
          .IsAccrueToActivityDatesCheckBox.IsChecked = False

        End If

        If Not .ClientInvoiceID Is Nothing Then
          .SageInvoiceNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.SAGEINVOICENO)
          .SalesOrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.SALESORDERNO)
          .StatementDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.ClientInvoice.Fields.STATEMENTDATE)
          .StatementVersionNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientInvoice.Fields.STATEMENTVERSIONNO)
          .ToDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.ClientInvoice.Fields.TODATE)
          .TotalPriceExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.ClientInvoice.Fields.TOTALPRICEEXCVAT)
          .TotalPriceIncVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.ClientInvoice.Fields.TOTALPRICEINCVAT)
          .TotalPriceVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.ClientInvoice.Fields.TOTALPRICEVAT)
          .VATRateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.ClientInvoice.Fields.VATRATE)
        End If

        ' Together with the next block, this sets the value whenever the screen is not yet
        ' initialised, whatever ClientInvoiceID holds. After initialisation, refreshes leave the
        ' value alone. The same pairing applies to the three flags that follow.
        If Not .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.ClientInvoiceDocument)
        End If

        If .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.ClientInvoiceDocument)
        End If

        ' Starts False on first load and is passed to ClientInvoiceFile.Save for each uploaded
        ' file in SaveFile.
        If Not .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsClientVisible = False
        End If

        If .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsClientVisible = False
        End If

        If Not .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsInvoice = False
        End If

        If .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsInvoice = False
        End If

        If Not .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsStatement = False
        End If

        If .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .IsStatement = False
        End If

        ' Status and audit texts are only filled for an existing invoice. For a new one they keep
        ' the Nothing set on first load.
        If Not .ClientInvoiceID Is Nothing Then
          .ApprovalMethodNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.APPROVALMETHODNAME)
          .ApprovalNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.APPROVALNOTES)
          .InvoiceSentTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.INVOICESENTTEXT)
          .LastUpdatedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.LASTUPDATEDTEXT)
          .StatementApprovedContactNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.STATEMENTAPPROVEDCONTACTNAME)
          .StatementApprovedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.STATEMENTAPPROVEDTEXT)
          .StatementCancelledTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.STATEMENTCANCELLEDTEXT)
          .StatementConfirmedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientInvoice.Fields.STATEMENTCONFIRMEDTEXT)
        End If

        ' Re-enabled only after all values are in place, so no event sees a half-filled screen.
        WFSV.IsSuppressEvents = False

        ' Cleared last, so the values just loaded count as the unchanged state.
        IsDirty = False

        Finally
          WFSV.IsSuppressEvents = False
        End Try

      End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region "Grid Refresh Methods"

    ''' <summary>
    ''' Loads the summary line grid for the current invoice and merges in rows that failed on the
    ''' last save. With no ID the grid is given permission type 3 and left unloaded. A
    ''' ScreenDataException or any other exception sets the screen to abort and close instead of
    ''' propagating.
    ''' </summary>
    Public Sub Refresh_ClientInvoiceSummaryLineGrid()
      With _cfg.Fields
        Try
          'If the Id for the Form has been passed in then we will look for
          'a related record on the database and get the grid to be populated with the data held in the record.
          'If the Id is not present then no attempt will be made to populate the grid space wll be loaded in the
          'grid instead.
          If .ClientInvoiceID IsNot Nothing Then
            'Initialise Grid Data
            ClientInvoiceSummaryLineGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine.Get(
              .ClientInvoiceID
            )
            'Check that the CacheItem has returned successfully. If not then Throw an exception.
            If Not ClientInvoiceSummaryLineGrid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(ClientInvoiceSummaryLineGrid_DATA.CacheItem)
            'Make sure the grid is visible as we are about to load it with data
            .ClientInvoiceSummaryLineGrid.ControlPermissions.RuntimePermissionType = 1
            'Get the Grid Data Table
            Dim dt As DataTable = ClientInvoiceSummaryLineGrid_DATA.CacheItem.Data
            'Add the required colums to the data table to display the error column in the grid.
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceSummaryLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            ' The five helper columns give every fetched row the defaults valid, not deleted,
            ' unchanged and no error. Adding a column whose name already exists throws, so the
            ' fetched table must not already contain these names.
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceSummaryLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceSummaryLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceSummaryLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceSummaryLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            'Check to see if there are errors returning from the SaveGrids routine that we need to add to the Grid also.
            If .ClientInvoiceSummaryLineGrid.ErrorData IsNot Nothing Then
              ' ErrorData was cloned from this grid's own data when the save failed, so its rows
              ' have the same columns as dt.
              Dim missingRowsErrorList As New List(Of String) 'This will hold the list of any rows that occur in the source table that no longer exist on the target table

              ' Each failed row either replaces its fetched counterpart, is reported because that
              ' counterpart is gone, or, with no ID, is re-inserted as a new row.
              For Each faultyRow As DataRow In .ClientInvoiceSummaryLineGrid.ErrorData.Rows
                Dim cpid As Integer? = faultyRow.Field(Of Integer?)(Fields.ClientInvoiceSummaryLineGrid_Columns.ClientInvoiceID.ColumnName)
                ' A row with no ID was never stored, so there is nothing in dt to match it
                ' against.
                If cpid IsNot Nothing Then
                  'Attempt to add the Error Row back into the Grid Data Table at the same row position the User was viewing when they clicked to save the grid.
                  Dim identifiedRows As IEnumerable(Of DataRow) = dt _
                    .Rows _
                    .Cast(Of Object) _
                    .Select(Function(row) CType(row, DataRow)) _
                    .Where(Function(row) row.Field(Of Integer?)(Fields.ClientInvoiceSummaryLineGrid_Columns.ClientInvoiceID.ColumnName) = cpid).Select(Function(row) row)

                  If identifiedRows.Any Then
                    ' Only the first matching row is replaced, and the whole ItemArray is copied.
                    ' The error flag, error text and user edits all come back with it.
                    dt.Rows(dt.Rows.IndexOf(identifiedRows(0))).ItemArray = faultyRow.ItemArray
                  Else
                    Dim errorMessage As String = faultyRow.Field(Of String)(Fields.ClientInvoiceSummaryLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    ' Lists the ID column name and value, then the error text from its first '*'
                    ' onward. Example: ID 42 with text "Save failed *locked" becomes
                    ' "ClientInvoiceID: 42", a new line, then "*locked".
                    missingRowsErrorList.Add(
                      $"{Fields.ClientInvoiceSummaryLineGrid_Columns.ClientInvoiceID.ColumnName}: {cpid}{vbNewLine}{errorMessage.Substring(errorMessage.IndexOf("*"c)) & vbNewLine}"
                    )

                  End If

                Else
                  'Row represents an inserted row that failed to save, so add it back to the grid in the top row again
                  Dim row As DataRow = dt.NewRow()
                  row.ItemArray = faultyRow.ItemArray
                  ' Inserted at position 0 each time, so several unsaved new rows come back in
                  ' reverse order. Rows A then B end up as B, A.
                  dt.Rows.InsertAt(row, 0)

                End If
              Next

              If missingRowsErrorList.Count > 0 Then
                MessageBoxHelper.ShowOK(
                  $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRowsErrorList.ToArray)}",
                  False
                )
              End If

              ' The error button column is shown (2) only if at least one error row was placed in
              ' the grid. Example: 3 error rows with 1 missing gives 3 > 1, so it is shown. 2
              ' error rows with 2 missing gives 2 = 2, so it is hidden (3).
              If .ClientInvoiceSummaryLineGrid.ErrorData.Rows.Count > missingRowsErrorList.Count Then
                Fields.ClientInvoiceSummaryLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 2
              Else
                Fields.ClientInvoiceSummaryLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              End If

              'Ensure the Grids 'IsDirty' property is now set to reflect the current state of the grid data
              .ClientInvoiceSummaryLineGrid.IsDirty = True

            Else
              ' With no pending errors the error column is hidden and the fresh data counts as
              ' unchanged.
              Fields.ClientInvoiceSummaryLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              .ClientInvoiceSummaryLineGrid.IsDirty = False

            End If
            'Clear the Error Data
            .ClientInvoiceSummaryLineGrid.ErrorData = Nothing
            'Finally Load the Grid with the Data Table
            .ClientInvoiceSummaryLineGrid.RefreshGrid(dt)
            'Make the grid visible
            .ClientInvoiceSummaryLineGrid.ControlPermissions.DesignPermissionType = 1

          Else
            ' Without an invoice ID there is nothing to load, so the grid only gets permission
            ' type 3.
            .ClientInvoiceSummaryLineGrid.ControlPermissions.DesignPermissionType = 3

          End If

          ' Runs on both branches so the permission value set above takes effect.
          .ClientInvoiceSummaryLineGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
          ' A ScreenDataException passes its parameter text and user message through. Any other
          ' exception passes only itself.
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)

        Finally
          ' Fires whenever the abort flag is set, including when it was already set before this
          ' method ran.
          If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)

          End If

        End Try
      End With
    End Sub

    ''' <summary>
    ''' Same steps as Refresh_ClientInvoiceSummaryLineGrid, using the query list fetched with a
    ''' second argument of Nothing. Error rows are matched on ClientInvoiceQueryID.
    ''' </summary>
    Public Sub Refresh_ClientInvoiceQueryGrid()
      With _cfg.Fields
        Try
          'If the Id for the Form has been passed in then we will look for
          'a related record on the database and get the grid to be populated with the data held in the record.
          'If the Id is not present then no attempt will be made to populate the grid space wll be loaded in the
          'grid instead.
          If .ClientInvoiceID IsNot Nothing Then
            'Initialise Grid Data
            ClientInvoiceQueryGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.Get(
              .ClientInvoiceID,
              Nothing
            )
            'Check that the CacheItem has returned successfully. If not then Throw an exception.
            If Not ClientInvoiceQueryGrid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(ClientInvoiceQueryGrid_DATA.CacheItem)
            'Make sure the grid is visible as we are about to load it with data
            .ClientInvoiceQueryGrid.ControlPermissions.RuntimePermissionType = 1
            'Get the Grid Data Table
            Dim dt As DataTable = ClientInvoiceQueryGrid_DATA.CacheItem.Data
            'Add the required colums to the data table to display the error column in the grid.
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            'Check to see if there are errors returning from the SaveGrids routine that we need to add to the Grid also.
            If .ClientInvoiceQueryGrid.ErrorData IsNot Nothing Then
              Dim missingRowsErrorList As New List(Of String) 'This will hold the list of any rows that occur in the source table that no longer exist on the target table

              For Each faultyRow As DataRow In .ClientInvoiceQueryGrid.ErrorData.Rows
                ' A null query ID marks a new row that failed to save.
                Dim cpid As Integer? = faultyRow.Field(Of Integer?)(Fields.ClientInvoiceQueryGrid_Columns.ClientInvoiceQueryID.ColumnName)
                If cpid IsNot Nothing Then
                  'Attempt to add the Error Row back into the Grid Data Table at the same row position the User was viewing when they clicked to save the grid.
                  Dim identifiedRows As IEnumerable(Of DataRow) = dt _
                    .Rows _
                    .Cast(Of Object) _
                    .Select(Function(row) CType(row, DataRow)) _
                    .Where(Function(row) row.Field(Of Integer?)(Fields.ClientInvoiceQueryGrid_Columns.ClientInvoiceQueryID.ColumnName) = cpid).Select(Function(row) row)

                  If identifiedRows.Any Then
                    ' Overwrites the whole fetched row with the failed copy, so its unsaved values
                    ' and error text are shown again.
                    dt.Rows(dt.Rows.IndexOf(identifiedRows(0))).ItemArray = faultyRow.ItemArray
                  Else
                    Dim errorMessage As String = faultyRow.Field(Of String)(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    missingRowsErrorList.Add(
                      $"{Fields.ClientInvoiceQueryGrid_Columns.ClientInvoiceQueryID.ColumnName}: {cpid}{vbNewLine}{errorMessage.Substring(errorMessage.IndexOf("*"c)) & vbNewLine}"
                    )

                  End If

                Else
                  'Row represents an inserted row that failed to save, so add it back to the grid in the top row again
                  Dim row As DataRow = dt.NewRow()
                  row.ItemArray = faultyRow.ItemArray
                  dt.Rows.InsertAt(row, 0)

                End If
              Next

              If missingRowsErrorList.Count > 0 Then
                MessageBoxHelper.ShowOK(
                  $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRowsErrorList.ToArray)}",
                  False
                )
              End If

              ' Shown (2) only when some error rows landed in the grid rather than only in the
              ' message.
              If .ClientInvoiceQueryGrid.ErrorData.Rows.Count > missingRowsErrorList.Count Then
                Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 2
              Else
                Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              End If

              'Ensure the Grids 'IsDirty' property is now set to reflect the current state of the grid data
              .ClientInvoiceQueryGrid.IsDirty = True

            Else
              Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              .ClientInvoiceQueryGrid.IsDirty = False

            End If
            'Clear the Error Data
            .ClientInvoiceQueryGrid.ErrorData = Nothing
            'Finally Load the Grid with the Data Table
            .ClientInvoiceQueryGrid.RefreshGrid(dt)
            'Make the grid visible
            .ClientInvoiceQueryGrid.ControlPermissions.DesignPermissionType = 1

          Else
            .ClientInvoiceQueryGrid.ControlPermissions.DesignPermissionType = 3

          End If

          .ClientInvoiceQueryGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)

        Finally
          If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)

          End If

        End Try
      End With
    End Sub

    ''' <summary>
    ''' Same steps as Refresh_ClientInvoiceSummaryLineGrid for the debit lines. Error rows are
    ''' matched on ClientInvoiceDebitLineID.
    ''' </summary>
    Public Sub Refresh_ClientInvoiceDebitLineGrid()
      With _cfg.Fields
        Try
          'If the Id for the Form has been passed in then we will look for
          'a related record on the database and get the grid to be populated with the data held in the record.
          'If the Id is not present then no attempt will be made to populate the grid space wll be loaded in the
          'grid instead.
          If .ClientInvoiceID IsNot Nothing Then
            'Initialise Grid Data
            ClientInvoiceDebitLineGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.Get(
              .ClientInvoiceID
            )
            'Check that the CacheItem has returned successfully. If not then Throw an exception.
            If Not ClientInvoiceDebitLineGrid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(ClientInvoiceDebitLineGrid_DATA.CacheItem)
            'Make sure the grid is visible as we are about to load it with data
            .ClientInvoiceDebitLineGrid.ControlPermissions.RuntimePermissionType = 1
            'Get the Grid Data Table
            Dim dt As DataTable = ClientInvoiceDebitLineGrid_DATA.CacheItem.Data
            'Add the required colums to the data table to display the error column in the grid.
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            'Check to see if there are errors returning from the SaveGrids routine that we need to add to the Grid also.
            If .ClientInvoiceDebitLineGrid.ErrorData IsNot Nothing Then
              Dim missingRowsErrorList As New List(Of String) 'This will hold the list of any rows that occur in the source table that no longer exist on the target table

              For Each faultyRow As DataRow In .ClientInvoiceDebitLineGrid.ErrorData.Rows
                Dim cpid As Integer? = faultyRow.Field(Of Integer?)(Fields.ClientInvoiceDebitLineGrid_Columns.ClientInvoiceDebitLineID.ColumnName)
                If cpid IsNot Nothing Then
                  'Attempt to add the Error Row back into the Grid Data Table at the same row position the User was viewing when they clicked to save the grid.
                  Dim identifiedRows As IEnumerable(Of DataRow) = dt _
                    .Rows _
                    .Cast(Of Object) _
                    .Select(Function(row) CType(row, DataRow)) _
                    .Where(Function(row) row.Field(Of Integer?)(Fields.ClientInvoiceDebitLineGrid_Columns.ClientInvoiceDebitLineID.ColumnName) = cpid).Select(Function(row) row)

                  If identifiedRows.Any Then
                    ' Only the first row with the same debit line ID is replaced.
                    dt.Rows(dt.Rows.IndexOf(identifiedRows(0))).ItemArray = faultyRow.ItemArray
                  Else
                    Dim errorMessage As String = faultyRow.Field(Of String)(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    missingRowsErrorList.Add(
                      $"{Fields.ClientInvoiceDebitLineGrid_Columns.ClientInvoiceDebitLineID.ColumnName}: {cpid}{vbNewLine}{errorMessage.Substring(errorMessage.IndexOf("*"c)) & vbNewLine}"
                    )

                  End If

                Else
                  'Row represents an inserted row that failed to save, so add it back to the grid in the top row again
                  Dim row As DataRow = dt.NewRow()
                  row.ItemArray = faultyRow.ItemArray
                  dt.Rows.InsertAt(row, 0)

                End If
              Next

              If missingRowsErrorList.Count > 0 Then
                MessageBoxHelper.ShowOK(
                  $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRowsErrorList.ToArray)}",
                  False
                )
              End If

              ' Error rows minus missing rows must be above zero for the error column to be shown.
              If .ClientInvoiceDebitLineGrid.ErrorData.Rows.Count > missingRowsErrorList.Count Then
                Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 2
              Else
                Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              End If

              'Ensure the Grids 'IsDirty' property is now set to reflect the current state of the grid data
              .ClientInvoiceDebitLineGrid.IsDirty = True

            Else
              Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              .ClientInvoiceDebitLineGrid.IsDirty = False

            End If
            'Clear the Error Data
            .ClientInvoiceDebitLineGrid.ErrorData = Nothing
            'Finally Load the Grid with the Data Table
            .ClientInvoiceDebitLineGrid.RefreshGrid(dt)
            'Make the grid visible
            .ClientInvoiceDebitLineGrid.ControlPermissions.DesignPermissionType = 1

          Else
            .ClientInvoiceDebitLineGrid.ControlPermissions.DesignPermissionType = 3

          End If

          .ClientInvoiceDebitLineGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)

        Finally
          If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)

          End If

        End Try
      End With
    End Sub

    ''' <summary>
    ''' Same steps as Refresh_ClientInvoiceSummaryLineGrid for the credit lines. Error rows are
    ''' matched on ClientInvoiceCreditLineID.
    ''' </summary>
    Public Sub Refresh_ClientInvoiceCreditLineGrid()
      With _cfg.Fields
        Try
          'If the Id for the Form has been passed in then we will look for
          'a related record on the database and get the grid to be populated with the data held in the record.
          'If the Id is not present then no attempt will be made to populate the grid space wll be loaded in the
          'grid instead.
          If .ClientInvoiceID IsNot Nothing Then
            'Initialise Grid Data
            ClientInvoiceCreditLineGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine_List.Get(
              .ClientInvoiceID
            )
            'Check that the CacheItem has returned successfully. If not then Throw an exception.
            If Not ClientInvoiceCreditLineGrid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(ClientInvoiceCreditLineGrid_DATA.CacheItem)
            'Make sure the grid is visible as we are about to load it with data
            .ClientInvoiceCreditLineGrid.ControlPermissions.RuntimePermissionType = 1
            'Get the Grid Data Table
            Dim dt As DataTable = ClientInvoiceCreditLineGrid_DATA.CacheItem.Data
            'Add the required colums to the data table to display the error column in the grid.
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            'Check to see if there are errors returning from the SaveGrids routine that we need to add to the Grid also.
            If .ClientInvoiceCreditLineGrid.ErrorData IsNot Nothing Then
              Dim missingRowsErrorList As New List(Of String) 'This will hold the list of any rows that occur in the source table that no longer exist on the target table

              For Each faultyRow As DataRow In .ClientInvoiceCreditLineGrid.ErrorData.Rows
                Dim cpid As Integer? = faultyRow.Field(Of Integer?)(Fields.ClientInvoiceCreditLineGrid_Columns.ClientInvoiceCreditLineID.ColumnName)
                If cpid IsNot Nothing Then
                  'Attempt to add the Error Row back into the Grid Data Table at the same row position the User was viewing when they clicked to save the grid.
                  Dim identifiedRows As IEnumerable(Of DataRow) = dt _
                    .Rows _
                    .Cast(Of Object) _
                    .Select(Function(row) CType(row, DataRow)) _
                    .Where(Function(row) row.Field(Of Integer?)(Fields.ClientInvoiceCreditLineGrid_Columns.ClientInvoiceCreditLineID.ColumnName) = cpid).Select(Function(row) row)

                  If identifiedRows.Any Then
                    ' Only the first row with the same credit line ID is replaced.
                    dt.Rows(dt.Rows.IndexOf(identifiedRows(0))).ItemArray = faultyRow.ItemArray
                  Else
                    Dim errorMessage As String = faultyRow.Field(Of String)(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    missingRowsErrorList.Add(
                      $"{Fields.ClientInvoiceCreditLineGrid_Columns.ClientInvoiceCreditLineID.ColumnName}: {cpid}{vbNewLine}{errorMessage.Substring(errorMessage.IndexOf("*"c)) & vbNewLine}"
                    )

                  End If

                Else
                  'Row represents an inserted row that failed to save, so add it back to the grid in the top row again
                  Dim row As DataRow = dt.NewRow()
                  row.ItemArray = faultyRow.ItemArray
                  dt.Rows.InsertAt(row, 0)

                End If
              Next

              If missingRowsErrorList.Count > 0 Then
                MessageBoxHelper.ShowOK(
                  $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRowsErrorList.ToArray)}",
                  False
                )
              End If

              ' Error rows minus missing rows must be above zero for the error column to be shown.
              If .ClientInvoiceCreditLineGrid.ErrorData.Rows.Count > missingRowsErrorList.Count Then
                Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 2
              Else
                Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              End If

              'Ensure the Grids 'IsDirty' property is now set to reflect the current state of the grid data
              .ClientInvoiceCreditLineGrid.IsDirty = True

            Else
              Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              .ClientInvoiceCreditLineGrid.IsDirty = False

            End If
            'Clear the Error Data
            .ClientInvoiceCreditLineGrid.ErrorData = Nothing
            'Finally Load the Grid with the Data Table
            .ClientInvoiceCreditLineGrid.RefreshGrid(dt)
            'Make the grid visible
            .ClientInvoiceCreditLineGrid.ControlPermissions.DesignPermissionType = 1

          Else
            .ClientInvoiceCreditLineGrid.ControlPermissions.DesignPermissionType = 3

          End If

          .ClientInvoiceCreditLineGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)

        Finally
          If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)

          End If

        End Try
      End With
    End Sub

    ''' <summary>
    ''' Same steps as Refresh_ClientInvoiceSummaryLineGrid for the file rows. Error rows are matched
    ''' on ClientInvoiceFileID. Failed deletes and failed saves from ClientInvoiceFileGrid_Save both
    ''' come back through here.
    ''' </summary>
    Public Sub Refresh_ClientInvoiceFileGrid()
      With _cfg.Fields
        Try
          'If the Id for the Form has been passed in then we will look for
          'a related record on the database and get the grid to be populated with the data held in the record.
          'If the Id is not present then no attempt will be made to populate the grid space wll be loaded in the
          'grid instead.
          If .ClientInvoiceID IsNot Nothing Then
            'Initialise Grid Data
            ClientInvoiceFileGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile.Get(
              .ClientInvoiceID
            )
            'Check that the CacheItem has returned successfully. If not then Throw an exception.
            If Not ClientInvoiceFileGrid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(ClientInvoiceFileGrid_DATA.CacheItem)
            'Make sure the grid is visible as we are about to load it with data
            .ClientInvoiceFileGrid.ControlPermissions.RuntimePermissionType = 1
            'Get the Grid Data Table
            Dim dt As DataTable = ClientInvoiceFileGrid_DATA.CacheItem.Data
            'Add the required colums to the data table to display the error column in the grid.
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceFileGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            'Check to see if there are errors returning from the SaveGrids routine that we need to add to the Grid also.
            If .ClientInvoiceFileGrid.ErrorData IsNot Nothing Then
              Dim missingRowsErrorList As New List(Of String) 'This will hold the list of any rows that occur in the source table that no longer exist on the target table

              For Each faultyRow As DataRow In .ClientInvoiceFileGrid.ErrorData.Rows
                ' A null file row ID marks a row that was new when its save failed.
                Dim cpid As Integer? = faultyRow.Field(Of Integer?)(Fields.ClientInvoiceFileGrid_Columns.ClientInvoiceFileID.ColumnName)
                If cpid IsNot Nothing Then
                  'Attempt to add the Error Row back into the Grid Data Table at the same row position the User was viewing when they clicked to save the grid.
                  Dim identifiedRows As IEnumerable(Of DataRow) = dt _
                    .Rows _
                    .Cast(Of Object) _
                    .Select(Function(row) CType(row, DataRow)) _
                    .Where(Function(row) row.Field(Of Integer?)(Fields.ClientInvoiceFileGrid_Columns.ClientInvoiceFileID.ColumnName) = cpid).Select(Function(row) row)

                  If identifiedRows.Any Then
                    ' Only the first row with the same file row ID is replaced.
                    dt.Rows(dt.Rows.IndexOf(identifiedRows(0))).ItemArray = faultyRow.ItemArray
                  Else
                    Dim errorMessage As String = faultyRow.Field(Of String)(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    missingRowsErrorList.Add(
                      $"{Fields.ClientInvoiceFileGrid_Columns.ClientInvoiceFileID.ColumnName}: {cpid}{vbNewLine}{errorMessage.Substring(errorMessage.IndexOf("*"c)) & vbNewLine}"
                    )

                  End If

                Else
                  'Row represents an inserted row that failed to save, so add it back to the grid in the top row again
                  Dim row As DataRow = dt.NewRow()
                  row.ItemArray = faultyRow.ItemArray
                  ' Unsaved new file rows go back to the top, in reverse order of failure.
                  dt.Rows.InsertAt(row, 0)

                End If
              Next

              If missingRowsErrorList.Count > 0 Then
                MessageBoxHelper.ShowOK(
                  $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRowsErrorList.ToArray)}",
                  False
                )
              End If

              ' Error rows minus missing rows must be above zero for the error column to be shown.
              If .ClientInvoiceFileGrid.ErrorData.Rows.Count > missingRowsErrorList.Count Then
                Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 2
              Else
                Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              End If

              'Ensure the Grids 'IsDirty' property is now set to reflect the current state of the grid data
              .ClientInvoiceFileGrid.IsDirty = True

            Else
              Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              .ClientInvoiceFileGrid.IsDirty = False

            End If
            'Clear the Error Data
            .ClientInvoiceFileGrid.ErrorData = Nothing
            'Finally Load the Grid with the Data Table
            .ClientInvoiceFileGrid.RefreshGrid(dt)
            'Make the grid visible
            .ClientInvoiceFileGrid.ControlPermissions.DesignPermissionType = 1

          Else
            .ClientInvoiceFileGrid.ControlPermissions.DesignPermissionType = 3

          End If

          .ClientInvoiceFileGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)

        Finally
          If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)

          End If

        End Try
      End With
    End Sub

    ''' <summary>
    ''' Same steps as Refresh_ClientInvoiceSummaryLineGrid for the e-mails. Error rows are matched
    ''' on ClientInvoiceEmailID.
    ''' </summary>
    Public Sub Refresh_ClientInvoiceEmailGrid()
      With _cfg.Fields
        Try
          'If the Id for the Form has been passed in then we will look for
          'a related record on the database and get the grid to be populated with the data held in the record.
          'If the Id is not present then no attempt will be made to populate the grid space wll be loaded in the
          'grid instead.
          If .ClientInvoiceID IsNot Nothing Then
            'Initialise Grid Data
            ClientInvoiceEmailGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceEmail.Get(
              .ClientInvoiceID
            )
            'Check that the CacheItem has returned successfully. If not then Throw an exception.
            If Not ClientInvoiceEmailGrid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(ClientInvoiceEmailGrid_DATA.CacheItem)
            'Make sure the grid is visible as we are about to load it with data
            .ClientInvoiceEmailGrid.ControlPermissions.RuntimePermissionType = 1
            'Get the Grid Data Table
            Dim dt As DataTable = ClientInvoiceEmailGrid_DATA.CacheItem.Data
            'Add the required colums to the data table to display the error column in the grid.
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceEmailGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceEmailGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceEmailGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceEmailGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceEmailGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            'Check to see if there are errors returning from the SaveGrids routine that we need to add to the Grid also.
            If .ClientInvoiceEmailGrid.ErrorData IsNot Nothing Then
              Dim missingRowsErrorList As New List(Of String) 'This will hold the list of any rows that occur in the source table that no longer exist on the target table

              For Each faultyRow As DataRow In .ClientInvoiceEmailGrid.ErrorData.Rows
                Dim cpid As Integer? = faultyRow.Field(Of Integer?)(Fields.ClientInvoiceEmailGrid_Columns.ClientInvoiceEmailID.ColumnName)
                If cpid IsNot Nothing Then
                  'Attempt to add the Error Row back into the Grid Data Table at the same row position the User was viewing when they clicked to save the grid.
                  Dim identifiedRows As IEnumerable(Of DataRow) = dt _
                    .Rows _
                    .Cast(Of Object) _
                    .Select(Function(row) CType(row, DataRow)) _
                    .Where(Function(row) row.Field(Of Integer?)(Fields.ClientInvoiceEmailGrid_Columns.ClientInvoiceEmailID.ColumnName) = cpid).Select(Function(row) row)

                  If identifiedRows.Any Then
                    ' Only the first row with the same e-mail ID is replaced.
                    dt.Rows(dt.Rows.IndexOf(identifiedRows(0))).ItemArray = faultyRow.ItemArray
                  Else
                    Dim errorMessage As String = faultyRow.Field(Of String)(Fields.ClientInvoiceEmailGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    missingRowsErrorList.Add(
                      $"{Fields.ClientInvoiceEmailGrid_Columns.ClientInvoiceEmailID.ColumnName}: {cpid}{vbNewLine}{errorMessage.Substring(errorMessage.IndexOf("*"c)) & vbNewLine}"
                    )

                  End If

                Else
                  'Row represents an inserted row that failed to save, so add it back to the grid in the top row again
                  Dim row As DataRow = dt.NewRow()
                  row.ItemArray = faultyRow.ItemArray
                  dt.Rows.InsertAt(row, 0)

                End If
              Next

              If missingRowsErrorList.Count > 0 Then
                MessageBoxHelper.ShowOK(
                  $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRowsErrorList.ToArray)}",
                  False
                )
              End If

              ' Error rows minus missing rows must be above zero for the error column to be shown.
              If .ClientInvoiceEmailGrid.ErrorData.Rows.Count > missingRowsErrorList.Count Then
                Fields.ClientInvoiceEmailGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 2
              Else
                Fields.ClientInvoiceEmailGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              End If

              'Ensure the Grids 'IsDirty' property is now set to reflect the current state of the grid data
              .ClientInvoiceEmailGrid.IsDirty = True

            Else
              Fields.ClientInvoiceEmailGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              .ClientInvoiceEmailGrid.IsDirty = False

            End If
            'Clear the Error Data
            .ClientInvoiceEmailGrid.ErrorData = Nothing
            'Finally Load the Grid with the Data Table
            .ClientInvoiceEmailGrid.RefreshGrid(dt)
            'Make the grid visible
            .ClientInvoiceEmailGrid.ControlPermissions.DesignPermissionType = 1

          Else
            .ClientInvoiceEmailGrid.ControlPermissions.DesignPermissionType = 3

          End If

          .ClientInvoiceEmailGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)

        Finally
          If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)

          End If

        End Try
      End With
    End Sub

    ''' <summary>
    ''' Same steps as Refresh_ClientInvoiceSummaryLineGrid for the nominal breakdown. Error rows are
    ''' matched on ClientInvoiceNominalBreakdownID.
    ''' </summary>
    Public Sub Refresh_ClientInvoiceNominalBreakdownGrid()
      With _cfg.Fields
        Try
          'If the Id for the Form has been passed in then we will look for
          'a related record on the database and get the grid to be populated with the data held in the record.
          'If the Id is not present then no attempt will be made to populate the grid space wll be loaded in the
          'grid instead.
          If .ClientInvoiceID IsNot Nothing Then
            'Initialise Grid Data
            ClientInvoiceNominalBreakdownGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceNominalBreakdown.Get(
              .ClientInvoiceID
            )
            'Check that the CacheItem has returned successfully. If not then Throw an exception.
            If Not ClientInvoiceNominalBreakdownGrid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(ClientInvoiceNominalBreakdownGrid_DATA.CacheItem)
            'Make sure the grid is visible as we are about to load it with data
            .ClientInvoiceNominalBreakdownGrid.ControlPermissions.RuntimePermissionType = 1
            'Get the Grid Data Table
            Dim dt As DataTable = ClientInvoiceNominalBreakdownGrid_DATA.CacheItem.Data
            'Add the required colums to the data table to display the error column in the grid.
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceNominalBreakdownGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceNominalBreakdownGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceNominalBreakdownGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceNominalBreakdownGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceNominalBreakdownGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            'Check to see if there are errors returning from the SaveGrids routine that we need to add to the Grid also.
            If .ClientInvoiceNominalBreakdownGrid.ErrorData IsNot Nothing Then
              Dim missingRowsErrorList As New List(Of String) 'This will hold the list of any rows that occur in the source table that no longer exist on the target table

              For Each faultyRow As DataRow In .ClientInvoiceNominalBreakdownGrid.ErrorData.Rows
                Dim cpid As Integer? = faultyRow.Field(Of Integer?)(Fields.ClientInvoiceNominalBreakdownGrid_Columns.ClientInvoiceNominalBreakdownID.ColumnName)
                If cpid IsNot Nothing Then
                  'Attempt to add the Error Row back into the Grid Data Table at the same row position the User was viewing when they clicked to save the grid.
                  Dim identifiedRows As IEnumerable(Of DataRow) = dt _
                    .Rows _
                    .Cast(Of Object) _
                    .Select(Function(row) CType(row, DataRow)) _
                    .Where(Function(row) row.Field(Of Integer?)(Fields.ClientInvoiceNominalBreakdownGrid_Columns.ClientInvoiceNominalBreakdownID.ColumnName) = cpid).Select(Function(row) row)

                  If identifiedRows.Any Then
                    ' Only the first row with the same breakdown ID is replaced.
                    dt.Rows(dt.Rows.IndexOf(identifiedRows(0))).ItemArray = faultyRow.ItemArray
                  Else
                    Dim errorMessage As String = faultyRow.Field(Of String)(Fields.ClientInvoiceNominalBreakdownGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    missingRowsErrorList.Add(
                      $"{Fields.ClientInvoiceNominalBreakdownGrid_Columns.ClientInvoiceNominalBreakdownID.ColumnName}: {cpid}{vbNewLine}{errorMessage.Substring(errorMessage.IndexOf("*"c)) & vbNewLine}"
                    )

                  End If

                Else
                  'Row represents an inserted row that failed to save, so add it back to the grid in the top row again
                  Dim row As DataRow = dt.NewRow()
                  row.ItemArray = faultyRow.ItemArray
                  dt.Rows.InsertAt(row, 0)

                End If
              Next

              If missingRowsErrorList.Count > 0 Then
                MessageBoxHelper.ShowOK(
                  $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRowsErrorList.ToArray)}",
                  False
                )
              End If

              ' Error rows minus missing rows must be above zero for the error column to be shown.
              If .ClientInvoiceNominalBreakdownGrid.ErrorData.Rows.Count > missingRowsErrorList.Count Then
                Fields.ClientInvoiceNominalBreakdownGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 2
              Else
                Fields.ClientInvoiceNominalBreakdownGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              End If

              'Ensure the Grids 'IsDirty' property is now set to reflect the current state of the grid data
              .ClientInvoiceNominalBreakdownGrid.IsDirty = True

            Else
              Fields.ClientInvoiceNominalBreakdownGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              .ClientInvoiceNominalBreakdownGrid.IsDirty = False

            End If
            'Clear the Error Data
            .ClientInvoiceNominalBreakdownGrid.ErrorData = Nothing
            'Finally Load the Grid with the Data Table
            .ClientInvoiceNominalBreakdownGrid.RefreshGrid(dt)
            'Make the grid visible
            .ClientInvoiceNominalBreakdownGrid.ControlPermissions.DesignPermissionType = 1

          Else
            .ClientInvoiceNominalBreakdownGrid.ControlPermissions.DesignPermissionType = 3

          End If

          .ClientInvoiceNominalBreakdownGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)

        Finally
          If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)

          End If

        End Try
      End With
    End Sub

    ''' <summary>
    ''' Same steps as Refresh_ClientInvoiceSummaryLineGrid for the journals. Error rows are matched
    ''' on ClientInvoiceJournalID.
    ''' </summary>
    Public Sub Refresh_ClientInvoiceJournalGrid()
      With _cfg.Fields
        Try
          'If the Id for the Form has been passed in then we will look for
          'a related record on the database and get the grid to be populated with the data held in the record.
          'If the Id is not present then no attempt will be made to populate the grid space wll be loaded in the
          'grid instead.
          If .ClientInvoiceID IsNot Nothing Then
            'Initialise Grid Data
            ClientInvoiceJournalGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceJournal.Get(
              .ClientInvoiceID
            )
            'Check that the CacheItem has returned successfully. If not then Throw an exception.
            If Not ClientInvoiceJournalGrid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(ClientInvoiceJournalGrid_DATA.CacheItem)
            'Make sure the grid is visible as we are about to load it with data
            .ClientInvoiceJournalGrid.ControlPermissions.RuntimePermissionType = 1
            'Get the Grid Data Table
            Dim dt As DataTable = ClientInvoiceJournalGrid_DATA.CacheItem.Data
            'Add the required colums to the data table to display the error column in the grid.
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceJournalGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceJournalGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceJournalGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceJournalGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.ClientInvoiceJournalGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            'Check to see if there are errors returning from the SaveGrids routine that we need to add to the Grid also.
            If .ClientInvoiceJournalGrid.ErrorData IsNot Nothing Then
              Dim missingRowsErrorList As New List(Of String) 'This will hold the list of any rows that occur in the source table that no longer exist on the target table

              For Each faultyRow As DataRow In .ClientInvoiceJournalGrid.ErrorData.Rows
                Dim cpid As Integer? = faultyRow.Field(Of Integer?)(Fields.ClientInvoiceJournalGrid_Columns.ClientInvoiceJournalID.ColumnName)
                If cpid IsNot Nothing Then
                  'Attempt to add the Error Row back into the Grid Data Table at the same row position the User was viewing when they clicked to save the grid.
                  Dim identifiedRows As IEnumerable(Of DataRow) = dt _
                    .Rows _
                    .Cast(Of Object) _
                    .Select(Function(row) CType(row, DataRow)) _
                    .Where(Function(row) row.Field(Of Integer?)(Fields.ClientInvoiceJournalGrid_Columns.ClientInvoiceJournalID.ColumnName) = cpid).Select(Function(row) row)

                  If identifiedRows.Any Then
                    ' Only the first row with the same journal ID is replaced.
                    dt.Rows(dt.Rows.IndexOf(identifiedRows(0))).ItemArray = faultyRow.ItemArray
                  Else
                    Dim errorMessage As String = faultyRow.Field(Of String)(Fields.ClientInvoiceJournalGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    missingRowsErrorList.Add(
                      $"{Fields.ClientInvoiceJournalGrid_Columns.ClientInvoiceJournalID.ColumnName}: {cpid}{vbNewLine}{errorMessage.Substring(errorMessage.IndexOf("*"c)) & vbNewLine}"
                    )

                  End If

                Else
                  'Row represents an inserted row that failed to save, so add it back to the grid in the top row again
                  Dim row As DataRow = dt.NewRow()
                  row.ItemArray = faultyRow.ItemArray
                  dt.Rows.InsertAt(row, 0)

                End If
              Next

              If missingRowsErrorList.Count > 0 Then
                MessageBoxHelper.ShowOK(
                  $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRowsErrorList.ToArray)}",
                  False
                )
              End If

              ' Error rows minus missing rows must be above zero for the error column to be shown.
              If .ClientInvoiceJournalGrid.ErrorData.Rows.Count > missingRowsErrorList.Count Then
                Fields.ClientInvoiceJournalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 2
              Else
                Fields.ClientInvoiceJournalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              End If

              'Ensure the Grids 'IsDirty' property is now set to reflect the current state of the grid data
              .ClientInvoiceJournalGrid.IsDirty = True

            Else
              Fields.ClientInvoiceJournalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = 3
              .ClientInvoiceJournalGrid.IsDirty = False

            End If
            'Clear the Error Data
            .ClientInvoiceJournalGrid.ErrorData = Nothing
            'Finally Load the Grid with the Data Table
            .ClientInvoiceJournalGrid.RefreshGrid(dt)
            'Make the grid visible
            .ClientInvoiceJournalGrid.ControlPermissions.DesignPermissionType = 1

          Else
            .ClientInvoiceJournalGrid.ControlPermissions.DesignPermissionType = 3

          End If

          .ClientInvoiceJournalGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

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

#Region "GetScreenSubTitle & GetScreenDetailsText"

    ''' <summary>
    ''' Returns the invoice reference shown in the text box. That is Nothing for a new invoice,
    ''' because the first load clears it.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

      With _cfg.Fields
        Return .InvoiceRefTextBox.Value
      End With

    End Function

#End Region

#Region "Save Main and Grids"

    ''' <summary>
    ''' Collects validation messages before the header save and shows them in one box. With nothing
    ''' added to the list it shows no message and returns True.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim _msgList As New List(Of String)

        If _msgList.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, _msgList))
        End If

        ' True only when no message was collected.
        Return _msgList.Count = 0

      End With
    End Function

    ''' <summary>
    ''' Saves the header fields the user can edit, together with the current ID and client. On
    ''' failure the user sees the message and the ID is left unchanged.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.Save(
          .ClientInvoiceID,
          .ClientPORefTextBox.Value,
          .SageInvoiceNoTextBox.Value,
          .IsAccrueToActivityDatesCheckBox.IsChecked,
          .ClientID,
          Nothing
        )
        If procResult.Success Then
          ' The returned value becomes the screen's ClientInvoiceID. Later grid refreshes and
          ' SaveFile then use the saved record's ID.
          .ClientInvoiceID = procResult.ReturnValue
          Me.IsDirty = False
        Else
          ' Only failures that are not validation errors are logged. The user message is shown
          ' either way.
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult)

          End If
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)

        End If

        ' Recorded on success and on failure alike, so it always reflects this save.
        _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
        Return procResult.Success

      End With

    End Function

    ''' <summary>
    ''' Sends only deletions for the query grid; other changes to its rows are not saved here. Each
    ''' failed delete is copied into ErrorData so the next refresh can show it again. A grid that is
    ''' not dirty is skipped and its last counts decide the result.
    ''' </summary>
    Public Function ClientInvoiceQueryGrid_Save() As Boolean
      With _cfg.Fields
        If .ClientInvoiceQueryGrid.IsDirty Then
          Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = Nothing
          ' Counts are reset before the loop, so IsSuccess reflects only this run. Example: 3
          ' deletes with 1 failure leave ErrorCount 1 and SuccessCount 2.
          .ClientInvoiceQueryGrid.ResetCounts()
          'Delete any Deleted Rows
          For Each deletedRow In .ClientInvoiceQueryGrid.Data.AsEnumerable _
          .Where(Function(row) row.Field(Of Boolean?)(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault).Select(Function(row) row)
            ' Rows whose deleted flag is null count as not deleted and are skipped.
            procResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.Delete(
              deletedRow.Field(Of Integer?)(Common.DAL.Silos.ClientInvoiceQuery_List.Fields.CLIENTINVOICEQUERYID),
              Nothing,
              Nothing
            )
            If Not procResult.Success Then
              If procResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(procResult)

              End If
              ' The error text and flag are set on the grid row before it is copied, so the copy
              ' carries them into ErrorData.
              deletedRow.SetField(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
              deletedRow.SetField(Fields.ClientInvoiceQueryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              If .ClientInvoiceQueryGrid.ErrorData Is Nothing Then
                ' Clone copies the columns but no rows. ErrorData is created on the first failure
                ' only, and later failures add to it.
                .ClientInvoiceQueryGrid.ErrorData = .ClientInvoiceQueryGrid.Data.Clone()
              End If
              .ClientInvoiceQueryGrid.ErrorData.ImportRow(deletedRow)
              .ClientInvoiceQueryGrid.ErrorCount += 1
            Else
              .ClientInvoiceQueryGrid.SuccessCount += 1

            End If
          Next

        End If

        Return .ClientInvoiceQueryGrid.IsSuccess

      End With
    End Function

    ''' <summary>
    ''' Same pattern as ClientInvoiceQueryGrid_Save: only rows flagged deleted are sent, here as
    ''' debit line deletes, and failures go into ErrorData.
    ''' </summary>
    Public Function ClientInvoiceDebitLineGrid_Save() As Boolean
      With _cfg.Fields
        If .ClientInvoiceDebitLineGrid.IsDirty Then
          Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = Nothing
          ' Counts are reset so IsSuccess reflects only this run's deletes.
          .ClientInvoiceDebitLineGrid.ResetCounts()
          'Delete any Deleted Rows
          For Each deletedRow In .ClientInvoiceDebitLineGrid.Data.AsEnumerable _
          .Where(Function(row) row.Field(Of Boolean?)(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault).Select(Function(row) row)
            procResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.Delete(
              deletedRow.Field(Of Integer?)(Common.DAL.Silos.ClientInvoiceDebitLine_List.Fields.CLIENTINVOICEDEBITLINEID),
              Nothing
            )
            If Not procResult.Success Then
              If procResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(procResult)

              End If
              deletedRow.SetField(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
              deletedRow.SetField(Fields.ClientInvoiceDebitLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              If .ClientInvoiceDebitLineGrid.ErrorData Is Nothing Then
                ' Created once with the grid's columns, so every failed row imported later fits
                ' the schema.
                .ClientInvoiceDebitLineGrid.ErrorData = .ClientInvoiceDebitLineGrid.Data.Clone()
              End If
              .ClientInvoiceDebitLineGrid.ErrorData.ImportRow(deletedRow)
              .ClientInvoiceDebitLineGrid.ErrorCount += 1
            Else
              .ClientInvoiceDebitLineGrid.SuccessCount += 1

            End If
          Next

        End If

        Return .ClientInvoiceDebitLineGrid.IsSuccess

      End With
    End Function

    ''' <summary>
    ''' Same pattern as ClientInvoiceQueryGrid_Save: only rows flagged deleted are sent, here as
    ''' credit line deletes, and failures go into ErrorData.
    ''' </summary>
    Public Function ClientInvoiceCreditLineGrid_Save() As Boolean
      With _cfg.Fields
        If .ClientInvoiceCreditLineGrid.IsDirty Then
          Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = Nothing
          ' Counts are reset so IsSuccess reflects only this run's deletes.
          .ClientInvoiceCreditLineGrid.ResetCounts()
          'Delete any Deleted Rows
          For Each deletedRow In .ClientInvoiceCreditLineGrid.Data.AsEnumerable _
          .Where(Function(row) row.Field(Of Boolean?)(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault).Select(Function(row) row)
            procResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine.Delete(
              deletedRow.Field(Of Integer?)(Common.DAL.Silos.ClientInvoiceCreditLine_List.Fields.CLIENTINVOICECREDITLINEID),
              Nothing
            )
            If Not procResult.Success Then
              If procResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(procResult)

              End If
              deletedRow.SetField(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
              deletedRow.SetField(Fields.ClientInvoiceCreditLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              If .ClientInvoiceCreditLineGrid.ErrorData Is Nothing Then
                ' Created once with the grid's columns, so every failed row imported later fits
                ' the schema.
                .ClientInvoiceCreditLineGrid.ErrorData = .ClientInvoiceCreditLineGrid.Data.Clone()
              End If
              .ClientInvoiceCreditLineGrid.ErrorData.ImportRow(deletedRow)
              .ClientInvoiceCreditLineGrid.ErrorCount += 1
            Else
              .ClientInvoiceCreditLineGrid.SuccessCount += 1

            End If
          Next

        End If

        Return .ClientInvoiceCreditLineGrid.IsSuccess

      End With
    End Function

    ''' <summary>
    ''' Deletes flagged file rows first, then saves changed rows that are not deleted. Failures from
    ''' both loops share one ErrorData table and one pair of counts.
    ''' </summary>
    Public Function ClientInvoiceFileGrid_Save() As Boolean
      With _cfg.Fields
        If .ClientInvoiceFileGrid.IsDirty Then
          Dim procResult As GALROREN.Common.DAL.Framework.ProcResult = Nothing
          ' Counts are reset once, so deletes and saves together decide IsSuccess. Example: 2
          ' deletes succeed and 1 save fails, giving SuccessCount 2 and ErrorCount 1.
          .ClientInvoiceFileGrid.ResetCounts()
          'Delete any Deleted Rows
          For Each deletedRow In .ClientInvoiceFileGrid.Data.AsEnumerable _
          .Where(Function(row) row.Field(Of Boolean?)(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault).Select(Function(row) row)
            procResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile.Delete(
              deletedRow.Field(Of Integer?)(Common.DAL.Silos.ClientInvoiceFile.Fields.CLIENTINVOICEFILEID),
              Nothing
            )
            If Not procResult.Success Then
              If procResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(procResult)

              End If
              deletedRow.SetField(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
              deletedRow.SetField(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              If .ClientInvoiceFileGrid.ErrorData Is Nothing Then
                ' Created on the first failure from either loop. Later failed deletes and failed
                ' saves add rows to the same table.
                .ClientInvoiceFileGrid.ErrorData = .ClientInvoiceFileGrid.Data.Clone()
              End If
              .ClientInvoiceFileGrid.ErrorData.ImportRow(deletedRow)
              .ClientInvoiceFileGrid.ErrorCount += 1
            Else
              .ClientInvoiceFileGrid.SuccessCount += 1

            End If
          Next

          'Save any New Rows and Existing changed Rows
          For Each changedRow In .ClientInvoiceFileGrid.Data.AsEnumerable _
          .Where(Function(row) row.Field(Of Boolean?)(Fields.ClientInvoiceFileGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ISDELETED.ColumnName)).Select(Function(row) row)
            ' A row flagged both deleted and changed is only deleted, because the filter above
            ' excludes deleted rows. Null visibility, invoice and statement flags are sent as
            ' False.
            procResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile.Save(
              changedRow.Field(Of Integer?)(Common.DAL.Silos.ClientInvoiceFile.Fields.CLIENTINVOICEFILEID),
              changedRow.Field(Of Integer?)(Common.DAL.Silos.ClientInvoiceFile.Fields.CLIENTINVOICEID),
              changedRow.Field(Of Integer?)(Common.DAL.Silos.ClientInvoiceFile.Fields.FILEREFID),
              changedRow.Field(Of Boolean?)(Common.DAL.Silos.ClientInvoiceFile.Fields.ISCLIENTVISIBLE).GetValueOrDefault(),
              changedRow.Field(Of Boolean?)(Common.DAL.Silos.ClientInvoiceFile.Fields.ISINVOICE).GetValueOrDefault(),
              changedRow.Field(Of Boolean?)(Common.DAL.Silos.ClientInvoiceFile.Fields.ISSTATEMENT).GetValueOrDefault(),
              Nothing
            )
            If Not procResult.Success Then
              If procResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(procResult)

              End If
              changedRow.SetField(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
              changedRow.SetField(Fields.ClientInvoiceFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              ' ErrorData may already exist from a failed delete in the first loop, and new
              ' failures are added to it.
              If .ClientInvoiceFileGrid.ErrorData Is Nothing Then
                .ClientInvoiceFileGrid.ErrorData = .ClientInvoiceFileGrid.Data.Clone()
              End If
              .ClientInvoiceFileGrid.ErrorData.ImportRow(changedRow)
              .ClientInvoiceFileGrid.ErrorCount += 1
            Else
              .ClientInvoiceFileGrid.SuccessCount += 1

            End If
          Next

        End If

        Return .ClientInvoiceFileGrid.IsSuccess

      End With
    End Function

    ''' <summary>
    ''' Uploads each file in the file list box and saves a file row linking it to this invoice.
    ''' Nothing happens unless success is True. Upload and row errors are collected in
    ''' UpdateErrorList and shown together at the end, so one failure does not stop the other files.
    ''' </summary>
    Friend Sub SaveFile(ByVal success As Boolean)
      With _cfg.Fields
        'Only upload the file it the save operation was successful

        If success Then

          'Do a standard file upload for each file selected
          For Each fileNameModuleTypeTuple As ListBoxItem In .FileListBox.Items.ToList

            ' This is passed as the first argument of ClientInvoiceFile.Save, the file row's own
            ' ID in ClientInvoiceFileGrid_Save. It stays Nothing in this method.
            Dim clientInvoiceId As Integer? = Nothing 'This will often have to be optained from the datasource elsewhere

            ' FileSubTypeID must have a value. RefreshControls gives it one on first load. Item2
            ' holds the file path.
            Dim fileUploadHelperResult As GALROREN.Common.Helpers.FileUploadHelperResult = GALROREN.Common.Helpers.FileUploadHelper.UploadFile(
              fileNameModuleTypeTuple.Item2,
              .FileSubTypeID.Value,
              .ClientID,
              Nothing,
              Nothing,
              False,
              Nothing
            )

            'If for some reason the file upload failed then don't attempt to save a new record on the database

            If fileUploadHelperResult.IsCriticalError Then
              ' A critical upload error skips the file row for that file only. The loop carries on
              ' with the next file.
              .UpdateErrorList.Add(fileUploadHelperResult.CriticalErrorMessage)
            Else
              ' The invoice ID here is the one Main_Save stored, so a new invoice must be saved
              ' before its files.
              Dim result As GALROREN.Common.DAL.Framework.ProcResult =
                GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile.Save(
                  clientInvoiceId,
                  .ClientInvoiceID,
                  fileUploadHelperResult.FileRefID,
                  .IsClientVisible.Value,
                  .IsInvoice.Value,
                  .IsStatement.Value,
                  Nothing
                )
              If Not result.Success Then
                If result.IsNotValidation Then
                  MainForm.LogScreenProcResultError(result)

                End If
                ' Builds the message from the file name without its folder, followed by the proc's
                ' ErrorMessage.
                .UpdateErrorList.Add($"{"An error occurred while"} saving '{IO.Path.GetFileName(fileNameModuleTypeTuple.Item2)}':{vbNewLine}{result.ErrorMessage}")
              End If
            End If
          Next

          ' The list is not cleared in this method, so the box shows every entry it holds,
          ' including any added before this call.
          If .UpdateErrorList.Count > 0 Then
            MessageBoxHelper.ShowOK($"Error(s) occurred while uploading the file(s):{vbNewLine & vbNewLine}{String.Join(vbNewLine & vbNewLine, .UpdateErrorList.ToArray)}")
          End If

        End If

      End With
    End Sub

#End Region

  End Class

End Namespace
