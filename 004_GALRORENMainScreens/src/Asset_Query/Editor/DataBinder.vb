' Fills the asset query editor's fields from one cached asset row, looked up by the asset ID held
' in the screen configuration. RefreshControls drives the flow: on the first pass it clears every
' field and takes the asset ID from the spawn parameters. It then calls LoadScreenData, which
' fetches the row into SCREENDATA.CacheItem, and copies each column of that row into its matching
' field. Event suppression on WFSV is switched on for the whole refresh and switched off again on
' every exit path, so handlers do not react to values set here. IsDirty is cleared once the fields
' match the loaded data.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Filters
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Screens
Imports GALROREN.Common.Structures
Namespace Asset_Query.Editor
    Public Class DataBinder
#Region "Private fields"
        ''' <summary>
        ''' Set once by the constructor and read by every method here for the fields, initialisation
        ''' state, spawn parameters, abort flag and custom methods.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region
#Region "Public fields"
        ''' <summary>
        ''' Starts False and is reset to False at the end of each completed RefreshControls, so it
        ''' marks edits made after the last refresh; nothing in this class sets it True.
        ''' </summary>
        Public Property IsDirty As Boolean = False
#End Region
#Region "Constructors"
        ''' <summary>
        ''' Needs a Configuration whose Fields object is ready, since both refresh methods read
        ''' _cfg.Fields without a null check.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub
