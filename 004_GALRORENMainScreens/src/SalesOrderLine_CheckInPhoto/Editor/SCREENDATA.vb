' Keeps one shared cache entry for this editor screen and checks whether it can still be used, and
' defines spawn parameters whose two flags default to False.
Imports GALROREN.Common.Helpers
Imports SERV = GALROREN.Common.Services
Imports DAL = GALROREN.Common.DAL
Imports CTL = GALROREN.Common.Controls

Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_CheckInPhoto.Editor

    Module SCREENDATA

        Public Property CacheItem As DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' The entry fails if the data layer no longer has it or its expiry is not later than
            ' now.
            If APSV.DataLayer.SalesOrderLine.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                ' Clearing it makes later calls fail at the Nothing check until a new entry is
                ' assigned.
                CacheItem = Nothing

                Return False
            End If

            Return True
        End Function

    End Module

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
