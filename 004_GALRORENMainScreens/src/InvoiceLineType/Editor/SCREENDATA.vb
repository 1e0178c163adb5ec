' A VB Module holds one CacheItem shared by all its callers. IsValid reports whether that item
' still exists in the data layer and has not expired, and clears it when either check fails.
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace InvoiceLineType.Editor
Module SCREENDATA

    ''' <summary>
    ''' the unique data identifier for this instance
    ''' </summary>
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If Not DataLayer.InvoiceLineType.CacheExists(CacheItem.CacheItemID) Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then
            CacheItem = Nothing
            Return False
        End If
        Return True

    End Function
End Module
End Namespace