#End Region
#Region "Private Methods"
        ''' <summary>
        '''   Populates the SCREENDATA object. If AssetID is not populated on the screen, SCREENDATA.CacheItem will be
        '''   set to Nothing
        ''' </summary>
        Private Sub LoadScreenData()
            Dim fld As Fields = _cfg.Fields
            ' With no asset ID the cache is cleared instead of queried, so an empty screen never
            ' shows a row left over from an earlier asset.
            If fld.AssetID IsNot Nothing 
                ' The query is keyed only on the current asset ID; success and row count are
                ' checked before the result is stored, so SCREENDATA.CacheItem only ever holds a
                ' successful single-row result or Nothing.
                Dim ci As Common.DAL.Framework.CacheItem = APSV.DataLayer.Asset_Query.[Get](fld.AssetID)
                ' A failed query and a result that is not exactly one row both raise
                ' ScreenDataException with the cache item; the first flag tells the two cases
                ' apart (False for failure, True for a wrong row count).
                If Not ci.Success Then
                    Throw New ScreenDataException(ci, False, False)
                ElseIf Not ci.IsSingleRow Then
                    Throw New ScreenDataException(ci, True, False)
                End If
                ' RefreshControls reads every displayed value from this stored item rather than
                ' querying again per field.
                SCREENDATA.CacheItem = ci
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End Sub
#End Region
#Region "Public Methods"
        ''' <summary>
        ''' Must run after the form has its configuration; it can be called again to redisplay the
        ''' current asset, and only the first call (while IsInitialised is False) resets the fields.
        ''' </summary>
        Public Sub RefreshControls()
            Dim fld As Fields = _cfg.Fields
            ' Switched on before any field is written, so programmatic assignments below do not
            ' trigger change or validation handlers; every path out of this method switches it off
            ' again.
            WFSV.IsSuppressEvents = True
            ' First-time setup blanks every field so no designer or earlier value survives, then
            ' seeds AssetID from the spawn parameters; for example, a screen opened with AssetID
            ' 42 clears all fields and then loads asset 42.
            If _cfg.IsInitialised = False Then
                fld.AssetID = Nothing
                fld.SearchTextBox.Value = Nothing
                fld.AssetMatchTypeTrafficLightID = Nothing
                fld.IsConveyor = False
                fld.IsInStock = False
                fld.IsNotConveyor = False
                fld.SalesOrderLineID = Nothing
                fld.TrafficLightID = Nothing
                fld.AssetMatchTypeNameTextBox.Value = Nothing
                fld.AssetSerialNoTextBox.Value = Nothing
                fld.AssetStatusNameTextBox.Value = Nothing
                fld.CompositeOwnerClientNameTextBox.Value = Nothing
                fld.ConsignmentClientNameTextBox.Value = Nothing
                fld.DispatchOrderNoTextBox.Value = Nothing
                fld.InStockHandlingUnitStockLocationNameTextBox.Value = Nothing
                fld.InStockStockLocationFullNameTextBox.Value = Nothing
                fld.InStockStockLocationStockLocationNameTextBox.Value = Nothing
                fld.LocationNameTextBox.Value = Nothing
                fld.ModelGroupNameTextBox.Value = Nothing
                fld.ReturnReasonNameTextBox.Value = Nothing
                fld.SalesOrderNoTextBox.Value = Nothing
                fld.ServiceContractFullNameTextBox.Value = Nothing
                ' Assigned after the clearing so the cleared value of AssetID at the top of the
                ' block does not overwrite the spawned ID.
                fld.AssetID = _cfg.SpawnParameters.AssetID
            End If
            ' If loading throws, the suppression flag is restored before the exception is rethrown
            ' unchanged, so a failed load does not leave the whole form ignoring events.
            Try
                LoadScreenData()
            Catch
                WFSV.IsSuppressEvents = False
                Throw
            End Try
            ' Checked after loading so the configuration can ask for the screen to close; the
            ' method returns with events re-enabled and leaves IsDirty and the field values as
            ' they were.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Return
            End If
            ' When no asset is selected but search text is present, the search validation logic
            ' runs as if the text box had been validated, passing Nothing for the event arguments;
            ' its result is kept on the configuration and any user message is shown with an OK
            ' box.
            If fld.AssetID Is Nothing AndAlso fld.SearchTextBox.Value IsNot Nothing Then 
                _cfg.CustomMethodResult = _cfg.CustomMethods.SearchTextBox_Validated(fld.SearchTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then
                    Call MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If
            ' From here each field is copied from the cached row only when an asset ID is present;
            ' with no asset ID the field keeps its current value, which after a first refresh is
            ' the cleared value, so an empty screen stays blank.
            If fld.AssetID IsNot Nothing Then 
                fld.AssetMatchTypeTrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Asset_Query.Fields.ASSETMATCHTYPETRAFFICLIGHTID, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.AssetMatchTypeTrafficLightID = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of Integer?)(Silos.Asset_Query.Fields.ASSETMATCHTYPETRAFFICLIGHTID, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                ' The three flags are read as non-nullable Boolean, unlike the ID columns, which
                ' are read as Integer? so a missing value can come through as Nothing.
                fld.IsConveyor = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Asset_Query.Fields.ISCONVEYOR, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.IsConveyor = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of Boolean)(Silos.Asset_Query.Fields.ISCONVEYOR, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.IsInStock = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Asset_Query.Fields.ISINSTOCK, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.IsInStock = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of Boolean)(Silos.Asset_Query.Fields.ISINSTOCK, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.IsNotConveyor = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Asset_Query.Fields.ISNOTCONVEYOR, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.IsNotConveyor = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of Boolean)(Silos.Asset_Query.Fields.ISNOTCONVEYOR, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.SalesOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Asset_Query.Fields.SALESORDERLINEID, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.SalesOrderLineID = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of Integer?)(Silos.Asset_Query.Fields.SALESORDERLINEID, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Asset_Query.Fields.TRAFFICLIGHTID, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.TrafficLightID = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of Integer?)(Silos.Asset_Query.Fields.TRAFFICLIGHTID, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.AssetMatchTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.ASSETMATCHTYPENAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.AssetMatchTypeNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.ASSETMATCHTYPENAME, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.ASSETSERIALNO, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.AssetSerialNoTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.ASSETSERIALNO, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.AssetStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.ASSETSTATUSNAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.AssetStatusNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.ASSETSTATUSNAME, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.CompositeOwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.COMPOSITEOWNERCLIENTNAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.CompositeOwnerClientNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.COMPOSITEOWNERCLIENTNAME, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.CONSIGNMENTCLIENTNAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.ConsignmentClientNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.CONSIGNMENTCLIENTNAME, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                ' The dispatch order number is read as Integer? and then placed into a text box
                ' value, so an empty column leaves the box empty.
                fld.DispatchOrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Asset_Query.Fields.DISPATCHORDERNO, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.DispatchOrderNoTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of Integer?)(Silos.Asset_Query.Fields.DISPATCHORDERNO, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.InStockHandlingUnitStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.InStockHandlingUnitStockLocationNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.InStockStockLocationFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.INSTOCKSTOCKLOCATIONFULLNAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.InStockStockLocationFullNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.INSTOCKSTOCKLOCATIONFULLNAME, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.InStockStockLocationStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.InStockStockLocationStockLocationNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.LOCATIONNAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.LocationNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.LOCATIONNAME, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.ModelGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.MODELGROUPNAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.ModelGroupNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.MODELGROUPNAME, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.ReturnReasonNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.RETURNREASONNAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.ReturnReasonNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.RETURNREASONNAME, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                ' The sales order number is read the same way as the dispatch order number, as
                ' Integer? into a text box value.
                fld.SalesOrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Asset_Query.Fields.SALESORDERNO, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.SalesOrderNoTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of Integer?)(Silos.Asset_Query.Fields.SALESORDERNO, True)
            End If
            If fld.AssetID IsNot Nothing Then 
                fld.ServiceContractFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Asset_Query.Fields.SERVICECONTRACTFULLNAME, True)
            End If
            If fld.AssetID Is Nothing AndAlso fld.AssetID IsNot Nothing 
                fld.ServiceContractFullNameTextBox.Value = APSV.DataLayer.Asset_Query.[Get](fld.AssetID).GetSingleValue(Of String)(Silos.Asset_Query.Fields.SERVICECONTRACTFULLNAME, True)
            End If
            ' Events are re-enabled only after all fields are written, and IsDirty is cleared
            ' because the displayed values now match the cached row; for example, a user edit made
            ' before a refresh no longer counts as a pending change afterwards.
            WFSV.IsSuppressEvents = False
            IsDirty = False
        End Sub
        ''' <summary>
        '''   Sets control values which cannot be automatically determined.
        ''' </summary>
        Public Sub SetControlInitialValues()
        End Sub
#End Region
    End Class
End Namespace
