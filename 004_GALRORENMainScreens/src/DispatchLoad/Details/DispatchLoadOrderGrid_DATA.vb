Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework

Namespace DispatchLoad.Details
    ''' <summary>
    ''' Module members are shared, so these items are held once for the application and outlive any
    ''' single screen.
    ''' </summary>
    Friend Module DispatchLoadOrderGrid_DATA

#Region "CACHE ITEM - Populated with initial results upon screen load."
        Public Property CacheItem As CacheItem

#End Region

#Region "CACHE ITEM - Child lists of data"

#Region "CACHE ITEM - FK DispatchOrderID Combo List DATA"
        Public Property DispatchOrderID_CACHEITEM As CacheItem

#End Region

#End Region

#Region "CACHE ITEM - Data validation"
        'How do we know that cache is "dirty" and needs re-querying?
        '  1. Date/time has passed the cutoff expiry time
        '  2. Data in cache has changed - can be tested using the check SQL. If this test query returns <> cached data source, its
        '     know that there is a change and re-query to update. (e.g. A new record is added and will be brought back in the next pull).
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf Not Helpers.APSV.DataLayer.DispatchLoadOrder.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now()) <= 0 Then
                ' When the main item fails, the function returns before the combo item is looked
                ' at, so a stale combo item stays set.
                CacheItem = Nothing
                Return False
            End If

            'Validate any cache items assigned to combo box fields -----------------------------------------------------------------------------------------------------------------
            'NOTE! Only need to validate  data for lookups. Field (ComboBox) initialisation must be done EVERYTIME.
            '       Hence no population of comboboxes here like DropdownList tables.
            '       Only any cached values assigned specifically to comboboxes for lookups or FK id's for comboboxdropdown columns will be checked here.

#Region "DispatchOrderID"
            ' A combo item that is still Nothing does not make the grid invalid.
            If DispatchOrderID_CACHEITEM IsNot Nothing Then
                If Not Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheExists(DispatchOrderID_CACHEITEM.CacheItemID) Or Date.Compare(DispatchOrderID_CACHEITEM.ExpiryDateTime, Date.Now()) <= 0 Then
                    DispatchOrderID_CACHEITEM = Nothing
                    Return False
                End If
            End If
#End Region

            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------

            Return True

        End Function
#End Region

    End Module
End Namespace
