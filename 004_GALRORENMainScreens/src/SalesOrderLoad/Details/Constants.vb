' Keys for a details screen with a Main tab and a SalesOrder tab. The grid key is "SalesOrder"
' plus "Grid", and the button keys cover the load and its sales-order rows.
Namespace SalesOrderLoad.Details

    Module Constants

        Public Const TAB_MAIN As String = "Main"
        Public Const TAB_SALESORDER As String = "SalesOrder"
        Public Const SALESORDERGRID As String = "SalesOrderGrid"

        Public Const CANCELSALESORDERLOADBUTTON As String = "CANCELSALESORDERLOADBUTTON"
        Public Const SALESORDER_ADDSALESORDERBUTTON As String = "SALESORDER_ADDSALESORDERBUTTON"
        Public Const SALESORDERGRID_REMOVESALESORDERBUTTON As String = "SALESORDERGRID_REMOVESALESORDERBUTTON"
        Public Const SALESORDERGRID_EDITSALESORDERBUTTON As String = "SALESORDERGRID_EDITSALESORDERBUTTON"

    End Module

End Namespace
