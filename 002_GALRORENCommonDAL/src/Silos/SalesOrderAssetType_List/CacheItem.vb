' Cache entry for the list silo. It carries the SalesOrderID key that Get matches on and builds
' the procedure's parameter list from it. Data, expiry, timing and result fields come from the
' framework base class.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderAssetType_List

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " CONSTRUCTORS "

    Public Sub New()
      'Do Nothing
    End Sub

    ''' <summary>
    ''' Sets the key that Get compares, through ExactMatch, against cached items.
    ''' </summary>
    Public Sub New(SalesOrderID As Integer?)
      Me.SalesOrderID = SalesOrderID
    End Sub

#End Region

#Region " INPUT PARAMETER PROPERTIES "

    Public Property SalesOrderID As Integer?

#End Region

#Region " PARAMETERS COLLECTION REQUIRED BY THE DAL ENGINE "

    ''' <summary>
    ''' Builds a new list on every read; a SalesOrderID of Nothing is passed to CreateParameter as
    ''' it is.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get

        Return New List(Of SqlClient.SqlParameter) From {
          ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
          }

      End Get
    End Property

    ''' <summary>
    ''' Copies exactly the SQL parameters into a separate list, so callers can add to it without
    ''' changing SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get

        Dim params As New List(Of SqlClient.SqlParameter)
        params.AddRange(SQLParameters)

        Return params

      End Get
    End Property

#End Region

  End Class

End Namespace
