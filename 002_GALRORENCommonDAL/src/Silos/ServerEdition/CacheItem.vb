Imports Microsoft.Data

Namespace Silos.ServerEdition

   ''' <summary>
   ''' Cache entry for the server edition read; the procedure takes no parameters.
   ''' </summary>
   Public Class CacheItem
      Inherits Framework.CacheItem

      ''' <summary>
      ''' Template configuration of Parameters for the Sql to execute against the database
      ''' </summary>
      ''' <returns></returns>
      Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
         Get
            ' A new empty list on each call, so callers may change it freely.
            Dim lParams As New List(Of SqlClient.SqlParameter)
            Return lParams
         End Get
      End Property

      ''' <summary>
      ''' Template configuration of passing a list of Parameters for a LINQ Query
      ''' </summary>
      ''' <returns></returns>
      Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
         Get
            Dim lParams As New List(Of SqlClient.SqlParameter)
            lParams.AddRange(SQLParameters)
            Return lParams
         End Get
      End Property

   End Class

End Namespace
