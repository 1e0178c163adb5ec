Imports Azure.Core
Imports Microsoft.Data.SqlClient
Imports System.Data.Common
Imports GALROREN.Common.DAL.Framework
Imports System.Security.Cryptography.X509Certificates
Imports GALROREN.Common.Helpers
Imports Azure.Storage.Blobs.Models

Partial Public Class AppDBService
    Inherits AppDBServiceBase

    ''' <summary>
    ''' Visual Basic runs MyBase.New() first, then every field initializer below, then this
    ''' body. Any work done in the AppDBServiceBase constructor therefore sees DBConnection and
    ''' InfoMessage as Nothing and every flag as False.
    ''' </summary>
    Public Sub New()
        ' This is assigned on every construction, after the fields exist. Code that reads
        ' APPNAMESPACE from inside the base constructor gets whatever value it held before
        ' this line runs.
        APPNAMESPACE = GALROREN.Common.Helpers.APSV.AppNamespace()

    End Sub

    ''' <summary>
    ''' A class-level Dim is Private. Derived classes cannot reach this field, unlike the
    ''' Protected flags below. Each instance builds its own Connection, so two AppDBService
    ''' objects never share this field.
    ''' </summary>
    Dim DBConnection As New Connection
    ''' <summary>
    ''' This field is Public and mutable, so any holder of the instance can append to it or
    ''' Clear it. Passing "" gives the same empty builder as the parameterless constructor. Text
    ''' stays until someone clears it, so a long-lived instance keeps every message appended to
    ''' it.
    ''' </summary>
    Public InfoMessage As New System.Text.StringBuilder("")

End Class
