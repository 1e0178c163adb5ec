' Stores and reads database credentials in an XML file under the user's profile folder, encrypting
' each user name and password with Windows DPAPI for the current user. SaveCredentials replaces
' any entry whose id matches the one built from the namespace and server name, and GetCredentials
' looks up that same id. Values can only be decrypted under the Windows account that saved them.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Structures

Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports System.IO

Namespace Global.GALROREN.Common.Helpers
Public Module EncryptionHelper

    Private Const ATTRIBUTE_ID As String = "id"
    Private Const ATTRIBUTE_USERNAME As String = "username"
    Private Const ATTRIBUTE_PASSWORD As String = "password"

    ''' <summary>
    ''' The path comes from the USERPROFILE environment variable, so each Windows user has a
    ''' separate file.
    ''' </summary>
    Private ReadOnly _fileFullName As String = $"{Environment.GetEnvironmentVariable("USERPROFILE")}\RalnoRoEncrypted.xml"

    Public Function SaveCredentials(appNameSpace As String, serverName As String, username As String, password As String) As JobHelperResult
        Try

            Dim xmlDocument = New XmlDocument()
            Dim credentialsNode As XmlElement

            ' On the first save the file does not exist yet, so a new document with a Credentials
            ' root element is created.
            If File.Exists(_fileFullName) Then
                xmlDocument.Load(_fileFullName)
                credentialsNode = xmlDocument.DocumentElement
            Else
                credentialsNode = xmlDocument.CreateElement("Credentials")
                xmlDocument.AppendChild(credentialsNode)
            End If

            ' Both parts are upper-cased, so for example namespace "Sales" and server "db1" give
            ' the id "SALES_DB1_dbusername", whatever case the caller uses.
            Dim appServerUserNameId = $"{appNameSpace.ToUpper}_{serverName.ToUpper}_dbusername"

            ' Earlier entries with the same id are removed first, so only one credential per
            ' namespace and server remains.
            Dim oldCredentialNodes = xmlDocument.SelectNodes($"//credential[@id='{appServerUserNameId}']")
            For Each node As XmlNode In oldCredentialNodes
                credentialsNode.RemoveChild(node)
            Next

            Dim dbCredentialNode = xmlDocument.CreateElement("credential")
            dbCredentialNode.SetAttribute(ATTRIBUTE_ID, appServerUserNameId)
            dbCredentialNode.SetAttribute(ATTRIBUTE_USERNAME, Encrypt(username))
            dbCredentialNode.SetAttribute(ATTRIBUTE_PASSWORD, Encrypt(password))
            credentialsNode.AppendChild(dbCredentialNode)

            xmlDocument.Save(_fileFullName)

        Catch ex As Exception
            ' Errors are returned inside the result instead of being thrown to the caller.
            Return New JobHelperResult(ex, $"{"An error occurred while"} storing the credentials")
        End Try

        Return New JobHelperResult
    End Function

    Public Function GetCredentials(appNameSpace As String, serverName As String) As AppDBCredentials

        Dim xmlDocument = New XmlDocument()
        ' Unlike SaveCredentials this method catches nothing, so a missing file makes Load throw.
        xmlDocument.Load(_fileFullName)
        Dim dbCredentialNode = xmlDocument.SelectSingleNode($"//credential[@id='{appNameSpace.ToUpper}_{serverName.ToUpper}_dbusername']")
        ' When no entry matches, an empty AppDBCredentials is returned instead of an error.
        If dbCredentialNode Is Nothing Then Return New AppDBCredentials()

        Dim CredentialsClass = New AppDBCredentials()
        ' Decrypt reverses Encrypt: base64 text to bytes, DPAPI unprotect, then UTF-8 decode.
        CredentialsClass.UserName = Decrypt(dbCredentialNode?.Attributes(ATTRIBUTE_USERNAME)?.Value)
        CredentialsClass.Password = Decrypt(dbCredentialNode?.Attributes(ATTRIBUTE_PASSWORD)?.Value)

        Return CredentialsClass
    End Function

    Private Function Encrypt(value As String) As String
        ' UTF-8 bytes are protected with no extra entropy, then base64 encoded so they fit in an
        ' XML attribute.
        Return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(value), Nothing, DataProtectionScope.CurrentUser))
    End Function

    Private Function Decrypt(protectedPasswordBytesBase64 As String) As String
        Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(protectedPasswordBytesBase64), Nothing, DataProtectionScope.CurrentUser))
    End Function

End Module
End Namespace
