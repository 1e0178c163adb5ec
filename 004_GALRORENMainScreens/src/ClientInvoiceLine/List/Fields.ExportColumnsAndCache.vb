' Holds the grid column objects for the client invoice line list grid and its export grid, and
' checks whether each grid's cached data can still be used. Two structures act as static
' registries: each column is a Shared GridColumn behind a plain get/set property, so a column
' assigned anywhere is seen by every Fields instance and by any other code in the assembly that
' reads it. Two modules each keep one CacheItem and expose IsValid, which checks that item against
' the data layer and its expiry time and discards it once it is stale. The column slots start as
' Nothing, so they must be assigned before anything reads them.
Imports GALROREN.Common
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Interfaces

Namespace ClientInvoiceLine.List


    Partial Public Class Fields
        Implements IFields

        Partial Friend Structure Grid_Columns


            ''' <summary>
            ''' Grid_Columns is declared Partial, so these members combine with any other
            ''' declaration of the same structure inside Fields. Every member is Shared, so the
            ''' structure never needs an instance. Each column has a single value for the whole
            ''' application domain, and that value stays Nothing until some code assigns it.
            ''' </summary>
            Private Shared _ProcessedDateTime As GridColumn
            ''' <summary>
            ''' Pass-through accessor: the getter returns the backing field as it is, and the setter
            ''' stores any value, including Nothing, with no checks and no notification. Every
            ''' property in both structures follows this same pattern.
            ''' </summary>
            Public Shared Property ProcessedDateTime() As GridColumn
                Get
                    Return _ProcessedDateTime
                End Get
                Set(ByVal value As GridColumn)
                    _ProcessedDateTime = value
                End Set
            End Property


            ''' <summary>
            ''' Separator entries are stored exactly like data columns. The numeric suffix is part
            ''' of the name, and callers must match it exactly to reach this slot.
            ''' </summary>
            Private Shared _PreSeparator136168 As GridColumn
            Public Shared Property PreSeparator136168() As GridColumn
                Get
                    Return _PreSeparator136168
                End Get
                Set(ByVal value As GridColumn)
                    _PreSeparator136168 = value
                End Set
            End Property


            ''' <summary>
            ''' This property and ProcessedDateTime have the same names as members of
            ''' ClientInvoiceLine_ExportGrid_Columns. Each structure still has its own backing
            ''' field, so assigning one leaves the other unchanged. Callers pick the slot they mean
            ''' by qualifying the property with the structure name.
            ''' </summary>
            Private Shared _ClientInvoiceLineStatusName As GridColumn
            Public Shared Property ClientInvoiceLineStatusName() As GridColumn
                Get
                    Return _ClientInvoiceLineStatusName
                End Get
                Set(ByVal value As GridColumn)
                    _ClientInvoiceLineStatusName = value
                End Set
            End Property


            ''' <summary>
            ''' Held as a plain GridColumn like the others. Nothing here marks it as a button
            ''' column, so any button behaviour comes from the GridColumn object that is assigned to
            ''' it.
            ''' </summary>
            Private Shared _GridDropdownButton As GridColumn
            Public Shared Property GridDropdownButton() As GridColumn
                Get
                    Return _GridDropdownButton
                End Get
                Set(ByVal value As GridColumn)
                    _GridDropdownButton = value
                End Set
            End Property

        End Structure

        ''' <summary>
        ''' Registry for the export grid, using the same shared get/set pattern as Grid_Columns. Its
        ''' members include upper-case COLUMN_ status and error entries, ID entries, display-name
        ''' and reference entries, date and count entries, and separator entries. The order in which
        ''' the properties are declared is not used by this code, so reordering them changes
        ''' nothing; only the assigned GridColumn objects matter.
        ''' </summary>
        Friend Structure ClientInvoiceLine_ExportGrid_Columns


            ''' <summary>
            ''' The COLUMN_ entries are ordinary shared slots, like every other member. This code
            ''' gives them no special handling, so whatever they show depends entirely on the
            ''' GridColumn objects assigned to them.
            ''' </summary>
            Private Shared _COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_ISVALID() As GridColumn
                Get
                    Return _COLUMN_ISVALID
                End Get
                Set(ByVal value As GridColumn)
                    _COLUMN_ISVALID = value
                End Set
            End Property


            Private Shared _COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_HASCHANGED() As GridColumn
                Get
                    Return _COLUMN_HASCHANGED
                End Get
                Set(ByVal value As GridColumn)
                    _COLUMN_HASCHANGED = value
                End Set
            End Property


            Private Shared _COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ISDELETED() As GridColumn
                Get
                    Return _COLUMN_ISDELETED
                End Get
                Set(ByVal value As GridColumn)
                    _COLUMN_ISDELETED = value
                End Set
            End Property


            Private Shared _COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORFLAG() As GridColumn
                Get
                    Return _COLUMN_ERRORFLAG
                End Get
                Set(ByVal value As GridColumn)
                    _COLUMN_ERRORFLAG = value
                End Set
            End Property


            Private Shared _COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON() As GridColumn
                Get
                    Return _COLUMN_ERRORBUTTON
                End Get
                Set(ByVal value As GridColumn)
                    _COLUMN_ERRORBUTTON = value
                End Set
            End Property


            Private Shared _COLUMN_ERRORTEXT As GridColumn
            Public Shared Property COLUMN_ERRORTEXT() As GridColumn
                Get
                    Return _COLUMN_ERRORTEXT
                End Get
                Set(ByVal value As GridColumn)
                    _COLUMN_ERRORTEXT = value
                End Set
            End Property


            ''' <summary>
            ''' ID columns such as this one exist beside matching name columns further down, for
            ''' example AssetModelID and AssetModelName. Each is a separate slot, and nothing here
            ''' keeps the two members of a pair consistent with each other.
            ''' </summary>
            Private Shared _AssetModelID As GridColumn
            Public Shared Property AssetModelID() As GridColumn
                Get
                    Return _AssetModelID
                End Get
                Set(ByVal value As GridColumn)
                    _AssetModelID = value
                End Set
            End Property


            Private Shared _AssetTypeID As GridColumn
            Public Shared Property AssetTypeID() As GridColumn
                Get
                    Return _AssetTypeID
                End Get
                Set(ByVal value As GridColumn)
                    _AssetTypeID = value
                End Set
            End Property


            Private Shared _ClientID As GridColumn
            Public Shared Property ClientID() As GridColumn
                Get
                    Return _ClientID
                End Get
                Set(ByVal value As GridColumn)
                    _ClientID = value
                End Set
            End Property


            Private Shared _ClientInvoiceGroupID As GridColumn
            Public Shared Property ClientInvoiceGroupID() As GridColumn
                Get
                    Return _ClientInvoiceGroupID
                End Get
                Set(ByVal value As GridColumn)
                    _ClientInvoiceGroupID = value
                End Set
            End Property


            Private Shared _ClientInvoiceID As GridColumn
            Public Shared Property ClientInvoiceID() As GridColumn
                Get
                    Return _ClientInvoiceID
                End Get
                Set(ByVal value As GridColumn)
                    _ClientInvoiceID = value
                End Set
            End Property


            Private Shared _ClientPriceID As GridColumn
            Public Shared Property ClientPriceID() As GridColumn
                Get
                    Return _ClientPriceID
                End Get
                Set(ByVal value As GridColumn)
                    _ClientPriceID = value
                End Set
            End Property


            ''' <summary>
            ''' HasClientPrice and HasNoClientPrice are two independent slots. Nothing in this
            ''' structure ties one to the other or stops both from holding the same GridColumn.
            ''' </summary>
            Private Shared _HasClientPrice As GridColumn
            Public Shared Property HasClientPrice() As GridColumn
                Get
                    Return _HasClientPrice
                End Get
                Set(ByVal value As GridColumn)
                    _HasClientPrice = value
                End Set
            End Property


            Private Shared _HasNoClientPrice As GridColumn
            Public Shared Property HasNoClientPrice() As GridColumn
                Get
                    Return _HasNoClientPrice
                End Get
                Set(ByVal value As GridColumn)
                    _HasNoClientPrice = value
                End Set
            End Property


            Private Shared _HazardGroupID As GridColumn
            Public Shared Property HazardGroupID() As GridColumn
                Get
                    Return _HazardGroupID
                End Get
                Set(ByVal value As GridColumn)
                    _HazardGroupID = value
                End Set
            End Property


            Private Shared _HazardousBatteryConsignmentClientID As GridColumn
            Public Shared Property HazardousBatteryConsignmentClientID() As GridColumn
                Get
                    Return _HazardousBatteryConsignmentClientID
                End Get
                Set(ByVal value As GridColumn)
                    _HazardousBatteryConsignmentClientID = value
                End Set
            End Property


            Private Shared _InvoiceLineTypeID As GridColumn
            Public Shared Property InvoiceLineTypeID() As GridColumn
                Get
                    Return _InvoiceLineTypeID
                End Get
                Set(ByVal value As GridColumn)
                    _InvoiceLineTypeID = value
                End Set
            End Property


            Private Shared _SalesOrderID As GridColumn
            Public Shared Property SalesOrderID() As GridColumn
                Get
                    Return _SalesOrderID
                End Get
                Set(ByVal value As GridColumn)
                    _SalesOrderID = value
                End Set
            End Property


            Private Shared _ServiceContractID As GridColumn
            Public Shared Property ServiceContractID() As GridColumn
                Get
                    Return _ServiceContractID
                End Get
                Set(ByVal value As GridColumn)
                    _ServiceContractID = value
                End Set
            End Property


            Private Shared _SmartMeterGroupID As GridColumn
            Public Shared Property SmartMeterGroupID() As GridColumn
                Get
                    Return _SmartMeterGroupID
                End Get
                Set(ByVal value As GridColumn)
                    _SmartMeterGroupID = value
                End Set
            End Property


            Private Shared _TrafficLightID As GridColumn
            Public Shared Property TrafficLightID() As GridColumn
                Get
                    Return _TrafficLightID
                End Get
                Set(ByVal value As GridColumn)
                    _TrafficLightID = value
                End Set
            End Property


            Private Shared _ClientName As GridColumn
            Public Shared Property ClientName() As GridColumn
                Get
                    Return _ClientName
                End Get
                Set(ByVal value As GridColumn)
                    _ClientName = value
                End Set
            End Property


            Private Shared _InvoiceLineTypeName As GridColumn
            Public Shared Property InvoiceLineTypeName() As GridColumn
                Get
                    Return _InvoiceLineTypeName
                End Get
                Set(ByVal value As GridColumn)
                    _InvoiceLineTypeName = value
                End Set
            End Property


            Private Shared _ClientPriceRef As GridColumn
            Public Shared Property ClientPriceRef() As GridColumn
                Get
                    Return _ClientPriceRef
                End Get
                Set(ByVal value As GridColumn)
                    _ClientPriceRef = value
                End Set
            End Property


            Private Shared _ProcessedDate As GridColumn
            Public Shared Property ProcessedDate() As GridColumn
                Get
                    Return _ProcessedDate
                End Get
                Set(ByVal value As GridColumn)
                    _ProcessedDate = value
                End Set
            End Property


            Private Shared _HazardousBatteryConsignmentClientName As GridColumn
            Public Shared Property HazardousBatteryConsignmentClientName() As GridColumn
                Get
                    Return _HazardousBatteryConsignmentClientName
                End Get
                Set(ByVal value As GridColumn)
                    _HazardousBatteryConsignmentClientName = value
                End Set
            End Property


            Private Shared _ItemQty As GridColumn
            Public Shared Property ItemQty() As GridColumn
                Get
                    Return _ItemQty
                End Get
                Set(ByVal value As GridColumn)
                    _ItemQty = value
                End Set
            End Property


            ''' <summary>
            ''' Like the other Pre separators, this slot is held as a GridColumn, and its numeric
            ''' suffix must be matched exactly by callers.
            ''' </summary>
            Private Shared _PreSeparator136812 As GridColumn
            Public Shared Property PreSeparator136812() As GridColumn
                Get
                    Return _PreSeparator136812
                End Get
                Set(ByVal value As GridColumn)
                    _PreSeparator136812 = value
                End Set
            End Property


            Private Shared _AssetTypeName As GridColumn
            Public Shared Property AssetTypeName() As GridColumn
                Get
                    Return _AssetTypeName
                End Get
                Set(ByVal value As GridColumn)
                    _AssetTypeName = value
                End Set
            End Property


            Private Shared _AssetModelName As GridColumn
            Public Shared Property AssetModelName() As GridColumn
                Get
                    Return _AssetModelName
                End Get
                Set(ByVal value As GridColumn)
                    _AssetModelName = value
                End Set
            End Property


            Private Shared _SmartMeterGroupName As GridColumn
            Public Shared Property SmartMeterGroupName() As GridColumn
                Get
                    Return _SmartMeterGroupName
                End Get
                Set(ByVal value As GridColumn)
                    _SmartMeterGroupName = value
                End Set
            End Property


            Private Shared _HazardGroupName As GridColumn
            Public Shared Property HazardGroupName() As GridColumn
                Get
                    Return _HazardGroupName
                End Get
                Set(ByVal value As GridColumn)
                    _HazardGroupName = value
                End Set
            End Property


            ''' <summary>
            ''' PostSeparator136834 is the only Post separator in either structure. It is stored in
            ''' the same way as the Pre separators.
            ''' </summary>
            Private Shared _PostSeparator136834 As GridColumn
            Public Shared Property PostSeparator136834() As GridColumn
                Get
                    Return _PostSeparator136834
                End Get
                Set(ByVal value As GridColumn)
                    _PostSeparator136834 = value
                End Set
            End Property


            Private Shared _AssetSerialNo As GridColumn
            Public Shared Property AssetSerialNo() As GridColumn
                Get
                    Return _AssetSerialNo
                End Get
                Set(ByVal value As GridColumn)
                    _AssetSerialNo = value
                End Set
            End Property


            Private Shared _ServiceContractName As GridColumn
            Public Shared Property ServiceContractName() As GridColumn
                Get
                    Return _ServiceContractName
                End Get
                Set(ByVal value As GridColumn)
                    _ServiceContractName = value
                End Set
            End Property


            Private Shared _ServiceItemName As GridColumn
            Public Shared Property ServiceItemName() As GridColumn
                Get
                    Return _ServiceItemName
                End Get
                Set(ByVal value As GridColumn)
                    _ServiceItemName = value
                End Set
            End Property


            Private Shared _FailureCode As GridColumn
            Public Shared Property FailureCode() As GridColumn
                Get
                    Return _FailureCode
                End Get
                Set(ByVal value As GridColumn)
                    _FailureCode = value
                End Set
            End Property


            Private Shared _SalesOrderNo As GridColumn
            Public Shared Property SalesOrderNo() As GridColumn
                Get
                    Return _SalesOrderNo
                End Get
                Set(ByVal value As GridColumn)
                    _SalesOrderNo = value
                End Set
            End Property


            Private Shared _ClientInvoiceGroupName As GridColumn
            Public Shared Property ClientInvoiceGroupName() As GridColumn
                Get
                    Return _ClientInvoiceGroupName
                End Get
                Set(ByVal value As GridColumn)
                    _ClientInvoiceGroupName = value
                End Set
            End Property


            Private Shared _DispatchOrderNo As GridColumn
            Public Shared Property DispatchOrderNo() As GridColumn
                Get
                    Return _DispatchOrderNo
                End Get
                Set(ByVal value As GridColumn)
                    _DispatchOrderNo = value
                End Set
            End Property


            Private Shared _DispatchLoadNo As GridColumn
            Public Shared Property DispatchLoadNo() As GridColumn
                Get
                    Return _DispatchLoadNo
                End Get
                Set(ByVal value As GridColumn)
                    _DispatchLoadNo = value
                End Set
            End Property


            Private Shared _StocktakeRef As GridColumn
            Public Shared Property StocktakeRef() As GridColumn
                Get
                    Return _StocktakeRef
                End Get
                Set(ByVal value As GridColumn)
                    _StocktakeRef = value
                End Set
            End Property


            Private Shared _CertificateNo As GridColumn
            Public Shared Property CertificateNo() As GridColumn
                Get
                    Return _CertificateNo
                End Get
                Set(ByVal value As GridColumn)
                    _CertificateNo = value
                End Set
            End Property


            Private Shared _PreSeparator136843 As GridColumn
            Public Shared Property PreSeparator136843() As GridColumn
                Get
                    Return _PreSeparator136843
                End Get
                Set(ByVal value As GridColumn)
                    _PreSeparator136843 = value
                End Set
            End Property


            ''' <summary>
            ''' FromDate, ToDate, CompositeStartDate, CompositeEndDate and NoOfDays are separate
            ''' column slots. Nothing here derives NoOfDays from the dates, and nothing checks that
            ''' ToDate follows FromDate.
            ''' </summary>
            Private Shared _FromDate As GridColumn
            Public Shared Property FromDate() As GridColumn
                Get
                    Return _FromDate
                End Get
                Set(ByVal value As GridColumn)
                    _FromDate = value
                End Set
            End Property


            Private Shared _ToDate As GridColumn
            Public Shared Property ToDate() As GridColumn
                Get
                    Return _ToDate
                End Get
                Set(ByVal value As GridColumn)
                    _ToDate = value
                End Set
            End Property


            Private Shared _CompositeStartDate As GridColumn
            Public Shared Property CompositeStartDate() As GridColumn
                Get
                    Return _CompositeStartDate
                End Get
                Set(ByVal value As GridColumn)
                    _CompositeStartDate = value
                End Set
            End Property


            Private Shared _CompositeEndDate As GridColumn
            Public Shared Property CompositeEndDate() As GridColumn
                Get
                    Return _CompositeEndDate
                End Get
                Set(ByVal value As GridColumn)
                    _CompositeEndDate = value
                End Set
            End Property


            Private Shared _NoOfDays As GridColumn
            Public Shared Property NoOfDays() As GridColumn
                Get
                    Return _NoOfDays
                End Get
                Set(ByVal value As GridColumn)
                    _NoOfDays = value
                End Set
            End Property


            Private Shared _StockLocationName As GridColumn
            Public Shared Property StockLocationName() As GridColumn
                Get
                    Return _StockLocationName
                End Get
                Set(ByVal value As GridColumn)
                    _StockLocationName = value
                End Set
            End Property


            Private Shared _PreSeparator136825 As GridColumn
            Public Shared Property PreSeparator136825() As GridColumn
                Get
                    Return _PreSeparator136825
                End Get
                Set(ByVal value As GridColumn)
                    _PreSeparator136825 = value
                End Set
            End Property


            ''' <summary>
            ''' Separate from Grid_Columns.ProcessedDateTime despite the shared name, so the list
            ''' grid and the export grid can hold different GridColumn objects for it.
            ''' </summary>
            Private Shared _ProcessedDateTime As GridColumn
            Public Shared Property ProcessedDateTime() As GridColumn
                Get
                    Return _ProcessedDateTime
                End Get
                Set(ByVal value As GridColumn)
                    _ProcessedDateTime = value
                End Set
            End Property


            Private Shared _PreSeparator136856 As GridColumn
            Public Shared Property PreSeparator136856() As GridColumn
                Get
                    Return _PreSeparator136856
                End Get
                Set(ByVal value As GridColumn)
                    _PreSeparator136856 = value
                End Set
            End Property


            Private Shared _ClientInvoiceLineStatusName As GridColumn
            Public Shared Property ClientInvoiceLineStatusName() As GridColumn
                Get
                    Return _ClientInvoiceLineStatusName
                End Get
                Set(ByVal value As GridColumn)
                    _ClientInvoiceLineStatusName = value
                End Set
            End Property

        End Structure


    End Class

