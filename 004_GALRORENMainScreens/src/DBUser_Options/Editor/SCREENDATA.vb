' Shared module slots for the editor's cached options row and location list, both written by
' DataBinder. IsValid reports whether the cached data can still be used, and it clears whichever
' slot has expired or is gone from the data layer's cache.
Namespace DBUser_Options.Editor

    Friend Module SCREENDATA

#Region "CACHEITEMS"

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
        Public Property DefaultLocationIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

#End Region

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.DBUser_Options.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            ElseIf DefaultLocationIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not APSV.DataLayer.Location.CacheExists(DefaultLocationIDComboBox_CACHEITEM.CacheItemID) Or DefaultLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                DefaultLocationIDComboBox_CACHEITEM = Nothing
                Return False
            Else
                Return True
            End If

        End Function

    End Module

End Namespace
