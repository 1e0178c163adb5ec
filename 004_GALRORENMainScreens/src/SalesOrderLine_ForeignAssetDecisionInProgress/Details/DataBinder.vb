' Loads and binds data for a screen that lists in-progress sales order line foreign asset
' decisions for one client. RefreshControls loads the client row through LoadScreenData and copies
' its ID and name. It then fills the decision, service contract and suggested owner combos,
' disabling a dependent combo when its inputs are missing. RefreshMainFilters fills the cascading
' filter combos, and Filters_IsValid decides whether the filter button is shown. Refresh_Grid
' loads the grid rows with the filter values and puts back error rows that Grid_Save collected
' from failed row saves. Event suppression is switched on while controls are filled and switched
' off afterwards.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details

''' <summary>
''' Every method reads and writes controls through _cfg.Fields, so the configuration passed to the
''' constructor must have its Fields populated before any refresh or save runs.
''' </summary>
Public Class DataBinder

    ' Field data access
    Private ReadOnly _cfg As Configuration

    ' Dirty flag
    Private _IsDirty As Boolean

    ' Property DataBinder.Is Dirty
    Public Property IsDirty() As Boolean
        Get
            Return _IsDirty
        End Get
        Set(ByVal value As Boolean)
            _IsDirty = value
        End Set
    End Property

    ' New databinder (once only).
    Public Sub New(ByVal configuration As Configuration)
        _IsDirty = False
        ' _cfg is ReadOnly, so this configuration is the one used for the whole life of the
        ' binder.
        _cfg = configuration

        _IsDirty = False
    End Sub

    ''' <summary>
    ''' When a ClientID is set, fetches that client's row into SCREENDATA.CacheItem for
    ''' RefreshControls to read; otherwise clears it. Failures are thrown as ScreenDataException and
    ''' are not caught here.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            ' Get single row from Client_Simple DAL.
            If (.ClientID.HasValue) Then
                Dim clientCacheItem As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.Client_Simple.Get(.ClientID)
                ' The call must succeed and return exactly one row; the two failures are raised
                ' with different flag arguments.
                If (Not clientCacheItem.Success) Then Throw New ScreenDataException(clientCacheItem, False, False)
                If (Not clientCacheItem.IsSingleRow) Then Throw New ScreenDataException(clientCacheItem, True, False)
                ' All three checks test the same CLIENTID value and differ only in the filter
                ' combo named in the message, so when it is null the first check throws and its
                ' message is the one reported.
                If (Not clientCacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Client_Simple.Fields.CLIENTID).HasValue) Then Throw New ScreenDataException(String.Format("{0} filtering results for 'AssetTypeIDFilterComboBox': 'ClientID' is NULL", "An error occurred while"), False, True, , clientCacheItem.ParameterText)
                If (Not clientCacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Client_Simple.Fields.CLIENTID).HasValue) Then Throw New ScreenDataException(String.Format("{0} filtering results for 'AssetModelIDFilterComboBox': 'ClientID' is NULL", "An error occurred while"), False, True, , clientCacheItem.ParameterText)
                If (Not clientCacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.Client_Simple.Fields.CLIENTID).HasValue) Then Throw New ScreenDataException(String.Format("{0} filtering results for 'ForeignAssetActionTextIDFilterComboBox': 'ClientID' is NULL", "An error occurred while"), False, True, , clientCacheItem.ParameterText)
                ' Stored only after every check passes, so RefreshControls can read single values
                ' from it without checking rows again.
                SCREENDATA.CacheItem = clientCacheItem
            Else
                ' With no client the cache item is cleared, so an earlier client's row is not
                ' reused.
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    ''' <summary>
    ''' Order matters: ConsignmentClientID is copied from the client row before the service contract
    ''' and owner lists are loaded, because both depend on it. DAL failures are thrown as
    ''' ScreenDataException, and IsDirty is cleared only when the method reaches its end.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields

            ' Suppress Events
            WFSV.IsSuppressEvents = True

            ' Session and Spawn parameters

            If Not (_cfg.IsInitialised) Then
                ' Before initialisation every key and bound control is cleared, then ClientID is
                ' taken from the spawn parameters. Once initialised, current values are kept so a
                ' refresh reloads the lists around the existing selections.
                .ClientID = Nothing
                .ConsignmentClientID = Nothing
                .AssetModelID = Nothing
                .AssetTypeID = Nothing
                .CompositeBadgeLabelClientID = Nothing
                .ForeignAssetActionTextID = Nothing
                .PrevForeignAssetDecisionID = Nothing

                .ClientNameTextBox.Value = Nothing
                .ForeignAssetDecisionIDComboBox.SelectedValue = Nothing
                .ServiceContractIDComboBox.SelectedValue = Nothing
                .SuggestedOwnerClientIDComboBox.SelectedValue = Nothing

                .ClientID = _cfg.SpawnParameters.ClientID
            End If

            ' Data
            LoadScreenData()

            ' Safety check. (Method to abort and close code screen).
            If (_cfg.IsAbortAndClose) Then
                ' Events are switched back on before the early exit so an aborted load does not
                ' leave them suppressed.
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If


            ' Assign values
            If (.ClientID.HasValue) Then
                ' ConsignmentClientID is the CLIENTID read from the loaded client row, e.g. a row
                ' with CLIENTID 42 gives 42. When no client is set it is not assigned here.
                .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Client_Simple.Fields.CLIENTID)
            End If


            If (.ClientID.HasValue) Then
                ' This text box value is also what GetScreenSubTitle returns.
                .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Client_Simple.Fields.CLIENTNAME)
            End If


            ' Get list data from ForeignAssetDecision DAL.
            SCREENDATA.ForeignAssetDecisionIDComboBox_CACHEITEM = APSV.DataLayer.ForeignAssetDecision.Get()
            ' The decision list has no dependency, so it is always loaded and bound by its ID and
            ' name columns.
            If (Not SCREENDATA.ForeignAssetDecisionIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.ForeignAssetDecisionIDComboBox_CACHEITEM, False, False)

            ' Initialise
            .ForeignAssetDecisionIDComboBox.Initialize(SCREENDATA.ForeignAssetDecisionIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ForeignAssetDecision.Fields.FOREIGNASSETDECISIONID, GALROREN.Common.DAL.Silos.ForeignAssetDecision.Fields.FOREIGNASSETDECISIONNAME)


            ' Do custom SelectionChangeCommitted after refreshing dependency combo
            If (Not .ClientID.HasValue AndAlso .ForeignAssetDecisionIDComboBox.SelectedValue.HasValue) Then
                ' The custom change handler runs only when no client is set and a decision is
                ' already selected, so the dependent logic still happens while events are
                ' suppressed. Any user message it returns is shown in an OK box.
                _cfg.CustomMethodResult = _cfg.CustomMethods.ForeignAssetDecisionIDComboBox_SelectedValueChanged(.ForeignAssetDecisionIDComboBox, Nothing)
                If (_cfg.CustomMethodResult.HasMessage) Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If


            ' Get list data from ServiceContract_SimpleList DAL.
            If (.AssetTypeID.HasValue And .ConsignmentClientID.HasValue) Then
                ' Service contracts need both an asset type and a consignment client. For example,
                ' AssetTypeID 3 with ConsignmentClientID 42 loads contracts for that pair, while
                ' missing either one disables the combo without loading a list.
                .ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                SCREENDATA.ServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, Nothing, .ConsignmentClientID)
                If (Not SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.ServiceContractIDComboBox_CACHEITEM, False, False)

                ' Initialise
                .ServiceContractIDComboBox.Initialize(SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAMEWITHDEFAULT)

            Else
                ' The disabled combo is not reinitialised, so it keeps whatever list it last had.
                .ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

            End If


            ' Do custom SelectionChangeCommitted after refreshing dependency combo
            If (Not .ClientID.HasValue AndAlso .ServiceContractIDComboBox.SelectedValue.HasValue) Then
                ' Same replay pattern as for the decision combo, run after the service contract
                ' combo has been rebuilt.
                _cfg.CustomMethodResult = _cfg.CustomMethods.ServiceContractIDComboBox_SelectedValueChanged(.ServiceContractIDComboBox, Nothing)
                If (_cfg.CustomMethodResult.HasMessage) Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If


            ' Get list data from Client_OwnerList DAL.
            If (.ConsignmentClientID.HasValue) Then
                ' The owner list depends only on the consignment client. Its first argument is
                ' True only when no ClientID is set.
                .SuggestedOwnerClientIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(Not .ClientID.HasValue, True, .ConsignmentClientID)
                If (Not SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM, False, False)

                ' Initialise
                .SuggestedOwnerClientIDComboBox.Initialize(SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

            Else
                .SuggestedOwnerClientIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

            End If


            ' Resume Events
            WFSV.IsSuppressEvents = False

            ' Reset dirty flag.
            IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' Exceptions never leave this method: the catch blocks turn them into the abort-and-close
    ''' state, and the Finally block then reports a critical error through MainForm.
    ''' </summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields

            Try

                ' Refresh combos
                RefreshGridCombos_Grid()

                ' Without a client the list is not loaded and the grid is hidden.
                If (.ClientID.HasValue) Then

                    ' Refresh combos
                    RefreshGridCombos_Grid()

                    ' The filter selections are passed as they stand, so any filter left
                    ' unselected is sent as Nothing.
                    Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientID, .ForeignAssetActionTextIDFilterComboBox.SelectedValue, .CompositeBadgeLabelClientIDFilterComboBox.SelectedValue)
                    If (Not Grid_DATA.CacheItem.Success) Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                    ' Create a working table.
                    Dim DataToDisplay As DataTable = Grid_DATA.CacheItem.Data

                    ' Add column for marking valid rows.
                    DataToDisplay.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' These bookkeeping columns give every loaded row the defaults valid, not
                    ' deleted, unchanged, no error flag and empty error text. Grid_Save reads
                    ' them, and the ItemArray copies below depend on the table keeping the same
                    ' column layout as the error rows.
                    DataToDisplay.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    DataToDisplay.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    DataToDisplay.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    DataToDisplay.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Re-insert any rows with errors into the returned data table.
                    If (.Grid.ErrorData IsNot Nothing) Then

                        ' List of row errors that we could not return to the grid (due to the related row not appearing in the new data set).
                        Dim RowsNotDisplayed As New List(Of String)

                        ' For each saved error row, a row without a SalesOrderLineID is put back
                        ' at the top of the table. A row whose ID is still in the new data
                        ' overwrites that row. A row whose ID is gone is listed in a message
                        ' instead.
                        For Each errorRow As DataRow In .Grid.ErrorData.Rows

                            ' Try to find the same item in the newly loaded data
                            Dim idColumn = Fields.Grid_Columns.SalesOrderLineID
                            ' For example, an error row with SalesOrderLineID 15 replaces the new
                            ' row with ID 15 if one exists; otherwise 15 is reported as not
                            ' displayed.
                            Dim errorRowId As Integer? = errorRow.Field(Of Integer?)(idColumn.ColumnName)

                            If Not errorRowId.HasValue Then

                                ' This error row has not been returned to the client grid.
                                ' Therefore we need to create a new row with the error and insert it into our
                                ' datatable to be sent to the client grid so it is displayed again.

                                ' Create new row and add to datatable.
                                Dim newRow As DataRow = DataToDisplay.NewRow()
                                ' Cloning the value array gives the new row its own copy of the
                                ' values.
                                newRow.ItemArray = errorRow.ItemArray.Clone()
                                ' Inserting at index 0 puts these error rows first in the grid.
                                DataToDisplay.Rows.InsertAt(newRow, 0)

                            Else

                                ' Try to find the same item in the loaded data from the grid.
                                Dim existingRows = (From DataRow In DataToDisplay.Rows
                                                    Let existingRow = DirectCast(DataRow, DataRow)
                                                    Where existingRow.Field(Of Integer?)(idColumn.ColumnName) = errorRowId
                                                    Select row = existingRow)

                                ' The query is lazy, so Any and the later existingRows(0) each
                                ' scan the table; existingRows(0) takes the first match.
                                If Not existingRows.Any Then

                                    ' Failed to find the new row to re-display the error on.
                                    ' Add a warning message into the list of rows.
                                    Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Keeps the error text from the first asterisk onward; for
                                    ' example, "Save failed *Duplicate entry" becomes "*Duplicate
                                    ' entry".
                                    Dim shortErrorText As String = errorText.Substring(errorText.IndexOf("*"c))
                                    ' Each entry is the ID column name, the row ID and the short
                                    ' error text, each on its own line.
                                    RowsNotDisplayed.Add($"{idColumn.ColumnName}: {errorRowId}{vbNewLine}{shortErrorText}{vbNewLine}")

                                Else

                                    ' Mark the row on the grid with the related error.
                                    Dim foundRow As DataRow = existingRows(0)
                                    ' Replacing ItemArray keeps the row at the same position while
                                    ' bringing in the error values, including the error flag and
                                    ' text.
                                    Dim foundRowIndex As Integer = DataToDisplay.Rows.IndexOf(foundRow)
                                    DataToDisplay.Rows(foundRowIndex).ItemArray = errorRow.ItemArray

                                End If


                            End If

                        Next

                        ' Display a list of errors that we could not display on the grid.
                        If RowsNotDisplayed.Count > 0 Then
                            ' A single message lists every error row that could not be shown.
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, RowsNotDisplayed.ToArray())}",
                                                   False)
                        End If

                        ' If errors exist (after displaying them if possible) then allow the filter panel to be opened.
                        If .Grid.ErrorData.Rows.Count > RowsNotDisplayed.Count Then
                            ' For example, 3 error rows with 1 not displayed gives 3 > 1, so the
                            ' error button column is disabled but visible; 2 error rows with 2 not
                            ' displayed hides it. Rows reinserted without an ID count as
                            ' displayed. The grid is then marked dirty so the redisplayed rows can
                            ' be saved again.
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' Ensure dirty flag is set.
                        .Grid.IsDirty = True

                    Else

                        ' Remove any errors from before (as the grid has just reloaded the data).
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                        ' Reset dirty
                        .Grid.IsDirty = False

                    End If

                    ' Reset grid error data.
                    .Grid.ErrorData = Nothing

                    ' ErrorData has just been cleared, so the next Grid_Save starts a new error
                    ' table. The dirty flag set above decides whether that save does any work.
                    .Grid.RefreshGrid(DataToDisplay, Nothing)

                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

                Else

                    ' Hidden when there is no client, so no stale rows are left visible.
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                End If

                ' Applied in both branches so the permission set above takes effect.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' The exception's message, parameter text and user message are carried into the
                ' abort state for the Finally block to report.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' Check for error from DAL.Read, ScreenDataExceptions and Exceptions.
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Loads service contracts for the grid column filtered only by the consignment client, without
    ''' the asset type used by the header combo. With no consignment client, the previous cache item
    ''' is passed again, or Nothing if none was ever loaded, because of the null-conditional ?.Data.
    ''' </summary>
    Private Sub RefreshGridCombos_Grid()

        With _cfg.Fields

            ' Get list data from ServiceContract_SimpleList DAL.
            If (.ConsignmentClientID.HasValue) Then
                Grid_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, Nothing, Nothing, .ConsignmentClientID)
                If (Not Grid_DATA.ServiceContractID_CACHEITEM.Success) Then Throw New ScreenDataException(Grid_DATA.ServiceContractID_CACHEITEM, False, False)
            End If

            ' Attach the data to the comboboxes and let them decide what to do with it.
            .Grid.SetComboData(Fields.Grid_Columns.ServiceContractID, Grid_DATA.ServiceContractID_CACHEITEM?.Data)

        End With

    End Sub

    ''' <summary>
    ''' The filter combos cascade. The asset type list depends on the client, and the asset model
    ''' and action text lists load only once an asset type is selected. The action text list also
    ''' takes the selected asset model, so the asset model combo is filled first. Clearing the asset
    ''' type clears and disables both dependents.
    ''' </summary>
    Public Sub RefreshMainFilters()

        With _cfg.Fields

            ' Suppress Events
            WFSV.IsSuppressEvents = True

            If Not (_cfg.IsInitialised) Then
                ' Only on first run are all four filter selections cleared; later refreshes keep
                ' them.
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                .ForeignAssetActionTextIDFilterComboBox.SelectedValue = Nothing
                .CompositeBadgeLabelClientIDFilterComboBox.SelectedValue = Nothing

            End If


            ' Get list data from AssetType_ForeignAssetDecisionInProgress DAL.
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.Get(.ClientID)
            If (Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success) Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)

            ' Initialise
            .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_ForeignAssetDecisionInProgress.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_ForeignAssetDecisionInProgress.Fields.ASSETTYPEFULLNAME)


            ' Get list data from DAL.
            FILTER_PANEL_DATA.CompositeBadgeLabelClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True)
            ' Unlike the header owner combo, this list is loaded without a consignment client and
            ' with False as its first argument.
            If (Not FILTER_PANEL_DATA.CompositeBadgeLabelClientID_CACHEITEM.Success) Then Throw New ScreenDataException(FILTER_PANEL_DATA.CompositeBadgeLabelClientID_CACHEITEM, False, False)

            ' Initialise
            .CompositeBadgeLabelClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CompositeBadgeLabelClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)


            ' Get list data from DAL.
            If (.AssetTypeIDFilterComboBox.SelectedValue.HasValue) Then
                FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.Get(.AssetTypeIDFilterComboBox.SelectedValue, .ClientID)
                If (Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success) Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)

                ' Initialise
                .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_ForeignAssetDecisionInProgress.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_ForeignAssetDecisionInProgress.Fields.ASSETMODELFULLNAME)
                ' Enabled only after the list is bound, so the combo is never usable with a stale
                ' list.
                .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled


            Else
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                ' The model selection is cleared as well as disabled, so a model from an earlier
                ' asset type is not passed to the action text lookup or the grid query.
                .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

            End If


            ' Get list data from SalesOrderLine_ForeignAssetActionText DAL.
            If (.AssetTypeIDFilterComboBox.SelectedValue.HasValue) Then
                ' The asset model may still be Nothing here, since only the asset type is
                ' required.
                FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM = APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.Get(.AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, .ClientID)
                If (Not FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM.Success) Then Throw New ScreenDataException(FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM, False, False)

                ' Initialise
                .ForeignAssetActionTextIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ForeignAssetActionTextID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetActionText.Fields.FOREIGNASSETACTIONTEXTID, GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetActionText.Fields.FOREIGNASSETACTIONFULLTEXT)
                .ForeignAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled


            Else
                .ForeignAssetActionTextIDFilterComboBox.SelectedValue = Nothing
                .ForeignAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

            End If


            ' Resume Events
            WFSV.IsSuppressEvents = False

            ' Show filtered
            If (_cfg.DataBinder.Filters_IsValid) Then
                ' The filter button is enabled only when Filters_IsValid holds, otherwise it is
                ' hidden.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End With

    End Sub

    ''' <summary>
    ''' Requires an asset type and an action text; the asset model and badge label client filters
    ''' are optional. For example, asset type 3 with no action text returns False.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            If (Not .AssetTypeIDFilterComboBox.SelectedValue.HasValue) Then
                Return False
            ElseIf (Not .ForeignAssetActionTextIDFilterComboBox.SelectedValue.HasValue) Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

    Public Function GetScreenSubTitle() As String

        ' Returns Nothing when no client name was loaded.
        Return _cfg.Fields.ClientNameTextBox.Value

    End Function

    ''' <summary>
    ''' Runs only when the grid is dirty. It saves each row whose changed flag is True and whose
    ''' deleted flag is not True through the custom Grid_GridSave, one row at a time, and rows whose
    ''' flags are null do not pass the filter. Failed rows are collected into Grid.ErrorData so that
    ''' Refresh_Grid can show them again. The result is Grid.IsSuccess.
    ''' </summary>
    Public Function Grid_Save() As Boolean

        With _cfg.Fields

            ' The counts are reset only when a save actually runs.
            If (.Grid.IsDirty) Then

                ' Reset the change counts.
                .Grid.ResetCounts()

                ' Seek out and process only rows that have changed.
                For Each changedRow As DataRow In (From gridRow In .Grid.Data
                                                   Where gridRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) _
                                                     AndAlso Not gridRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
                                                   Select gridRow)

                    ' Save the data.
                    Dim ProcResult As ProcResult = _cfg.CustomMethods.Grid_GridSave(changedRow)

                    ' Assign any error messages.
                    If Not ProcResult.Success Then

                        ' Log the SQL validation error in the remote log table
                        If ProcResult.IsNotValidation Then
                            ' Only failures flagged as not being validation errors are logged
                            ' remotely; validation failures are shown only on the row.
                            MainForm.LogScreenProcResultError(ProcResult)
                        End If

                        ' This is the text that Refresh_Grid later trims from its first asterisk
                        ' when the row can no longer be shown.
                        changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, ProcResult.UserErrorMessage(Nothing, Nothing))
                        changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' Keep the original row issues data.
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                        ' Clone copies only the grid table's schema, so the first failure creates
                        ' an empty table with matching columns. Each failed row is then imported
                        ' with its error text and flag already set.
                        .Grid.ErrorData.ImportRow(changedRow)
                        ' For example, 5 changed rows with 2 failures give ErrorCount 2 and
                        ' SuccessCount 3.
                        .Grid.ErrorCount += 1

                    Else
                        .Grid.SuccessCount += 1

                    End If

                Next

            End If

            Return .Grid.IsSuccess

        End With

    End Function

End Class

End Namespace
