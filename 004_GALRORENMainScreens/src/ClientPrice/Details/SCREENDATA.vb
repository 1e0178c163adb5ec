' Holds one shared cache handle for the client price screen. IsValid reports whether that handle
' is still usable, and clears it once it is stale.
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Extensions
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Controls
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Forms.Base

Namespace ClientPrice.Details
Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' Or evaluates both sides, so CacheExists runs even for an expired item. Either failure
        ' resets the handle to Nothing.
        If Not DataLayer.ClientPrice.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
