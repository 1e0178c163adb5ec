' Defines the Main tab key and one password reset command of this login editor screen.
Namespace Login_Instance.Editor
Module Constants

#Region "Tabs"

    Public Const TAB_MAIN As String = "Main"

#End Region

#Region "Commands"

    ''' <summary>
    ''' The MAIN_ prefix matches the tab key's name in upper case.
    ''' </summary>
    Public Const MAIN_PASSWORDRESETBUTTON As String = "MAIN_PASSWORDRESETBUTTON"

#End Region

End Module
End Namespace
