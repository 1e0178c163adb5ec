' Defines Main as the only tab key of this pick list item editor screen.
Namespace PickListItem.Editor
Module Constants

#Region "Tabs"

    Public Const TAB_MAIN As String = "Main"

#End Region

End Module
End Namespace
