' Defines Main as the only tab key of this import editor screen.
Namespace ExcelImport_ClientAssetImport_TorviNo.Editor
Module Constants

#Region "Tabs"

    Public Const TAB_MAIN As String = "Main"

#End Region

End Module
End Namespace
