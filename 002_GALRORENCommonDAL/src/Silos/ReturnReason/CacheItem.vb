Imports GALROREN.Common.DAL.Silos.ReturnReason
Imports Microsoft.Data.SqlClient

Namespace Silos.ReturnReason
Partial Public Class CacheItem : Inherits Framework.CacheItem

#Region "Parameters"

  ''' <summary>
  ''' Always empty, so usp_GetReturnReason runs without parameters and IsActive is never sent to the
  ''' database.
  ''' </summary>
  ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim output As List(Of SqlParameter) = New List(Of SqlParameter)

      Return output

    End Get
  End Property

  ''' <summary>
  ''' A new copy of SQLParameters on each call, so changing one list leaves the other untouched.
  ''' </summary>
  ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get

      Dim output As New List(Of SqlParameter)
      output.AddRange(SQLParameters)

      Return output

    End Get
  End Property

#End Region

End Class
End Namespace
