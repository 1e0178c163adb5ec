' Defines a cache item that supplies no stored-procedure or Linq parameters, along with a USERNAME
' column-name constant.
Option Explicit On
Option Strict On
Imports Microsoft.Data

Namespace Silos.SQLUser_Invalid

Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem
  Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      Return parameters
    End Get
  End Property
  Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      ' Linq parameters copy the procedure parameters into a new list, which is always empty here.
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property
End Class

Public Module Fields

  Public USERNAME As String = "USERNAME"

End Module

End Namespace
