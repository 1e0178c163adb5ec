' Holds the key of one DBUser cache entry and turns it into SQL parameters. DBUserID is set
' directly or through the constructor. Each read of either parameter property builds a fresh list
' from the current value.
Imports System.Collections.Generic
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUser
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"
#Region "Fields"

    Public Property DBUserID As Integer?

#End Region
#End Region

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate copy of SQLParameters, so adding to this list does not affect later reads
    ''' of either property.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim list = New List(Of SqlParameter)
            list.AddRange(SQLParameters)
            Return list
        End Get
    End Property


    Public Sub New()
    End Sub

    Public Sub New(DBUserID As Integer?)
        Me.DBUserID = DBUserID
    End Sub

End Class
End Namespace
