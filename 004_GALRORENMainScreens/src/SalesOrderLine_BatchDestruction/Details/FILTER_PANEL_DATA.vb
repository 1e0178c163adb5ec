Namespace SalesOrderLine_BatchDestruction.Details
    ''' <summary>
    ''' Cached lists of the filter panel. This screen's filters (destroyed date, stock location
    ''' name) are typed in and hold no cached list, so they are always valid. Written after
    ''' StockLocation_StockLocation.List.
    ''' </summary>
    Module FILTER_PANEL_DATA

        Public Function IsValid(ByVal fields As Fields) As Boolean
            Return True
        End Function

    End Module
End Namespace