End Namespace


Namespace ClientInvoiceLine.List
''' <summary>
''' Keeps the cache handle for the main list grid. Module members are shared and can be used without
''' the module name anywhere in this namespace. ClientInvoiceLine_ExportGrid_DATA declares members
''' with the same names, though, so an unqualified CacheItem or IsValid would be ambiguous, and
''' callers must prefix it with the module name.
''' </summary>
Module Grid_DATA

    ''' <summary>
    ''' Only one CacheItem exists for the list grid in the whole application. Any assignment
    ''' replaces it, and IsValid resets it to Nothing once it goes stale.
    ''' </summary>
    Public Property CacheItem As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Reports whether the cached list data can still be used. It returns True only when an item is
    ''' held, the data layer still reports a cache for its CacheItemID, and its ExpiryDateTime is
    ''' strictly later than the current local time. When a held item fails either check, the item is
    ''' discarded, so the caller must assign a fresh CacheItem before IsValid can return True again.
    ''' </summary>
    Public Function IsValid() As Boolean

        ' With no item held, the result is invalid straight away, and the data layer is not
        ' consulted.
        If CacheItem Is Nothing Then Return False

        ' Or does not short-circuit, so CacheExists is always called and ExpiryDateTime is always
        ' read, even when the first test alone decides the result. An expiry equal to Date.Now
        ' counts as expired: an item whose ExpiryDateTime is the current instant fails, while one
        ' a second later passes. Date.Now is local time, so ExpiryDateTime is compared as a local
        ' value.
        If Not DataLayer.ClientInvoiceLine.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the stale item means the next call returns False at the Nothing check
            ' above, with no further data layer lookup.
            CacheItem = Nothing
            ' A stale item and a missing item give the same False result, so callers cannot tell
            ' which case occurred.
            Return False
        End If

        ' Reaching this line means the cache still exists and has not expired, so the item is kept
        ' unchanged.
        Return True

    End Function

