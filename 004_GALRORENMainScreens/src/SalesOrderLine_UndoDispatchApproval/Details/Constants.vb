' Declares the keys of a details screen built around one tab and its grid. Screen-level button
' keys cover dispatch-order editing, import and undo-all, and there are two grid button keys.
Namespace SalesOrderLine_UndoDispatchApproval.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_SALESORDERLINE_UNDODISPATCHAPPROVAL As String = "SalesOrderLine_UndoDispatchApproval"
        ''' <summary>
        ''' The grid key is the tab key plus "Grid", giving
        ''' "SalesOrderLine_UndoDispatchApprovalGrid".
        ''' </summary>
        Public Const SALESORDERLINE_UNDODISPATCHAPPROVALGRID As String = "SalesOrderLine_UndoDispatchApprovalGrid"

        Public Const EDITDISPATCHORDERBUTTON As String = "EDITDISPATCHORDERBUTTON"

        Public Const EDITEXCELIMPORT_UNDODISPATCHAPPROVALBUTTON As String = "EDITEXCELIMPORT_UNDODISPATCHAPPROVALBUTTON"
        Public Const EDITUNDODISPATCHAPPROVALIMPORTBUTTON As String = "EDITUNDODISPATCHAPPROVALIMPORTBUTTON"

        Public Const SALESORDERLINE_UNDODISPATCHAPPROVAL_UNDOAPPROVEALLFORDISPATCHBUTTON As String = "SALESORDERLINE_UNDODISPATCHAPPROVAL_UNDOAPPROVEALLFORDISPATCHBUTTON"

        ''' <summary>
        ''' These grid button keys are prefixed with the grid's uppercase name instead of the GRID_
        ''' prefix used in the single-grid list modules. They must therefore be matched by their
        ''' full text.
        ''' </summary>
        Public Const SALESORDERLINE_UNDODISPATCHAPPROVALGRID_EDITASSETBUTTON As String = "SALESORDERLINE_UNDODISPATCHAPPROVALGRID_EDITASSETBUTTON"
        Public Const SALESORDERLINE_UNDODISPATCHAPPROVALGRID_EDITSALESORDERBUTTON As String = "SALESORDERLINE_UNDODISPATCHAPPROVALGRID_EDITSALESORDERBUTTON"

    End Module

End Namespace
