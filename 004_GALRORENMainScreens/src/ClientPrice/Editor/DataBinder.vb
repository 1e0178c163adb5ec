' Loads one client price record and the lookup lists for six combo boxes, sets their selections,
' and saves or deletes the record through APSV.DataLayer.ClientPrice. RefreshControls drives the
' load: it calls LoadScreenData first, because the later steps read the record cached in
' SCREENDATA.CacheItem whenever ClientPriceID is set. Each list is fetched into its own SCREENDATA
' cache item and bound, then its selection comes from the record when editing, or from the spawn
' parameters on the first load of a new record. The asset type must be selected before the asset
' model list and the smart meter flag are worked out. Main_Save writes the returned ID back into
' the fields, so later refreshes and saves treat the record as existing.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace ClientPrice.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared by the constructor, at the end of a full RefreshControls, and after a successful
        ''' Main_Save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Every method reads and writes screen state through this configuration: its Fields,
        ''' SpawnParameters, flags and CustomMethods.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' When ClientPriceID is set, any failed fetch or a result that is not exactly one row
        ''' raises ScreenDataException. The two cases differ only in the second flag. When the ID is
        ''' Nothing, the cached record is cleared, so callers must read it only when an ID is
        ''' present.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .ClientPriceID IsNot Nothing Then
                    Dim ci = APSV.DataLayer.ClientPrice.Get(.ClientPriceID)
                    If Not ci.Success Then
                        Throw New ScreenDataException(ci, False, False)
                    ElseIf Not ci.IsSingleRow Then
                        Throw New ScreenDataException(ci, True, False)
                    Else
                        SCREENDATA.CacheItem = ci
                    End If
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True
                ' On the first pass every field is cleared and the ID is taken from the spawn
                ' parameters. Later passes keep the current ID and selections, and skip every
                ' spawn-parameter default below.
                If Not _cfg.IsInitialised Then
                    .ClientPriceID = Nothing
                    .AssetTypeIDComboBox.SelectedValue = Nothing
                    .ClientIDComboBox.SelectedValue = Nothing
                    .HazardGroupIDComboBox.SelectedValue = Nothing
                    .InvoiceLineTypeIDComboBox.SelectedValue = Nothing
                    .SmartMeterGroupIDComboBox.SelectedValue = Nothing
                    .HasSmartMeterGroup = False
                    .AssetModelIDComboBox.SelectedValue = Nothing
                    .ClientPriceID = _cfg.SpawnParameters.ClientPriceID
                End If
                LoadScreenData()
                ' The abort flag is read after the record load. Events are switched back on before
                ' leaving, so suppression does not outlast this call, and IsDirty is left
                ' unchanged.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                'AssetTypeIDComboBox ComboBox data load
                SCREENDATA.AssetTypeIDComboBox_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
                ' Same pattern for each list: a failed fetch throws, otherwise the control is
                ' bound with the ID column as value and the name column as text.
                If Not SCREENDATA.AssetTypeIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.AssetTypeIDComboBox_CACHEITEM, False, False)
                Else
                    .AssetTypeIDComboBox.Initialize(SCREENDATA.AssetTypeIDComboBox_CACHEITEM.Data, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)
                End If
                If .ClientPriceID IsNot Nothing Then
                    .AssetTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientPrice.Fields.ASSETTYPEID, True)
                End If
                ' Spawn defaults apply only to a new record on its first load. For example, a new
                ' screen spawned with AssetTypeID 3 starts with type 3 selected.
                If .ClientPriceID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .AssetTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
                End If

                'ClientIDComboBox ComboBox data load
                SCREENDATA.ClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, .ClientPriceID Is Nothing, False, False, False, True, False, False, False, Nothing)
                ' The second argument to the client list fetch is True for a new record and False
                ' when editing, so the list query can differ between the two modes.
                If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM, False, False)
                Else
                    .ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
                End If
                If .ClientPriceID IsNot Nothing Then
                    .ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientPrice.Fields.CLIENTID, True)
                End If
                If .ClientPriceID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .ClientIDComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
                End If

                'HazardGroupIDComboBox ComboBox data load
                SCREENDATA.HazardGroupIDComboBox_CACHEITEM = APSV.DataLayer.HazardGroup.Get()
                If Not SCREENDATA.HazardGroupIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.HazardGroupIDComboBox_CACHEITEM, False, False)
                Else
                    .HazardGroupIDComboBox.Initialize(SCREENDATA.HazardGroupIDComboBox_CACHEITEM.Data, DAL.Silos.HazardGroup.Fields.HAZARDGROUPID, DAL.Silos.HazardGroup.Fields.HAZARDGROUPNAME)
                End If
                If .ClientPriceID IsNot Nothing Then
                    .HazardGroupIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientPrice.Fields.HAZARDGROUPID, True)
                End If
                If .ClientPriceID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .HazardGroupIDComboBox.SelectedValue = _cfg.SpawnParameters.HazardGroupID
                End If

                'InvoiceLineTypeIDComboBox ComboBox data load
                SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM = APSV.DataLayer.InvoiceLineType_SimpleList.Get(Nothing)
                If Not SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM, False, False)
                Else
                    .InvoiceLineTypeIDComboBox.Initialize(SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM.Data, DAL.Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPEID, DAL.Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPENAME)
                End If
                If .ClientPriceID IsNot Nothing Then
                    .InvoiceLineTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientPrice.Fields.INVOICELINETYPEID, True)
                End If
                If .ClientPriceID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .InvoiceLineTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.InvoiceLineTypeID
                End If
                ' For a new record with an invoice line type already selected, the custom
                ' selection-changed handler is called directly with a Nothing event argument. Its
                ' user message, if any, is shown.
                If Not .ClientPriceID.HasValue Then
                    If .InvoiceLineTypeIDComboBox.SelectedValue IsNot Nothing Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.InvoiceLineTypeIDComboBox_SelectedValueChanged(.InvoiceLineTypeIDComboBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If

                'SmartMeterGroupIDComboBox ComboBox data load
                SCREENDATA.SmartMeterGroupIDComboBox_CACHEITEM = APSV.DataLayer.SmartMeterGroup.Get()
                If Not SCREENDATA.SmartMeterGroupIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.SmartMeterGroupIDComboBox_CACHEITEM, False, False)
                Else
                    .SmartMeterGroupIDComboBox.Initialize(SCREENDATA.SmartMeterGroupIDComboBox_CACHEITEM.Data, DAL.Silos.SmartMeterGroup.Fields.SMARTMETERGROUPID, DAL.Silos.SmartMeterGroup.Fields.SMARTMETERGROUPNAME)
                End If
                If .ClientPriceID IsNot Nothing Then
                    .SmartMeterGroupIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientPrice.Fields.SMARTMETERGROUPID, True)
                End If
                If .ClientPriceID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .SmartMeterGroupIDComboBox.SelectedValue = _cfg.SpawnParameters.SmartMeterGroupID
                End If
                ' When editing, the smart meter flag is the value stored on the record.
                If .ClientPriceID IsNot Nothing Then
                    .HasSmartMeterGroup = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.ClientPrice.Fields.HASSMARTMETERGROUP, True)
                End If
                ' For a new record, the flag comes from the selected asset type's own row. For
                ' example, asset type 3 supplies AssetType 3's HASSMARTMETERGROUP value. With no
                ' type selected, the flag keeps its current value, which is False after the
                ' first-pass reset.
                If Not .ClientPriceID.HasValue Then
                    If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .HasSmartMeterGroup = APSV.DataLayer.AssetType.Get(.AssetTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.AssetType.Fields.HASSMARTMETERGROUP, True)
                    End If
                End If

                'AssetModelIDComboBox ComboBox data load
                If .AssetTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    SCREENDATA.AssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDComboBox.SelectedValue, .ClientPriceID Is Nothing)
                    If Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM, False, False)
                    Else
                        .AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                    End If
                Else
                    .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If
                If .ClientPriceID IsNot Nothing Then
                    .AssetModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientPrice.Fields.ASSETMODELID, True)
                End If
                If .ClientPriceID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .AssetModelIDComboBox.SelectedValue = _cfg.SpawnParameters.AssetModelID
                End If

                ' The selections above were made by code, not by the user, so the screen is marked
                ' clean once events are back on.
                WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Collects messages, shows them in one box joined by line breaks, and returns True only
        ''' when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
            End With
            Dim errors As New Generic.List(Of String)
            If errors.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
            Return errors.Count = 0
        End Function

        ''' <summary>
        ''' Passes the six selected values and the current ID, which is Nothing for a new record. On
        ''' success the returned ID replaces it, so the next save targets the same row.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim pr = APSV.DataLayer.ClientPrice.Save(
                     .AssetModelIDComboBox.SelectedValue,
                      .AssetTypeIDComboBox.SelectedValue,
                      .ClientIDComboBox.SelectedValue,
                      .ClientPriceID,
                      .HazardGroupIDComboBox.SelectedValue,
                      .InvoiceLineTypeIDComboBox.SelectedValue,
                      .SmartMeterGroupIDComboBox.SelectedValue
                )
                If pr.Success Then
                    .ClientPriceID = pr.ReturnValue
                    IsDirty = False
                Else
                    ' Only non-validation failures are logged with the file and method name. The
                    ' user sees the error message in every failure case.
                    If pr.IsNotValidation Then
                        My.Forms.MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPrice\ClientPrice.Editor\DataBinder.vb", "Main_Save")
                    End If
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied whether or not the save succeeded, so callers can react to a row version
                ' check after a failure.
                _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
                Return pr.Success
            End With
        End Function

        ''' <summary>
        ''' Deletes by the current ID. Returns True on success. On failure it logs non-validation
        ''' errors, always shows the message and returns False.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim pr = APSV.DataLayer.ClientPrice.Delete(_cfg.Fields.ClientPriceID, Nothing)
            If pr.Success Then
                Return True
            Else
                If pr.IsNotValidation Then
                    My.Forms.MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPrice\ClientPrice.Editor\DataBinder.vb", "Delete")
                End If
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
                Return False
            End If
        End Function
    End Class
End Namespace
'--- End of File -----------------------------------------------------------------------------------------------------
