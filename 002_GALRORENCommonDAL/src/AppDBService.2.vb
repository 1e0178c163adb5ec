Imports System.Data.Common
Imports System.Linq.Expressions
Imports GALROREN.Common.Classes
Imports GALROREN.Common.DAL.Framework

Partial Public Class AppDBService

#Region " Properties "

    Public Property DBConnection As Connection
    Public Property APPNAMESPACE As String
    Public Property IsAzure As Boolean
    Public Property IsLiveDatabase As Boolean
    Public Property IsLiveServer As Boolean

    ''' <summary>
    ''' Gets a value indicating if the current database is a live backup database.
    ''' </summary>
    Public ReadOnly Property IsLiveBackupDatabase As Boolean
        Get
            ' Upper-casing first makes the suffix match any case, so "Shop_Live_Backup" gives
            ' True; DBConnection, its credentials and Database must be set or this throws.
            Return DBConnection.AppDbCredentials.Database.ToUpper.EndsWith("_LIVE_BACKUP")
        End Get
    End Property

#End Region

End Class
