' Supplies ReportType's stored-procedure parameters. SQLParameters builds a new, empty list on
' each read, and LinqParameters returns a separate list holding whatever SQLParameters contains.
Imports Microsoft.Data.SqlClient

Namespace Silos.ReportType
Public Class CacheItem : Inherits Framework.CacheItem

  ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim output As List(Of SqlParameter) = New List(Of SqlParameter)


      Return output

    End Get
  End Property

  ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get

      Dim output As New List(Of SqlParameter)
      output.AddRange(SQLParameters)

      Return output

    End Get
  End Property

End Class
End Namespace
