' Defines Main as the only tab key of this error log editor screen.
Namespace ErrorLog.Editor
Module Constants

#Region "Tabs"

    Public Const TAB_MAIN As String = "Main"

#End Region

End Module
End Namespace
