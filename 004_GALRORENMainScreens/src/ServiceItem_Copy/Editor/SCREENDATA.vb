' Keeps the screen's two cached data items as module-level state, shared by every open instance of
' this editor, and tells whether they are still usable.
Namespace ServiceItem_Copy.Editor
    Module SCREENDATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
        Public Property FromServiceContractIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        ' The security group the screen's permission check names; its controls use the same group.
        Public Const SecurityContextName As String = "Service Contracts"

        ''' <summary>
        ''' A missing contract item gives False; one removed from the cache or expired at or before
        ''' now is cleared and gives False. The combo item is checked only when present and is
        ''' cleared the same way.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheExists(CacheItem.CacheItemID) Or
               CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            ElseIf FromServiceContractIDComboBox_CACHEITEM IsNot Nothing AndAlso
               (Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(FromServiceContractIDComboBox_CACHEITEM.CacheItemID) Or
               FromServiceContractIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                FromServiceContractIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            Return True

        End Function

    End Module
End Namespace
