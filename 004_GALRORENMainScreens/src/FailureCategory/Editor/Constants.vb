' Defines Main as the only tab key of this failure category editor screen.
Namespace FailureCategory.Editor
Module Constants

#Region "Tabs"

    Public Const TAB_MAIN As String = "Main"

#End Region

End Module
End Namespace
