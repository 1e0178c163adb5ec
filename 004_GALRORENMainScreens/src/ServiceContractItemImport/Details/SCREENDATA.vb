' Holds the cached data handles for the service contract record and for its valid and invalid
' import grids, plus the parameters used to open the screen. Each module keeps one shared
' CacheItem. Its IsValid drops that item once the data layer no longer has the cache or the expiry
' time has passed. SpawnParameters flags a spawn call as soon as a contract ID is assigned.
Imports GALROREN.Common.Helpers.APSV

Namespace ServiceContractItemImport.Details

    Module SCREENDATA
        Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            ' OrElse checks run left to right, so a Nothing item never reaches the CacheExists
            ' lookup; an expiry equal to the current time already counts as expired.
            If CacheItem Is Nothing OrElse
               Not DataLayer.ServiceContract.CacheExists(CacheItem.CacheItemID) OrElse
               CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' Clearing the shared property makes later calls fail fast on the Nothing check
                ' until a new cache item is assigned.
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module

    Module ServiceContractItem_ValidImportGrid_DATA
        Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing OrElse
               Not DataLayer.ServiceContractItem_ValidImport.CacheExists(CacheItem.CacheItemID) OrElse
               CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module

    Module ServiceContractItem_InvalidImportGrid_DATA
        Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing OrElse
               Not DataLayer.ServiceContractItem_InvalidImport.CacheExists(CacheItem.CacheItemID) OrElse
               CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ServiceContractID As Integer? = Nothing
        Public Property ServiceContractID As Integer?
            Get
                Return _ServiceContractID
            End Get
            Set(value As Integer?)
                _ServiceContractID = value
                ' Assigning Nothing leaves HasSpawnCallValue as it was, so this setter can switch
                ' the flag on but never back off.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
