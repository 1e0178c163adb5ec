' Defines Main as the only tab key of this file reference editor screen.
Namespace FileRef.Editor
Module Constants

#Region "Tabs"

    Public Const TAB_MAIN As String = "Main"

#End Region

End Module
End Namespace
