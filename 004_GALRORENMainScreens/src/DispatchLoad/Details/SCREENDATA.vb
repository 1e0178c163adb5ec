Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework

Namespace DispatchLoad.Details

    ''' <summary>
    ''' Module members are shared, so there is one set of these cache items for the whole
    ''' application, not one per open screen.
    ''' </summary>
    Friend Module SCREENDATA

        'Populated with initial results upon screen load.
        Public Property CacheItem As CacheItem

        Public Property LoadTypeIDComboBox_CACHEITEM As CacheItem

        Public Property HaulierIDComboBox_CACHEITEM As CacheItem

        'How do we know that cache is "dirty" and needs re-querying?
        '  1. Date/time has passed the cutoff expiry time
        '  2. Data in cache has changed - can be tested using the check SQL. If this test query returns <> cached data source, its
        '     know that there is a change and re-query to update. (e.g. A new record is added and will be brought back in the next pull).
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf Not Helpers.APSV.DataLayer.DispatchLoad.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now()) <= 0 Then
                CacheItem = Nothing
                Return False
            End If

            'Validate any cache items assigned to combo box fields -----------------------------------------------------------------------------------------------------------------
            'NOTE! Only need to validate  data for lookups. Field (ComboBox) initialisation must be done EVERYTIME.
            '       Hence no population of comboboxes here like DropdownList tables.
            '       Only any cached values assigned specifically to comboboxes for lookups or FK id's for comboboxdropdown columns will be checked here.
            If LoadTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Helpers.APSV.DataLayer.LoadType.CacheExists(LoadTypeIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(LoadTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now()) <= 0 Then
                    ' Returning here leaves the haulier item unchecked and uncleared until the
                    ' next call.
                    LoadTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If HaulierIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Helpers.APSV.DataLayer.Haulier_ByDispatchLoadTypeID.CacheExists(HaulierIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(HaulierIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now()) <= 0 Then
                    HaulierIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            Return True

        End Function

    End Module

End Namespace
