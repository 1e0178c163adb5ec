' Provides the installer display name and fills the shared MAINFORMSV instance list with a single
' entry that fixes the server, database and security web service used for login.
Imports GALROREN.Main.Screens
Imports GALROREN.Main.Models

Namespace Global.GALROREN.Main
Public Module CustomMAINFORMSV
    Public Property InstallerDisplayName As String = "Contoso Thinventory"
    Public Sub InitialiseMAINFORMSV()
        ' Assigning a new list replaces any instances set earlier instead of adding to them.
        MAINFORMSV.AppInstances = New List(Of AppInstance) From {
               New AppInstance With {
                   .AppInstanceName = "Live System",
                   .Server = "inventorydbserver.example",
                   .Database = "GALROREN_THN",
                   .SecurityWebServiceURL = "https://securitywebservice.example"
               }
           }
    End Sub

End Module
End Namespace
