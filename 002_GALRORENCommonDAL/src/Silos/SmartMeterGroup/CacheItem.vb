' Extends the framework cache item for SmartMeterGroup with parameter lists; both return new,
' empty lists on each read, so the stored procedure runs without parameters.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SmartMeterGroup
Public Class CacheItem
  Inherits DAL.Framework.CacheItem

  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter)
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
    Get
      Dim result As New List(Of SqlParameter)
      result.AddRange(SQLParameters)
      Return result
    End Get
  End Property


  Public Sub New()
  End Sub

End Class
End Namespace
