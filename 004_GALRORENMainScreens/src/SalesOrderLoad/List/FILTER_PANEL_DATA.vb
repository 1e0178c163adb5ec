Imports GALROREN.Common

Namespace SalesOrderLoad.List
	''' <summary>
	''' CACHED SNAPSHOTS BEHIND EACH FILTER COMBO BOX ON THE PANEL.
	''' </summary>
	Module FILTER_PANEL_DATA
		Public Property FilterSalesOrderLoadStatusID_CACHEITEM As Common.DAL.Framework.CacheItem
		Public Property LoadTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
		Public Property HaulierTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
		Public Property HaulierID_CACHEITEM As Common.DAL.Framework.CacheItem
		Public Property FilterConsignmentClientID_CACHEITEM As Common.DAL.Framework.CacheItem

		''' <summary>
		''' TRUE ONLY WHEN EVERY FILTER THAT IS NOT HIDDEN HOLDS A SNAPSHOT THAT STILL EXISTS AND
		''' HAS NOT EXPIRED, WITH EXPIRY AT NOW COUNTING AS EXPIRED. A HIDDEN FILTER IS SKIPPED EVEN
		''' WHEN ITS ITEM IS NOTHING, SO ALL HIDDEN GIVES TRUE.
		''' </summary>
		Public Function IsValid(panelFields As Fields) As Boolean
			' CHECKS RUN IN THIS ORDER AND STOP AT THE FIRST FAILURE, SO ONLY THAT FILTER'S STALE
			' ITEM IS CLEARED AND LATER ONES ARE LEFT AS THEY ARE.
			If panelFields.FilterSalesOrderLoadStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden Then
				' DO NOTHING
			Else
				' IF FilterSalesOrderLoadStatusID_CACHEITEM IS NOTHING THEN
				If FilterSalesOrderLoadStatusID_CACHEITEM Is Nothing Then
					Return False
				End If

				' IF ANY DATA HAS BEEN DELETED FROM THE CACHED SNAPSHOT THEN
				If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoadStatus.CacheExists(FilterSalesOrderLoadStatusID_CACHEITEM.CacheItemID) Or FilterSalesOrderLoadStatusID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
					' CLEARED SO THE NEXT CALL FAILS AT THE NOTHING CHECK WITHOUT ASKING THE DATA
					' LAYER AGAIN.
					FilterSalesOrderLoadStatusID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If panelFields.LoadTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden Then
				' DO NOTHING
			Else
				' IF LoadTypeID_CACHEITEM IS NOTHING THEN
				If LoadTypeID_CACHEITEM Is Nothing Then
					Return False
				End If

				' IF ANY DATA HAS BEEN DELETED FROM THE CACHED SNAPSHOT THEN
				If Not GALROREN.Common.Helpers.APSV.DataLayer.LoadType.CacheExists(LoadTypeID_CACHEITEM.CacheItemID) Or LoadTypeID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
					LoadTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If panelFields.HaulierTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden Then
				' DO NOTHING
			Else
				' IF HaulierTypeID_CACHEITEM IS NOTHING THEN
				If HaulierTypeID_CACHEITEM Is Nothing Then
					Return False
				End If

				' IF ANY DATA HAS BEEN DELETED FROM THE CACHED SNAPSHOT THEN
				If Not GALROREN.Common.Helpers.APSV.DataLayer.HaulierType.CacheExists(HaulierTypeID_CACHEITEM.CacheItemID) Or HaulierTypeID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
					HaulierTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If panelFields.HaulierIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden Then
				' DO NOTHING
			Else
				' IF HaulierID_CACHEITEM IS NOTHING THEN
				If HaulierID_CACHEITEM Is Nothing Then
					Return False
				End If

				' IF ANY DATA HAS BEEN DELETED FROM THE CACHED SNAPSHOT THEN
				If Not GALROREN.Common.Helpers.APSV.DataLayer.Haulier.CacheExists(HaulierID_CACHEITEM.CacheItemID) Or HaulierID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
					HaulierID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If panelFields.FilterConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden Then
				' DO NOTHING
			Else
				' IF FilterConsignmentClientID_CACHEITEM IS NOTHING THEN
				If FilterConsignmentClientID_CACHEITEM Is Nothing Then
					Return False
				End If

				' IF ANY DATA HAS BEEN DELETED FROM THE CACHED SNAPSHOT THEN
				If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(FilterConsignmentClientID_CACHEITEM.CacheItemID) Or FilterConsignmentClientID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then
					FilterConsignmentClientID_CACHEITEM = Nothing
					Return False
				End If
			End If


			Return True
		End Function
	End Module
End Namespace
