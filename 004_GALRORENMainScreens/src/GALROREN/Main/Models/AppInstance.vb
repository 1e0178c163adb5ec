Imports System.Configuration

Namespace Global.GALROREN.Main.Models
''' <summary>
''' One system the login screen offers (MAINFORMSV.AppInstances): its name, database server and
''' database, and the security web service that checks the login.
''' </summary>
Public Class AppInstance

    Public Property AppInstanceName As String
    Public Property Server As String
    Public Property Database As String
    Public Property SecurityWebServiceURL As String

    ''' <summary>
    ''' Points the instances at another machine for runs and tests, leaving the values the code
    ''' sets for real use as they are. Each setting is read from the environment, else from the
    ''' program's appSettings; an empty setting changes nothing.
    ''' GALROREN_DBSERVER (e.g. "127.0.0.1,14330"), GALROREN_DATABASE and GALROREN_SECURITYWEBSERVICEURL.
    ''' </summary>
    Public Shared Sub ApplyLocalSettings(appInstances As List(Of AppInstance))
        Dim server As String = GetSetting("GALROREN_DBSERVER")
        Dim database As String = GetSetting("GALROREN_DATABASE")
        Dim securityWebServiceURL As String = GetSetting("GALROREN_SECURITYWEBSERVICEURL")

        For Each instance As AppInstance In appInstances
            If server IsNot Nothing Then instance.Server = server
            If database IsNot Nothing Then instance.Database = database
            If securityWebServiceURL IsNot Nothing Then instance.SecurityWebServiceURL = securityWebServiceURL
        Next
    End Sub

    Private Shared Function GetSetting(name As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        If String.IsNullOrEmpty(value) Then value = ConfigurationManager.AppSettings(name)
        Return If(String.IsNullOrEmpty(value), Nothing, value)
    End Function

End Class
End Namespace
