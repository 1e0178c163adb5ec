' Defines a filter key, two tab keys, three grid keys and the buttons tied to them. Button values
' are upper-case copies of their constant names, prefixed by the name of the tab or grid they
' belong to.
Namespace StockLocation_Summary.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"

        Public Const TAB_STOCKLOCATION_SUMMARY As String = "StockLocation_Summary"
        Public Const TAB_STOCKLOCATION_ITEM As String = "StockLocation_Item"

        Public Const STOCKLOCATION_SUMMARYGRID As String = "StockLocation_SummaryGrid"
        Public Const STOCKLOCATION_ITEMGRID As String = "StockLocation_ItemGrid"
        ''' <summary>
        ''' The item report grid has no TAB_ constant or button keys of its own here.
        ''' </summary>
        Public Const STOCKLOCATION_ITEMREPORTGRID As String = "StockLocation_ItemReportGrid"

        Public Const STOCKLOCATION_SUMMARY_EXPORTTOEXCELBUTTON As String = "STOCKLOCATION_SUMMARY_EXPORTTOEXCELBUTTON"
        Public Const STOCKLOCATION_SUMMARYGRID_EDITSTOCKLOCATION_SUMMARYBUTTON As String = "STOCKLOCATION_SUMMARYGRID_EDITSTOCKLOCATION_SUMMARYBUTTON"

        Public Const STOCKLOCATION_ITEM_EXPORTTOEXCELBUTTON As String = "STOCKLOCATION_ITEM_EXPORTTOEXCELBUTTON"
        Public Const STOCKLOCATION_ITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON As String = "STOCKLOCATION_ITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON"

    End Module

End Namespace
