' Holds the address editor's shared cache entry and reports whether it is still usable.
Imports GALROREN.Common.DAL.Framework

Namespace Address.Editor

    Module SCREENDATA

#Region " Data Container "

        Public Property CacheItem As CacheItem


#End Region

        Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.Address.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module

End Namespace
