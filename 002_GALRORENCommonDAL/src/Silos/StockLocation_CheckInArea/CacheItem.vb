' Extends the framework CacheItem with a nullable LocationID that serves both as the cache lookup
' key and as the only input parameter of the stored procedure. Both parameter lists are rebuilt
' from it on every access.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_CheckInArea
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties "

    Public Property LocationID As Integer?

    ''' <summary>
    ''' Returns a new list with fresh SqlParameter objects each time, so a caller can attach it to a
    ''' command without sharing parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
            Return params
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

#Region " Constructors "

    Sub New()
        '  Default constructor only.
    End Sub

    Sub New(ByVal LocationID As Integer?)

        Me.LocationID = LocationID

    End Sub

#End Region

End Class
End Namespace
