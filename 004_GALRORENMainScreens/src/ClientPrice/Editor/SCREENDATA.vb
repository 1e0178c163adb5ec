' Keeps process-wide cache handles for the client price editor: one for the screen's main data and
' one for each of the six combo box lists, all held in module-level properties. IsValid decides
' whether those handles can still be reused. It asks the matching data layer class whether each
' cache entry still exists and compares the entry's expiry time with the local clock. The first
' failed check clears that handle and returns False at once, so later handles are not examined on
' that call.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms

Namespace ClientPrice.Editor

''' <summary>
''' Because this is a Module, its properties act as shared static state, and every caller in the
''' assembly reads and overwrites the same handles.
''' </summary>
Friend Module SCREENDATA

    ''' <summary>
    ''' Handle for the main client price cache. When it is Nothing, IsValid fails immediately,
    ''' whatever the combo box handles hold.
    ''' </summary>
    Public Property CacheItem() As CacheItem
    Public Property AssetTypeIDComboBox_CACHEITEM() As CacheItem
    Public Property ClientIDComboBox_CACHEITEM() As CacheItem
    Public Property HazardGroupIDComboBox_CACHEITEM() As CacheItem
    Public Property InvoiceLineTypeIDComboBox_CACHEITEM() As CacheItem
    Public Property SmartMeterGroupIDComboBox_CACHEITEM() As CacheItem
    Public Property AssetModelIDComboBox_CACHEITEM() As CacheItem

    ' Is CACHEITEM Available & Still Fresh?
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' --------------------------------------------------------------------------
        '3. Is Cache still Available?
        ' --------------------------------------------------------------------------
        If Not APSV.DataLayer.ClientPrice.CacheExists(CacheItem.CacheItemID) = True OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the handle makes the next call fail at the first Nothing check instead of
            ' querying the data layer again.
            CacheItem = Nothing
            Return False
        End If
        ' --------------------------------------------------------------------------


        ' --------------------------------------------------------------------------
        '4. Is Cache AssetTypeIDComboBox_CACHEITEM still Available?
        ' --------------------------------------------------------------------------
        If AssetTypeIDComboBox_CACHEITEM IsNot Nothing Then
            ' Each list is checked against its own data layer class, so a handle must come from
            ' that same class for its CacheItemID to be found.
            If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeIDComboBox_CACHEITEM.CacheItemID) = True OrElse AssetTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' --------------------------------------------------------------------------

        ' --------------------------------------------------------------------------
        '5. Is Cache ClientIDComboBox_CACHEITEM still Available?
        ' --------------------------------------------------------------------------
        If ClientIDComboBox_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) = True OrElse ClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' --------------------------------------------------------------------------

        ' --------------------------------------------------------------------------
        '6. Is Cache HazardGroupIDComboBox_CACHEITEM still Available?
        ' --------------------------------------------------------------------------
        If HazardGroupIDComboBox_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.HazardGroup.CacheExists(HazardGroupIDComboBox_CACHEITEM.CacheItemID) = True OrElse HazardGroupIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                HazardGroupIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' --------------------------------------------------------------------------

        ' --------------------------------------------------------------------------
        '7. Is Cache InvoiceLineTypeIDComboBox_CACHEITEM still Available?
        ' --------------------------------------------------------------------------
        If InvoiceLineTypeIDComboBox_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.InvoiceLineType_SimpleList.CacheExists(InvoiceLineTypeIDComboBox_CACHEITEM.CacheItemID) = True OrElse InvoiceLineTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                InvoiceLineTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' --------------------------------------------------------------------------

        ' --------------------------------------------------------------------------
        '8. Is Cache SmartMeterGroupIDComboBox_CACHEITEM still Available?
        ' --------------------------------------------------------------------------
        If SmartMeterGroupIDComboBox_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.SmartMeterGroup.CacheExists(SmartMeterGroupIDComboBox_CACHEITEM.CacheItemID) = True OrElse SmartMeterGroupIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SmartMeterGroupIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' --------------------------------------------------------------------------

        ' --------------------------------------------------------------------------
        '9. Is Cache AssetModelIDComboBox_CACHEITEM still Available?
        ' --------------------------------------------------------------------------
        If AssetModelIDComboBox_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelIDComboBox_CACHEITEM.CacheItemID) = True OrElse AssetModelIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetModelIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' --------------------------------------------------------------------------

        ' All Check Passed, CACHE is OK
        Return True

    End Function

End Module
End Namespace
