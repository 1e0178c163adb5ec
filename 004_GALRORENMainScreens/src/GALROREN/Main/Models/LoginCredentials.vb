' Carries what a login attempt needs: the target instance, server, database, security service URL
' and password, plus cancel and full-login flags. Setting Username also derives FullUsername,
' which stays Nothing until Username is first assigned.
Imports GALROREN.Main.Screens
Imports GALROREN.Common

Namespace Global.GALROREN.Main.Models
Public Class LoginCredentials

    Public Property AppInstance As Integer?
    Public Property SecurityWebServiceURL As String
    Public Property Server As String
    Public Property Database As String
    Public Property Password As String
    Public Property Cancelled As Boolean
    Public Property IsFullLogin As Boolean

    Public ReadOnly Property FullUsername As String
        Get
            Return _FullUsername
        End Get
    End Property
    Private _FullUsername As String

    Public Property Username As String
        Get
            Return _username
        End Get
        Set(value As String)
            ' The prefix is read at the moment Username is set. For example, a namespace "X" and
            ' the user "bob" give "X_bob", and a later change to the namespace does not update
            ' this value.
            _FullUsername = Helpers.APSV.AppNamespace & "_" & value
            _username = value

        End Set
    End Property
    Private _username As String
End Class
End Namespace