End Module


''' <summary>
''' Performs the same cache check as Grid_DATA for the export grid, but looks the item up through
''' DataLayer.ClientInvoiceLine_ExportList instead of DataLayer.ClientInvoiceLine. The two modules
''' hold separate CacheItem values, so one going stale does not clear the other.
''' </summary>
Module ClientInvoiceLine_ExportGrid_DATA

    ''' <summary>
    ''' Holds the export grid's cache handle, independent of Grid_DATA.CacheItem. IsValid below sets
    ''' it to Nothing once it is stale.
    ''' </summary>
    Public Property CacheItem As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only when an item is held, the export list data layer still has a cache for its
    ''' CacheItemID, and ExpiryDateTime is later than Date.Now. Otherwise it returns False, clearing
    ''' the item first if one was held.
    ''' </summary>
    Public Function IsValid() As Boolean

        ' With no export item held, the result is False, and the data layer is not called.
        If CacheItem Is Nothing Then Return False

        ' Both conditions are evaluated on every pass because Or does not short-circuit. An expiry
        ' exactly equal to the current local time is treated as expired.
        If Not DataLayer.ClientInvoiceLine_ExportList.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then
            ' Dropping the stale export item forces the caller to load and assign a new one before
            ' the export cache counts as valid again.
            CacheItem = Nothing
            Return False
        End If

        ' The export cache is present and unexpired, so the held item stays in place for later
        ' calls.
        Return True

    End Function

End Module

End Namespace
