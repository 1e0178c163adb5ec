' Keeps module-wide cache handles for the screen's data and its yes/no list, and checks they are
' still usable. The main item is required; the list item is optional.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace StocktakeStockLocation_StockCageComplete.Editor

Module SCREENDATA

    Public Property CacheItem As CacheItem = Nothing

#Region "Parent Screen"


#End Region

#Region "Child Screen"

    Public Property YNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing

#End Region

#Region ""

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' Or evaluates both sides; a missing or expired entry clears the handle, so the next call
        ' stops at the null check.
        If Not APSV.DataLayer.StocktakeStockLocation.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        If YNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
            ' Once cleared, this optional handle is skipped, so a later call can return True.
            If Not APSV.DataLayer.YNAnswer_YesNo.CacheExists(YNAnswerIDComboBox_CACHEITEM.CacheItemID) Or YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                YNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

#End Region

End Module
End Namespace
