Imports GALROREN.Common.Enums
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.eApsPayloads

Namespace SalesOrderLine_ForeignAssetDecisionReview.List
''' <summary>
''' Being a Module, its cache item properties are single shared values for the whole application, so
''' every screen using this filter panel reads and clears the same eight items.
''' </summary>
Module FILTER_PANEL_DATA
#Region "Properties"

''' <summary>
''' Each cache item records which cached list backs one filter combo box; IsValid uses its
''' CacheItemID for the data layer lookup and its ExpiryDateTime for the age check.
''' </summary>
Public Property ConsignmentClientID_CACHEITEM As Common.DAL.Framework.CacheItem
Public Property AssetTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
Public Property ForeignAssetDecisionID_CACHEITEM As Common.DAL.Framework.CacheItem
Public Property ForeignAssetDecisionByUID_CACHEITEM As Common.DAL.Framework.CacheItem
Public Property AssetModelID_CACHEITEM As Common.DAL.Framework.CacheItem
Public Property LocationID_CACHEITEM As Common.DAL.Framework.CacheItem
Public Property ServiceContractID_CACHEITEM As Common.DAL.Framework.CacheItem
Public Property AssetStatusID_CACHEITEM As Common.DAL.Framework.CacheItem

''' <summary>
''' Only filter combo boxes whose current permission is ReadOnly need a cached list; filters with
''' any other permission are skipped and never make this return False.
''' </summary>
Public Function IsValid(fields As Fields) As Boolean
' The checks stop at the first missing or stale list, so cache items checked later stay as they
' are until a later call reaches them.
If CType(fields.ConsignmentClientIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
	If ConsignmentClientID_CACHEITEM Is Nothing Then
		' A ReadOnly filter with no cache item fails at once, without asking the data layer.
		Return False
	ElseIf Not APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Now Then
		' Clearing the item makes every later call return False at the Nothing check until a new
		' cache item is assigned.
		ConsignmentClientID_CACHEITEM = Nothing
		' The test above fails when the data layer no longer holds the item's list or when the
		' expiry time has been reached; because it uses <=, an ExpiryDateTime of 10:00:00 checked
		' at exactly 10:00:00 already counts as stale.
		Return False
	End If
End If
' This block has the same three outcomes as the first one, with the list looked up in
' AssetType_SimpleList.
If CType(fields.AssetTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
	If AssetTypeID_CACHEITEM Is Nothing Then
		Return False
	ElseIf Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Now Then
		AssetTypeID_CACHEITEM = Nothing
		Return False
	End If
End If
' This list is looked up in ForeignAssetDecision rather than in a SimpleList class.
If CType(fields.ForeignAssetDecisionIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
	If ForeignAssetDecisionID_CACHEITEM Is Nothing Then
		Return False
	ElseIf Not APSV.DataLayer.ForeignAssetDecision.CacheExists(ForeignAssetDecisionID_CACHEITEM.CacheItemID) Or ForeignAssetDecisionID_CACHEITEM.ExpiryDateTime <= Now Then
		ForeignAssetDecisionID_CACHEITEM = Nothing
		Return False
	End If
End If
' The decision-by filter is validated against the DBUser_SimpleList cache.
If CType(fields.ForeignAssetDecisionByUIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
	If ForeignAssetDecisionByUID_CACHEITEM Is Nothing Then
		Return False
	ElseIf Not APSV.DataLayer.DBUser_SimpleList.CacheExists(ForeignAssetDecisionByUID_CACHEITEM.CacheItemID) Or ForeignAssetDecisionByUID_CACHEITEM.ExpiryDateTime <= Now Then
		ForeignAssetDecisionByUID_CACHEITEM = Nothing
		Return False
	End If
End If
If CType(fields.AssetModelIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
	If AssetModelID_CACHEITEM Is Nothing Then
		Return False
	ElseIf Not APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= Now Then
		AssetModelID_CACHEITEM = Nothing
		Return False
	End If
End If
' Location, and AssetStatus further down, are also looked up in data layer classes without the
' SimpleList suffix.
If CType(fields.LocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
	If LocationID_CACHEITEM Is Nothing Then
		Return False
	ElseIf Not APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Now Then
		LocationID_CACHEITEM = Nothing
		Return False
	End If
End If
' ServiceContract_SimpleList backs this filter; a contract filter that is not ReadOnly is skipped
' even if its cache item is Nothing.
If CType(fields.ServiceContractIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
	If ServiceContractID_CACHEITEM Is Nothing Then
		Return False
	ElseIf Not APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) Or ServiceContractID_CACHEITEM.ExpiryDateTime <= Now Then
		ServiceContractID_CACHEITEM = Nothing
		Return False
	End If
End If
' This is the last check, so a False here means the seven earlier filters either passed or were
' skipped for not being ReadOnly.
If CType(fields.AssetStatusIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
	If AssetStatusID_CACHEITEM Is Nothing Then
		Return False
	ElseIf Not APSV.DataLayer.AssetStatus.CacheExists(AssetStatusID_CACHEITEM.CacheItemID) Or AssetStatusID_CACHEITEM.ExpiryDateTime <= Now Then
		AssetStatusID_CACHEITEM = Nothing
		' After a False result, the items that are now Nothing are the ones needing a new list;
		' items still set either passed or were not checked yet.
		Return False
	End If
End If
' Reached only when every ReadOnly filter holds a cache item that still exists and has not
' expired.
Return True
End Function

#End Region 'Properties


#Region "Methods"


#End Region 'Methods

End Module
End Namespace
