' Holds one cached client row, shared by every instance of this editor because a module has a
' single copy. IsValid returns False, and clears CacheItem, when the row is Nothing, no longer in
' the data layer's cache, or past its expiry time.
Option Explicit On
Option Strict On

Imports GALROREN.Common.Helpers

Namespace ExcelImport_ClientAssetImport_TorviNo.Editor

    Friend Module SCREENDATA

#Region "Public Properties"

        Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing

#End Region

#Region "Determine Screen Data Validity"

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            If Not APSV.DataLayer.Client_ImportCount.CacheExists(CacheItem.CacheItemID) OrElse (CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

#End Region

    End Module

End Namespace
