' Keeps shared cache handles for the sales order editor: one for the order record itself and one
' for each combo box's lookup list, with IsValid checking that they are all still live. IsValid
' fails if the order's cache item is Nothing, is no longer present in its data-layer cache, or has
' expired. It also fails if any combo box cache item that is set has vanished or expired, and it
' clears that property to Nothing before returning. SpawnParameters holds the two flags of the
' screen framework's spawn interface, both starting as False.
Namespace SalesOrder.Editor

    Module SCREENDATA

#Region " SCREEN ACCESS PROPERTIES ---------------------------------------------------------------- "

        ''' <summary>
        ''' Unlike the combo box entries, leaving this as Nothing makes IsValid return False, so it
        ''' must be set before the screen counts as valid.
        ''' </summary>
        Public Property CacheItem() As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Each combo box entry is checked against its own data-layer cache. The consignment,
        ''' originator and repatriated-from entries all check against Client_SimpleList.
        ''' </summary>
        Public Property ConsignmentClientIDComboBox_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem

        Public Property LocationIDComboBox_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem

        Public Property OriginatorClientIDComboBox_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem

        Public Property RepatriatedFromClientIDComboBox_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem

        Public Property SalesOrderTypeIDComboBox_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem

        Public Property ClientInvoiceGroupIDComboBox_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem

        Public Property ClientInvoiceGroupTypeIDComboBox_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem

        Public Property CollectionAddressIDComboBox_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem

#End Region

#Region " ISVALID ---------------------------------------------------------------- "

        ''' <summary>
        ''' Checks run in a fixed order and stop at the first failure. Only the first stale entry is
        ''' set to Nothing in a call, and any later stale ones stay set until a later call reaches
        ''' them.
        ''' </summary>
        Public Function IsValid() As Boolean

            ' Check CacheItem State
            If CacheItem Is Nothing Then Return False
            ' Or does not short-circuit, so CacheExists runs even when the entry has already
            ' expired. Expiry equal to the current time counts as expired: if ExpiryDateTime and
            ' Date.Now are both 10:00:00, Date.Compare returns 0 and the check fails.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) Or
                Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                ' Setting the property to Nothing means later calls fail at the Nothing check
                ' without querying the data layer again.
                CacheItem = Nothing
                Return False
            End If

            ' Check All ComboBox CacheItem Object State(s)

            If Not ConsignmentClientIDComboBox_CACHEITEM Is Nothing Then
                ' A combo box entry that was never set is skipped. Only an entry that exists but
                ' is stale makes validation fail.
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientIDComboBox_CACHEITEM.CacheItemID) Or
                    Date.Compare(ConsignmentClientIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ConsignmentClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If Not LocationIDComboBox_CACHEITEM Is Nothing Then
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) Or
                    Date.Compare(LocationIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    LocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If Not OriginatorClientIDComboBox_CACHEITEM Is Nothing Then
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(OriginatorClientIDComboBox_CACHEITEM.CacheItemID) Or
                    Date.Compare(OriginatorClientIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    OriginatorClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If Not RepatriatedFromClientIDComboBox_CACHEITEM Is Nothing Then
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(RepatriatedFromClientIDComboBox_CACHEITEM.CacheItemID) Or
                    Date.Compare(RepatriatedFromClientIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    RepatriatedFromClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If Not SalesOrderTypeIDComboBox_CACHEITEM Is Nothing Then
                If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderType.CacheExists(SalesOrderTypeIDComboBox_CACHEITEM.CacheItemID) Or
                    Date.Compare(SalesOrderTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    SalesOrderTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If Not ClientInvoiceGroupIDComboBox_CACHEITEM Is Nothing Then
                If Not GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheExists(ClientInvoiceGroupIDComboBox_CACHEITEM.CacheItemID) Or
                    Date.Compare(ClientInvoiceGroupIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If Not ClientInvoiceGroupTypeIDComboBox_CACHEITEM Is Nothing Then
                If Not GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroupType.CacheExists(ClientInvoiceGroupTypeIDComboBox_CACHEITEM.CacheItemID) Or
                    Date.Compare(ClientInvoiceGroupTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If Not CollectionAddressIDComboBox_CACHEITEM Is Nothing Then
                ' The collection address list is looked up in the Address_BySalesOrderID cache,
                ' not in a general address cache.
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheExists(CollectionAddressIDComboBox_CACHEITEM.CacheItemID) Or
                    Date.Compare(CollectionAddressIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    CollectionAddressIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Return Valid
            Return True

        End Function

#End Region

    End Module

    ''' <summary>
    ''' Carries spawn state for this screen through the RalnoRo WinForms ISpawnParameters interface.
    ''' Its only contents are the two flags below.
    ''' </summary>
    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary> 
        '''   Used to Determine if the Screen has been spawned via the LoadScreen Method
        '''   Typically this occurs when another screen is instructed to load/spawn the current screen via the LoadScreen(Of SCREEN)()
        ''' </summary>
        ''' <remarks>This property is part of the [ISpawnParameters] Interface</remarks>
        Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        ''' <summary> 
        '''   Used to Determine if the Screen has any Visible Filters
        ''' </summary>
        ''' <remarks>This property is part of the [ISpawnParameters] Interface</remarks>
        Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Sets both flags to False up front, so a new instance reports that it was not spawned and
        ''' has no visible filters until a caller changes them.
        ''' </summary>
        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub

    End Class

End Namespace
