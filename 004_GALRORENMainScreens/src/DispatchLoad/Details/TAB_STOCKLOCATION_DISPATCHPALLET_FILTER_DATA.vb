Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Security

Namespace DispatchLoad.Details
    ''' <summary>
    ''' Holds no main cache item; validity depends only on the filter combo list.
    ''' </summary>
    Friend Module TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA

#Region "CACHE ITEM - Child lists of data"

#Region "CACHE ITEM - FK DispatchToClientID Combo List DATA"
        Public Property DispatchToClientID_CACHEITEM As CacheItem

#End Region

#End Region

#Region "CACHE ITEM - Data validation"
        'How do we know that cache is "dirty" and needs re-querying?
        '  1. Date/time has passed the cutoff expiry time
        '  2. Data in cache has changed - can be tested using the check SQL. If this test query returns <> cached data source, its
        '     know that there is a change and re-query to update. (e.g. A new record is added and will be brought back in the next pull).
        Public Function IsValid(fields As Fields) As Boolean

            'Validate any cache items assigned to combo box fields -----------------------------------------------------------------------------------------------------------------
            'NOTE! Only need to validate  data for lookups. Field (ComboBox) initialisation must be done EVERYTIME.
            '       Hence no population of comboboxes here like DropdownList tables.
            '       Only any cached values assigned specifically to comboboxes for lookups or FK id's for comboboxdropdown columns will be checked here.

#Region "DispatchToClientID"

            ' Only checked when the user can edit the filter; with any other permission the item
            ' is ignored and the function returns True whatever its state.
            If fields.StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                ' Unlike the grid modules, a missing item fails here, so an editable filter always
                ' gets its list loaded.
                If DispatchToClientID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not Helpers.APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheExists(DispatchToClientID_CACHEITEM.CacheItemID) Or Date.Compare(DispatchToClientID_CACHEITEM.ExpiryDateTime, Date.Now()) <= 0 Then
                    ' An expiry equal to now counts as stale; clearing forces the list to reload.
                    DispatchToClientID_CACHEITEM = Nothing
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
