' Binds a details screen to its data: it loads one client record into shared screen data, fills
' the dependent combo boxes, the filter panel combos and a grid, and saves changed grid rows
' through custom methods. RefreshControls first sets initial values, then calls LoadScreenData,
' then reads the cached client row to fill the owner client and name before it loads the combos
' that depend on them. Refresh_Grid runs the list query only when ClientID has a value. It adds
' internal status columns and merges back any rows that Grid_Save put in Grid.ErrorData. Control
' refreshes run with Settings.WFSV.IsSuppressEvents set, and it is cleared again before each
' method returns normally.
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms

Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details

    Public Class DataBinder

        ''' <summary>
        ''' Shared screen context: every method reads and writes controls through _cfg.Fields and
        ''' reports fatal errors through its abort-and-close state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared by the constructor and again at the end of each completed RefreshControls, so
        ''' values set in code never count as user edits.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#Region " Constructors "

        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            '-- Init DirtyDetection
            Me.IsDirty = False

        End Sub

#End Region

#Region " Populate Data and Refresh Controls "

        ''' <summary>
        ''' Fetches the client record for ClientID and caches it in SCREENDATA.CacheItem for
        ''' RefreshControls. It throws ScreenDataException when the fetch fails, does not return
        ''' exactly one row, or returns a row with a null CLIENTID.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                '-- Generate CacheItems

                If (.ClientID.HasValue) Then

                    Dim tCacheItem As DAL.Framework.CacheItem = Helpers.APSV.DataLayer.Client_Simple.Get(.ClientID)

                    If Not tCacheItem.Success Then
                        Throw New ScreenDataException(tCacheItem)

                    ElseIf Not tCacheItem.IsSingleRow Then
                        ' Zero or several rows are rejected here with the row-count form of the
                        ' exception, before any field of row 0 is read.
                        Throw New ScreenDataException(tCacheItem, True)

                    ElseIf Not tCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Client_Simple.Fields.CLIENTID).HasValue() Then
                        Throw New ScreenDataException(String.Format("{0} filtering results for 'ConsignmentClientIDFilterComboBox': 'ClientID' is NULL", "An error occurred while"), False, True, Nothing, tCacheItem.ParameterText)

                    ElseIf Not tCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Client_Simple.Fields.CLIENTID).HasValue() Then
                        Throw New ScreenDataException(String.Format("{0} filtering results for 'AssetTypeIDFilterComboBox': 'ClientID' is NULL", "An error occurred while"), False, True, Nothing, tCacheItem.ParameterText)

                    ElseIf Not tCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Client_Simple.Fields.CLIENTID).HasValue() Then
                        Throw New ScreenDataException(String.Format("{0} filtering results for 'AssetModelIDFilterComboBox': 'ClientID' is NULL", "An error occurred while"), False, True, Nothing, tCacheItem.ParameterText)

                    ElseIf Not tCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Client_Simple.Fields.CLIENTID).HasValue() Then
                        Throw New ScreenDataException(String.Format("{0} filtering results for 'RepatAssetActionTextIDFilterComboBox': 'ClientID' is NULL", "An error occurred while"), False, True, Nothing, tCacheItem.ParameterText)

                    End If

                    ' Only a validated single row is cached, so RefreshControls can read fields
                    ' from it without further checks.
                    SCREENDATA.CacheItem = tCacheItem

                    ' The early Return skips the reset below; the cache is cleared only when there
                    ' is no ClientID, so no stale client row survives.
                    Return

                End If

                '-- Reset CacheItems
                SCREENDATA.CacheItem = Nothing

            End With

        End Sub

        ''' <summary>
        ''' Sets every top-panel control for the current ClientID. It resets values on the first
        ''' run, loads the client row, and then fills the invoice group type, invoice group and
        ''' decision combos. The invoice group and decision combos become read-only when the client
        ''' or owner client they depend on is missing.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Suppress
                Settings.WFSV.IsSuppressEvents = True

                ' First run only: clear every field, then take ClientID from the spawn parameters
                ' so that LoadScreenData below fetches that client.
                If Not _cfg.IsInitialised Then
                    '------- NOTE: Set Initial Control Values ------

                    .ClientID = Nothing
                    ' Cleared here and filled again later in this method from the cached client
                    ' row.
                    .OwnerClientID = Nothing
                    .AssetModelID = Nothing
                    .AssetTypeID = Nothing
                    .ConsignmentClientID = Nothing
                    .PrevRepatAssetDecisionID = Nothing
                    .RepatAssetActionTextID = Nothing
                    .ClientNameTextBox.Value = Nothing
                    .ClientInvoiceGroupTypeIDComboBox.SelectedValue = Nothing
                    .IsInvoiceGroup = False
                    .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing
                    .RepatAssetDecisionIDComboBox.SelectedValue = Nothing
                    'Fill in any parameters from Spawn or Create commands and store the rest in Parameter Stack DataBinder
                    .ClientID = _cfg.SpawnParameters.ClientID

                End If

                ' Must run after ClientID is set and before the OwnerClientID and name lookups,
                ' which read SCREENDATA.CacheItem.
                LoadScreenData()

                ' In a single-line If, both statements after Then run only when the abort flag is
                ' set, so events are re-enabled before the early exit.
                If _cfg.IsAbortAndClose() Then Settings.WFSV.IsSuppressEvents = False : Return

                '-- Direct Screen Data and Set Initial Control Values
                If .ClientID.HasValue Then
                    ' When ClientID has a value, LoadScreenData has cached a validated row, so
                    ' GetSingleValue reads that row's CLIENTID.
                    .OwnerClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client_Simple.Fields.CLIENTID)
                End If
                If .ClientID.HasValue Then
                    .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client_Simple.Fields.CLIENTNAME)
                End If

                '-- Generate CacheItems
                SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM = Helpers.APSV.DataLayer.ClientInvoiceGroupType.Get
                ' The combo list is required, so a failed fetch aborts the refresh instead of
                ' binding an empty combo.
                If Not SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM)

                '-- Set Bound Data
                .ClientInvoiceGroupTypeIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM.Data, DAL.Silos.ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPEID, DAL.Silos.ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPENAME)

                '-- Set Dependencies
                If Not .ClientID.HasValue Then
                    ' Runs only without a client: IsInvoiceGroup is re-derived by looking up the
                    ' selected invoice group type's ISINVOICEGROUP flag.
                    If .ClientInvoiceGroupTypeIDComboBox.SelectedValue.HasValue Then
                        .IsInvoiceGroup = DirectCast(Helpers.APSV.DataLayer.ClientInvoiceGroupType.Get(.ClientInvoiceGroupTypeIDComboBox.SelectedValue, False), DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(DAL.Silos.ClientInvoiceGroupType.Fields.ISINVOICEGROUP)
                    End If
                End If

                '-- Add asterisks here for Non-Nullables as design-mode changes not visible
                If .IsInvoiceGroup.GetValueOrDefault = True Then
                    ' The asterisk marks the invoice group as required; GetValueOrDefault treats a
                    ' null IsInvoiceGroup as False, which gives the caption without an asterisk.
                    .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: *"
                Else
                    .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: "
                End If

                '-- Generate CacheItems
                If .OwnerClientID.HasValue() Then
                    ' The invoice group combo is editable only when an owner client is known. The
                    ' second Get argument is True only when ClientID is empty.
                    .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Allowed
                    SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = Helpers.APSV.DataLayer.ClientInvoiceGroup.Get(.OwnerClientID, Not .ClientID.HasValue)
                    If Not SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM)

                    '-- Set Bound Data
                    .ClientInvoiceGroupIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Data, DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
                Else
                    ' Only the permission changes here; the combo keeps whatever data and
                    ' selection it already had.
                    .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                End If


                '-- Generate CacheItems
                If .ClientID.HasValue() Then
                    ' Decisions are loaded per client, so the combo is editable only when ClientID
                    ' has a value.
                    .RepatAssetDecisionIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Allowed
                    SCREENDATA.RepatAssetDecisionIDComboBox_CACHEITEM = Helpers.APSV.DataLayer.RepatAssetDecision.Get(.ClientID)
                    If Not SCREENDATA.RepatAssetDecisionIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.RepatAssetDecisionIDComboBox_CACHEITEM)

                    '-- Set Bound Data
                    .RepatAssetDecisionIDComboBox.Initialize(SCREENDATA.RepatAssetDecisionIDComboBox_CACHEITEM.Data, DAL.Silos.RepatAssetDecision.Fields.REPATASSETDECISIONID, DAL.Silos.RepatAssetDecision.Fields.REPATASSETDECISIONNAME)
                Else
                    .RepatAssetDecisionIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                End If

                '-- Set Dependencies
                If Not .ClientID.HasValue Then
                    If .RepatAssetDecisionIDComboBox.SelectedValue.HasValue Then
                        ' The change handler is called directly with no event args, because events
                        ' are suppressed and the normal SelectedValueChanged path would not run.
                        ' Its result is kept in _cfg.CustomMethodResult.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.RepatAssetDecisionIDComboBox_SelectedValueChanged(.RepatAssetDecisionIDComboBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                End If


            End With

            ' Re-enables events, then marks the screen clean, because every assignment above was
            ' made by code.
            Settings.WFSV.IsSuppressEvents = False
            Me.IsDirty = False

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

#End Region

#Region " Grid Related "

        ''' <summary>
        ''' Reloads the grid for the current ClientID and filter selections and brings back the
        ''' error rows from the last save. Any exception is caught and turned into abort-and-close,
        ''' and Finally shows the critical-error screen whenever the abort flag is set, whether it
        ''' was set here or earlier.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields

                Try

                    ' Binds the ServiceContractID column's combo data before any rows reach the
                    ' grid.
                    RefreshGridCombos_Grid()

                    '------- Check for required filters to be selected before running search -----
                    If .ClientID.HasValue Then

                        '------- Required filters have been selected: Run Search proc  -----

                        RefreshGridCombos_Grid()

                        ' The filter combos' selected values are passed as given, so an empty
                        ' filter is sent as Nothing; ClientID is known to have a value in this
                        ' branch.
                        Dim tCacheItem As DAL.Framework.CacheItem = Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientID, .RepatAssetActionTextIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue)
                        If Not tCacheItem.Success Then
                            Throw New ScreenDataException(tCacheItem)
                        End If

                        ' Runtime permission opens the grid only after the query has succeeded.
                        .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Allowed

                        ' The internal columns below are added to this query result, and this same
                        ' table becomes the grid's data.
                        Dim tGridDataTable As DataTable = tCacheItem.Data

                        '------- Add internal processing columns -----

                        tGridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

                        ' Defaults for new columns: ISVALID True, ISDELETED False, HASCHANGED
                        ' False, ERRORFLAG False, ERRORTEXT "". Grid_Save selects rows by
                        ' HASCHANGED and ISDELETED.
                        tGridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        tGridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        tGridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        ' An empty string default keeps error text non-null for rows that have
                        ' never failed.
                        tGridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        '------- Add error text to any rows that failed custom validation -----
                        If .Grid.ErrorData IsNot Nothing Then

                            ' Collects one message for each failed row whose record is missing
                            ' from the fresh results.
                            Dim tErrorText As New List(Of String)

                            For Each errorRow As DataRow In .Grid.ErrorData.Rows

                                ' The SalesOrderLineID matches a saved error row to the same
                                ' record in the new query result.
                                Dim recID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
                                If recID.HasValue Then
                                    ' Rows with a null SalesOrderLineID never match, because
                                    ' comparing nullable values with = gives Nothing, which Where
                                    ' treats as False.
                                    Dim query = From row As DataRow In tGridDataTable.Rows.Cast(Of Object)() Where row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = recID Select row
                                    If query.Any() = False Then
                                        ' The error text is expected to contain '*'; only the part
                                        ' from the first '*' is kept. For example, "Save failed *
                                        ' Value required" becomes "* Value required".
                                        Dim tErrorString As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        tErrorText.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {recID}{vbNewLine}{tErrorString.Substring(tErrorString.IndexOf("*"c)) & vbNewLine}")
                                    Else
                                        ' Overwrites the fresh row with the saved error row so
                                        ' that the user's edits, error flag and error text
                                        ' reappear. This assumes ErrorData's columns are in the
                                        ' same order as tGridDataTable.
                                        tGridDataTable.Rows(tGridDataTable.Rows.IndexOf(query(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    ' Rows with no ID cannot match an existing record, so they are
                                    ' inserted at the top of the grid.
                                    Dim tNewRow As DataRow = tGridDataTable.NewRow
                                    tNewRow.ItemArray = errorRow.ItemArray
                                    tGridDataTable.Rows.InsertAt(tNewRow, 0)
                                End If

                            Next

                            ' Tells the user about error rows that could not be placed, listing
                            ' the ID and error for each.
                            If tErrorText.Count > 0 Then

                                Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, tErrorText.ToArray())}")

                            End If

                            ' The error button column is shown only if at least one error row was
                            ' placed on the grid. For example, 3 error rows with 1 missing gives 3
                            ' > 1, so ReadOnly; 2 error rows with both missing gives 2 > 2, False,
                            ' so Hidden.
                            If .Grid.ErrorData.Rows.Count > tErrorText.Count Then

                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

                            Else

                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

                            End If

                            ' Keeps the grid dirty so that the next Grid_Save processes the
                            ' restored rows again.
                            .Grid.IsDirty = True

                        Else

                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

                            .Grid.IsDirty = False

                        End If

                        ' Cleared so that the errors are merged only once; Grid_Save builds a new
                        ' ErrorData on its next failure.
                        .Grid.ErrorData = Nothing

                        '------- Refresh the grid -----
                        .Grid.RefreshGrid(tGridDataTable)

                        '-- Lock from data entry
                        .Grid_Save_ToolButtons(False)

                        '-- Lock from selection
                        .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

                    Else

                        ' Without a ClientID no search runs and the grid is hidden.
                        .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

                    End If

                    ' Applies the permission changes made in whichever branch ran.
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException

                    ' Keeps the exception's message, parameter text and user message for the
                    ' critical-error screen.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Catch ex As Exception

                    _cfg.SetAbortAndClose(ex)

                Finally

                    ' Runs even after a caught exception, so any abort, including one flagged
                    ' before this call, closes the screen through ScreenCriticalError.
                    If _cfg.IsAbortAndClose Then

                        MainForm.ScreenCriticalError(_cfg)

                    End If

                End Try

            End With

        End Sub

        ''' <summary>
        ''' Loads the grid's ServiceContractID column list for the client and binds it to the grid.
        ''' </summary>
        Private Sub RefreshGridCombos_Grid()

            With _cfg.Fields

                '-- Set Bound Data
                If .ClientID.HasValue Then
                    ' The list is refreshed only when ClientID has a value; otherwise the cache
                    ' item keeps its earlier value.
                    Grid_DATA.ServiceContractID_CACHEITEM = Helpers.APSV.DataLayer.ServiceContract_SimpleList.Get(.ClientID, Nothing, Nothing, Nothing, True, False, True, True)
                    If Not Grid_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.ServiceContractID_CACHEITEM)
                End If
                ' The null-conditional ?.Data passes Nothing when no cache item has been loaded
                ' yet.
                .Grid.SetComboData(Fields.Grid_Columns.ServiceContractID, Grid_DATA.ServiceContractID_CACHEITEM?.Data)

            End With

        End Sub

#End Region

#Region " Filters "

        ''' <summary>
        ''' Fills the filter panel combos for the client. Asset models depend on the selected asset
        ''' type, and action texts depend on the client, model and type. This method also decides
        ''' whether the filter button is shown.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' Suppress
                Settings.WFSV.IsSuppressEvents = True

                '-- Set Initial Values resulting from a Form Close event
                If Not _cfg.IsInitialised Then
                    ' First run only: clear every filter so that no selection carries over.
                    .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                    .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    .RepatAssetActionTextIDFilterComboBox.SelectedValue = Nothing
                End If

                '-- Generate CacheItem
                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.Get(.ClientID)
                ' A failed lookup throws, and events stay suppressed because nothing here catches
                ' the exception.
                If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)

                '-- Set Bound Data
                .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, DAL.Silos.ConsignmentClient_RepatAssetDecisionInProgress.Fields.CONSIGNMENTCLIENTID, DAL.Silos.ConsignmentClient_RepatAssetDecisionInProgress.Fields.CONSIGNMENTCLIENTFULLNAME)

                '-- Generate CacheItem
                FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.Get(.ClientID)
                If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)

                '-- Set Bound Data
                .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, DAL.Silos.AssetType_RepatAssetDecisionInProgress.Fields.ASSETTYPEID, DAL.Silos.AssetType_RepatAssetDecisionInProgress.Fields.ASSETTYPEFULLNAME)

                '-- Set Dependencies
                If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then

                    '-- Generate CacheItem
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.Get(.AssetTypeIDFilterComboBox.SelectedValue, .ClientID)
                    ' Asset models are fetched only for the selected asset type and the client.
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)

                    '-- Set Bound Data
                    .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, DAL.Silos.AssetModel_RepatAssetDecisionInProgress.Fields.ASSETMODELID, DAL.Silos.AssetModel_RepatAssetDecisionInProgress.Fields.ASSETMODELFULLNAME)

                    '-- Set Control Dependency Permission
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Allowed

                Else

                    '-- Clear Bound Data
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing

                    '-- Set Control Dependency Permission
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly

                End If

                '-- Generate CacheItem
                FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM = Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.Get(.ClientID, .AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue)
                ' Reads the model value after the branch above, so clearing the asset type also
                ' removes the model from this query.
                If Not FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM)

                '-- Set Bound Data
                .RepatAssetActionTextIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Data, DAL.Silos.SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONTEXTID, DAL.Silos.SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONFULLTEXT)

                ' Un-Suppress
                Settings.WFSV.IsSuppressEvents = False

                ' The button's modal permission follows Filters_IsValid.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allowed
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
                End If

            End With

        End Sub

#End Region

        ''' <summary>
        ''' Contains no checks, so it returns True in every case.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields


            End With

            Return True

        End Function

        ''' <summary>
        ''' Uses the client name loaded by RefreshControls as the screen subtitle.
        ''' </summary>
        Public Function GetScreenSubTitle() As String

            Return CStr(_cfg.Fields.ClientNameTextBox.Value)

        End Function


        ''' <summary>
        ''' Saves each changed, non-deleted grid row through the custom save method and counts
        ''' successes and errors. Failed rows are copied into Grid.ErrorData so that Refresh_Grid
        ''' can show them again. It returns the grid's IsSuccess; when the grid is not dirty no row
        ''' is processed and the counts are not reset.
        ''' </summary>
        Public Function Grid_Save() As Boolean

            With _cfg.Fields

                If .Grid.IsDirty Then

                    .Grid.ResetCounts()

                    ' In Where, a null ISDELETED compared with = False gives Nothing, which counts
                    ' as False, so such rows are skipped along with deleted and unchanged ones.
                    For Each changedRow As DataRow In From tRow In .Grid.Data Where tRow.Field(Of Nullable(Of Boolean))(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault() = True AndAlso tRow.Field(Of Nullable(Of Boolean))(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Select tRow

                        Dim tProcResult As DAL.Framework.ProcResult = _cfg.CustomMethods.Grid_GridSave(changedRow)

                        If Not tProcResult.Success Then

                            ' Only non-validation failures are logged; validation failures appear
                            ' only on the row.
                            If tProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(tProcResult)

                            ' The failure message and flag are written on the row itself, so they
                            ' travel into ErrorData with the row.
                            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, tProcResult.UserErrorMessage(Nothing, Nothing))
                            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' On the first failure, Clone copies Grid.Data's columns but no rows,
                            ' giving ErrorData the same layout that Refresh_Grid later expects.
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            ' ImportRow copies the row's values, including the error text and flag
                            ' set just above.
                            .Grid.ErrorData.ImportRow(changedRow)
                            .Grid.ErrorCount += 1
                            ' Skips the success count for this row.
                            Continue For
                        End If
                        .Grid.SuccessCount += 1

                    Next changedRow

                End If

                ' After a loop in which at least one row failed, Refresh_Grid finds the failed
                ' rows in ErrorData.
                Return .Grid.IsSuccess

            End With

        End Function

    End Class

End Namespace
