Imports RalnoRo

Namespace Security

Public Class DBUser
    Public Message As String

    Public Property DisplayName As String
    Public Property UserName As String
    ''' <summary>
    ''' The IDs are nullable and stay Nothing until assigned, unlike DaysTillExpiry, which starts at
    ''' 0.
    ''' </summary>
    Public Property UserID As Int32?
    Public Property UserRole As String
    Public Property UserRoleID As Int32?
    Public Property DatabaseID As Int32?
    Public Property SecurityContext As SecurityContext
    Public Property CustomStringList As Collections.Generic.Dictionary(Of String, String)

    Public Property EmailAddress As String
    Public Property IsTemporaryPassword As Boolean = False

    ''' <summary>
    '''  Represents the number of days the password is going to expire
    ''' </summary>
    Public Property DaysTillExpiry As Integer? = 0

    ''' <summary>
    '''  Represents the password is about to expire
    ''' </summary>
    Public Property IsAboutToExpire As Boolean = False


End Class

End Namespace
