' Defines Main as the only tab key of this login editor screen.
Namespace Login_TwoFactor.Editor
Module Constants

#Region "Tabs"

    Public Const TAB_MAIN As String = "Main"

#End Region

End Module
End Namespace
