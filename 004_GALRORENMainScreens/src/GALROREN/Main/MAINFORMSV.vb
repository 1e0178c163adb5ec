' Holds application-wide colours and the app instance list; on first access to the module, custom
' initialisation runs before local settings are applied to AppInstances.
Imports GALROREN.Main.Screens
Imports RalnoRo.WinForms.SharedCode

Namespace Global.GALROREN.Main
    Public Module MAINFORMSV
        Public Property ApplicationColor As Color
        Public Property ForeColor As Color
        Public Property AppInstances As List(Of Models.AppInstance)


        Sub New()
            CustomMAINFORMSV.InitialiseMAINFORMSV()
            Models.AppInstance.ApplyLocalSettings(AppInstances)
        End Sub

    End Module
End Namespace
