' Keeps the list grid's cache entry in one shared module property and checks whether it may still
' be reused.
Imports GALROREN.Common.Enums
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.eApsPayloads

Namespace SalesOrderLine_ForeignAssetDecisionReview.List
Module Grid_DATA
#Region "Properties"

Public Property CacheItem As Common.DAL.Framework.CacheItem

Public Function IsValid() As Boolean
If CacheItem Is Nothing Then
	Return False
ElseIf Not APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Now Then
	CacheItem = Nothing
	Return False
Else
	Return True
End If
End Function

#End Region 'Properties


#Region "Methods"


#End Region 'Methods

End Module
End Namespace
