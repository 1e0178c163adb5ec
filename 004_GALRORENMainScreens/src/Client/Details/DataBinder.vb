Option Explicit On
Option Strict On

Imports System.Net.Http
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main
Imports Telerik.WinControls.UI

Namespace Client.Details

    Partial Public Class DataBinder

        ''' <summary>
        ''' Screen data binder for the client details screen. IsDirty is cleared by the constructor
        ''' and again at the end of RefreshControls, because filling controls from the record is not
        ''' a user edit.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            IsDirty = False
        End Sub

        Private ReadOnly _cfg As Configuration

        ' -----------------------------------------------------------------------------------------------------

        Private Sub LoadScreenData()
            ' Loads the client row into SCREENDATA.CacheItem. It throws ScreenDataException if the
            ' fetch fails, if it does not return exactly one row, or if that row has a NULL
            ' ClientID. With no ClientID, nothing is fetched and the cache item is cleared.
            With _cfg.Fields

                ' this is the main data, linked to the screen record being shown
                If .ClientID.HasValue Then

                    Dim cacheItem = APSV.DataLayer.Client.Get(.ClientID)

                    If Not cacheItem.Success Then
                        Throw New ScreenDataException(cacheItem, False, False)
                    End If

                    ' here, we can 'throw' if we did not get exactly 1 row if the query that can only ever
                    ' return 0 or 1 rows, e.g. for any query on the primary key
                    If Not cacheItem.IsSingleRow Then
                        Throw New ScreenDataException(cacheItem, True, False)
                    End If

                    ' A returned row whose key column is NULL is rejected before it can become the
                    ' cached screen record.
                    If Not cacheItem.Data.Rows(0).Field(Of Integer?)(Silos.Client.Fields.ClientID).HasValue Then
                        Throw New ScreenDataException(String.Format("{0} filtering results for 'ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox': 'ClientID' is NULL", "An error occurred while"), False, True, Nothing, cacheItem.ParameterText)
                    End If

                    If Not cacheItem.Data.Rows(0).Field(Of Integer?)(Silos.Client.Fields.ClientID).HasValue Then
                        Throw New ScreenDataException(String.Format("{0} filtering results for 'ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox': 'ClientID' is NULL", "An error occurred while"), False, True, Nothing, cacheItem.ParameterText)
                    End If

                    ' populate the structure with the response item
                    ' this is the base data... and is re-populated at the end of a save, rather than
                    ' refreshing the controls directly. So this to store the bese data, so that the control re-population
                    ' works from the same data item as it would have done if they were directly assigned with the silo record data
                        SCREENDATA.CacheItem = cacheItem
                Else
                    ' Every read of SCREENDATA.CacheItem in RefreshControls is guarded by a
                    ' ClientID check, because the cache item is Nothing on this path.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With ' With _cfg.Fields

        End Sub

        ' -----------------------------------------------------------------------------------------------------

        Public Sub RefreshControls()
            ' Initialises controls
            With _cfg.Fields

                ' Events stay suppressed while controls are filled, so programmatic value changes
                ' are not handled as user input. Every exit path must clear this flag again, as
                ' the abort exit below does. Exceptions from LoadScreenData and from the list
                ' fetches are not caught here and pass to the caller.
                Settings.WFSV.IsSuppressEvents = True

                ' establish default control values if we have come here from new
                ' we do this before loading the data... to cope with the fields/controls
                ' that may not be loaded with data by the LoadScreenData() function
                If Not _cfg.IsInitialised Then

                    ' This block runs only on the first pass. Later refreshes keep the current
                    ' ClientID and MainAddressID, so a saved record is reloaded rather than reset.
                    ' The spawn parameter's ClientID then replaces the Nothing set here.
                    .ClientID = Nothing
                    .IsManufacturer = False
                    .IsNotOwner = False
                    .IsNotOwnerOrInstaller = False
                    .IsUnknown = False
                    .MainAddressID = Nothing
                    .PrevIsActive = False

                    .ClientNameTextBox.Value = Nothing ' for control ClientNameTextBox
                    .ClientRefTextBox.Value = Nothing ' for control ClientRefTextBox
                    .ClientTextTextBox.Value = Nothing ' for control ClientTextTextBox
                    .HasActiveConfirmedServiceContractCheckBox.IsChecked = False ' for control HasActiveConfirmedServiceContractCheckBox
                    .HasServiceContractCheckBox.IsChecked = False ' for control HasServiceContractCheckBox
                    .IsActiveCheckBox.IsChecked = False ' for control IsActiveCheckBox
                    .IsForeignAssetCheckInPhotoReqCheckBox.IsChecked = False ' for control IsForeignAssetCheckInPhotoReqCheckBox
                    .IsMixedRepatStockCageCheckBox.IsChecked = False ' for control IsMixedRepatStockCageCheckBox
                    .KeyContactEmailTextBox.Value = Nothing ' for control KeyContactEmailTextBox
                    .KeyContactNameTextBox.Value = Nothing ' for control KeyContactNameTextBox
                    .KeyContactPhoneTextBox.Value = Nothing ' for control KeyContactPhoneTextBox
                    .TrackingCodePrefixTextBox.Value = Nothing ' for control TrackingCodePrefixTextBox
                    .Address1TextBox.Value = Nothing ' based on main address
                    .Address2TextBox.Value = Nothing ' based on main address
                    .Address3TextBox.Value = Nothing ' based on main address
                    .CountyTextBox.Value = Nothing ' based on main address
                    .PostcodeTextBox.Value = Nothing ' based on main address
                    .TownTextBox.Value = Nothing ' based on main address
                    .AccountManagerUIDComboBox.SelectedValue = Nothing
                    .CreditDaysTextBox.Value = Nothing ' for control CreditDaysTextBox
                    .DefaultClientInvoiceGroupTypeIDComboBox.SelectedValue = Nothing
                    .InvoiceFooterTextTextBox.Value = Nothing ' for control InvoiceFooterTextTextBox
                    .InvoiceFrequencyIDComboBox.SelectedValue = Nothing
                    .IsInvoiceByInvoiceTypeCheckBox.IsChecked = False
                    .IsPORefReqCheckBox.IsChecked = False
                    .StatementApprovalFinalLimitDaysTextBox.Value = Nothing ' for control StatementApprovalFinalLimitDaysTextBox
                    .StatementApprovalWarningDaysTextBox.Value = Nothing ' for control StatementApprovalWarningDaysTextBox
                    ' set the control default values from the spawn parameters
                    ' these can override the above default values
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If

                ' load the base data
                LoadScreenData()

                ' This exit skips the reset at the end of the method, so it clears event
                ' suppression itself before returning.
                If _cfg.IsAbortAndClose Then
                    Settings.WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each field is read only when ClientID is set, since that is the only case in
                ' which LoadScreenData left a cache item.
                If Not .ClientID Is Nothing Then
                    .IsManufacturer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsManufacturer, True) ' for field IsManufacturer in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .IsNotOwner = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsNotOwner, True) ' for field IsNotOwner in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .IsNotOwnerOrInstaller = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsNotOwnerOrInstaller, True) ' for field IsNotOwnerOrInstaller in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .IsUnknown = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsUnknown, True) ' for field IsUnknown in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .MainAddressID = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(Silos.Client.Fields.MainAddressID, True) ' for field MainAddressID in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .PrevIsActive = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsActive, True) ' for field IsActive in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.ClientName, True) ' for field ClientName in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .ClientRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.ClientRef, True) ' for field ClientRef in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .ClientTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.ClientText, True) ' for field ClientText in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .HasActiveConfirmedServiceContractCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.HasActiveConfirmedServiceContract, True) ' for field HasActiveConfirmedServiceContract in table/silo Client
                End If

                ' New-record defaults are applied a second time after the load. They apply only on
                ' the first pass and only when there is no ClientID.
                If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .HasActiveConfirmedServiceContractCheckBox.IsChecked = False ' for control HasActiveConfirmedServiceContractCheckBox
                End If

                If Not .ClientID Is Nothing Then
                    .HasServiceContractCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.HasServiceContract, True) ' for field HasServiceContract in table/silo Client
                End If

                If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .HasServiceContractCheckBox.IsChecked = False ' for control HasServiceContractCheckBox
                End If

                If Not .ClientID Is Nothing Then
                    .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsActive, True) ' for field IsActive in table/silo Client
                End If

                ' A new client starts as active. This overrides the False set during first-pass
                ' initialisation.
                If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsActiveCheckBox.IsChecked = True ' for control IsActiveCheckBox
                End If

                If Not .ClientID Is Nothing Then
                    .IsForeignAssetCheckInPhotoReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsForeignAssetCheckInPhotoReq, True) ' for field IsForeignAssetCheckInPhotoReq in table/silo Client
                End If

                If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsForeignAssetCheckInPhotoReqCheckBox.IsChecked = False ' for control IsForeignAssetCheckInPhotoReqCheckBox
                End If

                If Not .ClientID Is Nothing Then
                    .IsMixedRepatStockCageCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsMixedRepatStockCage, True) ' for field IsMixedRepatStockCage in table/silo Client
                End If

                If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsMixedRepatStockCageCheckBox.IsChecked = False ' for control IsMixedRepatStockCageCheckBox
                End If

                If Not .ClientID Is Nothing Then
                    .KeyContactEmailTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.KeyContactEmail, True) ' for field KeyContactEmail in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .KeyContactNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.KeyContactName, True) ' for field KeyContactName in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .KeyContactPhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.KeyContactPhone, True) ' for field KeyContactPhone in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .TrackingCodePrefixTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.TrackingCodePrefix, True) ' for field TrackingCodePrefix in table/silo Client
                End If

                ' The lookup lists are fetched again on every refresh, and a failed fetch throws.
                ' Each list is initialised before its SelectedValue is set, so the stored ID can
                ' be matched against the loaded rows. Keep that order if these blocks are moved.
                SCREENDATA.AccountManagerUIDComboBox_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(True, Nothing, True, False)

                If Not SCREENDATA.AccountManagerUIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.AccountManagerUIDComboBox_CACHEITEM, False, False)
                End If

                .AccountManagerUIDComboBox.Initialize(SCREENDATA.AccountManagerUIDComboBox_CACHEITEM.Data, Silos.DBUser_SimpleList.Fields.DBUserID, Silos.DBUser_SimpleList.Fields.UserDisplayName)

                If Not .ClientID Is Nothing Then
                    ' A NULL AccountManagerUID sets SelectedValue to Nothing, which leaves no
                    ' manager selected.
                    .AccountManagerUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(Silos.Client.Fields.AccountManagerUID, True) ' for field AccountManagerUID in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .CreditDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(Silos.Client.Fields.CreditDays, True) ' for field CreditDays in table/silo Client
                End If

                SCREENDATA.DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM = APSV.DataLayer.ClientInvoiceGroupType.Get(Nothing, True)

                If Not SCREENDATA.DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM, False, False)
                End If

                .DefaultClientInvoiceGroupTypeIDComboBox.Initialize(SCREENDATA.DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM.Data, Silos.ClientInvoiceGroupType.Fields.ClientInvoiceGroupTypeID, Silos.ClientInvoiceGroupType.Fields.ClientInvoiceGroupTypeName)

                If Not .ClientID Is Nothing Then
                    .DefaultClientInvoiceGroupTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(Silos.Client.Fields.DefaultClientInvoiceGroupTypeID, True) ' for field DefaultClientInvoiceGroupTypeID in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .InvoiceFooterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.InvoiceFooterText, True) ' for field InvoiceFooterText in table/silo Client
                End If

                SCREENDATA.InvoiceFrequencyIDComboBox_CACHEITEM = APSV.DataLayer.InvoiceFrequency.Get()

                If Not SCREENDATA.InvoiceFrequencyIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.InvoiceFrequencyIDComboBox_CACHEITEM, False, False)
                End If

                .InvoiceFrequencyIDComboBox.Initialize(SCREENDATA.InvoiceFrequencyIDComboBox_CACHEITEM.Data, Silos.InvoiceFrequency.Fields.InvoiceFrequencyID, Silos.InvoiceFrequency.Fields.InvoiceFrequencyName)

                If Not .ClientID Is Nothing Then
                    .InvoiceFrequencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(Silos.Client.Fields.InvoiceFrequencyID, True) ' for field InvoiceFrequencyID in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .IsInvoiceByInvoiceTypeCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsInvoiceByInvoiceType, True) ' for field IsInvoiceByInvoiceType in table/silo Client
                End If

                If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsInvoiceByInvoiceTypeCheckBox.IsChecked = False ' for control IsInvoiceByInvoiceTypeCheckBox
                End If

                If Not .ClientID Is Nothing Then
                    .IsPORefReqCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.IsPORefReq, True) ' for field IsPORefReq in table/silo Client
                End If

                If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsPORefReqCheckBox.IsChecked = False ' for control IsPORefReqCheckBox
                End If

                If Not .ClientID Is Nothing Then
                    .StatementApprovalFinalLimitDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(Silos.Client.Fields.StatementApprovalFinalLimitDays, True) ' for field StatementApprovalFinalLimitDays in table/silo Client
                End If

                If Not .ClientID Is Nothing Then
                    .StatementApprovalWarningDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Int32?)(Silos.Client.Fields.StatementApprovalWarningDays, True) ' for field StatementApprovalWarningDays in table/silo Client
                End If

                ' populate from the address record if we cannot get address data from the main client record
                If Not .ClientID Is Nothing Then
                    ' When ClientID is set, the address text comes from the client row. The
                    ' Address lookup below runs only when there is no ClientID but MainAddressID
                    ' is set. Each of the six address fields makes its own Address.Get call, so a
                    ' change to one fallback should be repeated in all six.
                    .Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Address1, True) ' for field Address1 in table/silo Client
                End If
                ' On the first pass MainAddressID is reset to Nothing, and it is only read from
                ' the client row when ClientID is set. So this branch does nothing unless
                ' MainAddressID was assigned elsewhere while ClientID is empty.
                If .ClientID Is Nothing Then
                    If Not .MainAddressID Is Nothing Then
                        .Address1TextBox.Value = CType(APSV.DataLayer.Address.Get(.MainAddressID), Framework.CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.Address1, True) ' from field Address1 in table/silo Address
                    End If
                End If

                If Not .ClientID Is Nothing Then
                    .Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Address2, True) ' for field Address2 in table/silo Client
                End If
                If .ClientID Is Nothing Then
                    If Not .MainAddressID Is Nothing Then
                        .Address2TextBox.Value = CType(APSV.DataLayer.Address.Get(.MainAddressID), Framework.CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.Address2, True) ' from field Address2 in table/silo Address
                    End If
                End If

                If Not .ClientID Is Nothing Then
                    .Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Address3, True) ' for field Address3 in table/silo Client
                End If
                If .ClientID Is Nothing Then
                    If Not .MainAddressID Is Nothing Then
                        .Address3TextBox.Value = CType(APSV.DataLayer.Address.Get(.MainAddressID), Framework.CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.Address3, True) ' from field Address3 in table/silo Address
                    End If
                End If

                If Not .ClientID Is Nothing Then
                    .CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.County, True) ' for field County in table/silo Client
                End If
                If .ClientID Is Nothing Then
                    If Not .MainAddressID Is Nothing Then
                        .CountyTextBox.Value = CType(APSV.DataLayer.Address.Get(.MainAddressID), Framework.CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.County, True) ' from field County in table/silo Address
                    End If
                End If

                If Not .ClientID Is Nothing Then
                    .PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Postcode, True) ' for field Postcode in table/silo Client
                End If
                If .ClientID Is Nothing Then
                    If Not .MainAddressID Is Nothing Then
                        .PostcodeTextBox.Value = CType(APSV.DataLayer.Address.Get(.MainAddressID), Framework.CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.Postcode, True) ' from field Postcode in table/silo Address
                    End If
                End If

                If Not .ClientID Is Nothing Then
                    .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.Town, True) ' for field Town in table/silo Client
                End If
                If .ClientID Is Nothing Then
                    If Not .MainAddressID Is Nothing Then
                        .TownTextBox.Value = CType(APSV.DataLayer.Address.Get(.MainAddressID), Framework.CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.Town, True) ' from field Town in table/silo Address
                    End If
                End If

                ' NOTE: only virtual controls can be populated here, from sub children, which inherit from a parent - which parent should be set above

                Settings.WFSV.IsSuppressEvents = False
                ' This is the normal exit. Event suppression is lifted first, then the dirty flag
                ' is cleared, so the values just loaded count as clean.
                IsDirty = False

            End With ' With _cfg.Fields

        End Sub

        ' -----------------------------------------------------------------------------------------------------

        Public Sub SetControlInitialValues()
            ' note that this is only done on initialisation, an so will not overlap with RefreshControls()
        End Sub

        ' -----------------------------------------------------------------------------------------------------

        Public Sub Refresh_ClientTypeItemGrid()
            With _cfg.Fields

                ' Failures are not rethrown. They are recorded on _cfg as abort-and-close, and the
                ' Finally block reports them.
                Try
                    If Not .ClientID Is Nothing Then
                        ' The item list is fetched only for an existing client, keyed by ClientID.
                        ClientTypeItemGrid_DATA.CacheItem = APSV.DataLayer.ClientTypeItem_GridList.Get(.ClientID)

                        If Not ClientTypeItemGrid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(ClientTypeItemGrid_DATA.CacheItem, False, False)
                        End If

                        .ClientTypeItemGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Write

                        ' Five status columns are added after the fetch. Each fetched row takes
                        ' their defaults: valid, not deleted, unchanged, no error flag, and empty
                        ' error text. ErrorData rows must have the same columns in the same order
                        ' as this table after these additions. Their ItemArray is copied across
                        ' position by position.
                        Dim wtd = ClientTypeItemGrid_DATA.CacheItem.Data

                        ' Proces error rows
                        wtd.Columns.Add(New DataColumn(Fields.ClientTypeItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        wtd.Columns.Add(New DataColumn(Fields.ClientTypeItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        wtd.Columns.Add(New DataColumn(Fields.ClientTypeItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        wtd.Columns.Add(New DataColumn(Fields.ClientTypeItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        wtd.Columns.Add(New DataColumn(Fields.ClientTypeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .ClientTypeItemGrid.ErrorData IsNot Nothing Then

                            Dim missingRowsList As New List(Of String)()

                            ' Each error row from the earlier save replaces the fetched row with
                            ' the same ClientTypeID. Fetched rows must have a non-NULL
                            ' ClientTypeID, because Field(Of Integer) throws on DBNull.
                            For Each [errorRow] As DataRow In .ClientTypeItemGrid.ErrorData.Rows
                                Dim clientTypeId = [errorRow].Field(Of Integer?)(Fields.ClientTypeItemGrid_Columns.ClientTypeID.ColumnName)

                                If clientTypeId IsNot Nothing Then
                                    Dim filteredRows = From row As DataRow In wtd.AsEnumerable() Where row.Field(Of Integer)(Fields.ClientTypeItemGrid_Columns.ClientTypeID.ColumnName) = clientTypeId.Value Select row
                                    ' Only the first matching row is replaced, and all of its
                                    ' values are overwritten by the error row's values, status
                                    ' columns included.
                                    If filteredRows.Any Then
                                        wtd.Rows(wtd.Rows.IndexOf(filteredRows(0))).ItemArray = [errorRow].ItemArray
                                    Else
                                        ' The matching row no longer exists, so this error cannot
                                        ' be shown in the grid. It is collected for the message
                                        ' below instead.
                                        Dim rowText = [errorRow].Field(Of String)(Fields.ClientTypeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        missingRowsList.Add($"{Fields.ClientTypeItemGrid_Columns.ClientTypeID.ColumnName}: {clientTypeId}{vbCrLf}{If(rowText.Substring(rowText.IndexOf("*"c)) & vbCrLf, "")}")
                                    End If
                                Else
                                    ' An error row with no ClientTypeID cannot be matched to a
                                    ' fetched row. It is inserted as a new row at the top of the
                                    ' grid.
                                    Dim newRow = wtd.NewRow
                                    newRow.ItemArray = [errorRow].ItemArray
                                    wtd.Rows.InsertAt(newRow, 0)
                                End If
                            Next

                            If missingRowsList.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, missingRowsList.ToArray())}", False)
                            End If

                            ' The error button column is shown read-only if at least one error row
                            ' was placed in the grid. For example, 3 error rows with 1 missing
                            ' gives 3 > 1, so the column is shown. With 2 error rows and 2
                            ' missing, every error row was dropped, so the column is hidden.
                            If .ClientTypeItemGrid.ErrorData.Rows.Count > missingRowsList.Count Then
                                Fields.ClientTypeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
                            Else
                                Fields.ClientTypeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                            End If

                            ' The grid now holds values from the failed save rather than the
                            ' stored data, so it is marked dirty.
                            .ClientTypeItemGrid.IsDirty = True

                        Else
                            ' With no error data the grid matches the fetched data, so it starts
                            ' clean and the error column is hidden.
                            Fields.ClientTypeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                            .ClientTypeItemGrid.IsDirty = False
                        End If

                        ' Error data is cleared once it has been merged, so a later refresh does
                        ' not merge the same errors again.
                        .ClientTypeItemGrid.ErrorData = Nothing
                        .ClientTypeItemGrid.RefreshGrid(wtd, Nothing)

                        .ClientTypeItemGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Write

                    Else
                        ' With no ClientID there is no client to list items for, so the grid is
                        ' hidden.
                        .ClientTypeItemGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If

                    ' The design and runtime permission types set above take effect only when they
                    ' are applied here.
                    .ClientTypeItemGrid.ControlPermissions.ApplyPermissionType()

                Catch x As ScreenDataException
                    _cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' This also fires if the abort flag was already set before this method ran,
                    ' not only for exceptions caught here.
                    If _cfg.IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try

            End With ' With _cfg.Fields

        End Sub

        ' -----------------------------------------------------------------------------------------------------

    End Class

End Namespace
