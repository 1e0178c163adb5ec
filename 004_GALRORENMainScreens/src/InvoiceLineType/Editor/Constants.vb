' Defines Main as the only tab key of this editor screen.
Namespace InvoiceLineType.Editor
Module Constants

#Region "Tabs"

    Public Const TAB_MAIN As String = "Main"

#End Region

End Module
End Namespace
