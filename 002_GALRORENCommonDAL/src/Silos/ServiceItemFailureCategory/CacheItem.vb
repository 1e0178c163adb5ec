' Holds the request key and the cached result for one failure category query, and builds the
' procedure parameter from that key.
Imports System.Collections.Generic
Imports GALROREN.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ServiceItemFailureCategory
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

    ''' <summary>
    ''' Compared by API.Get when searching the cache and sent as the procedure's only parameter.
    ''' </summary>
    Public Property ServiceItemFailureCategoryID As Integer?

#End Region ' Declarations
#Region " Properties "

    ''' <summary>
    ''' Builds new parameter objects on every read, so each caller gets instances no command owns
    ''' yet.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            ' Put all Parameters into SQLParameters.
            Return New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("ServiceItemFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, ServiceItemFailureCategoryID)
            }
        End Get
    End Property

    ''' <summary>
    ''' The same parameter set as SQLParameters, copied into a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim ret As New List(Of SqlClient.SqlParameter)
            ret.AddRange(SQLParameters)
            Return ret
        End Get
    End Property

#End Region ' Properties
#Region " Functions "

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Used by API.Get to build the lookup key.
        ''' </summary>
        Public Sub New(ServiceItemFailureCategoryID As Integer?)
            Me.ServiceItemFailureCategoryID = ServiceItemFailureCategoryID
        End Sub

#End Region ' Functions

End Class
End Namespace
