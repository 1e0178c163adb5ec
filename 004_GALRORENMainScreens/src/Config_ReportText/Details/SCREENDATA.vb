Imports GALROREN.Common.Helpers

Namespace Config_ReportText.Details
    ''' <summary>
    ''' The loaded Config row, shared by every instance of this screen. The binder opens it in a
    ''' With block, so SCREENDATA is one object rather than a module. Written after Config.Editor's
    ''' SCREENDATA.
    ''' </summary>
    Friend Class ReportTextScreenData

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' A missing or expired entry is dropped here so the next Refresh reloads it.
            If Not APSV.DataLayer.Config.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Class

    Friend Module ScreenDataModule
        Friend ReadOnly SCREENDATA As New ReportTextScreenData
    End Module
End Namespace
