' Framework cache item for the status list. Its parameter lists are empty because the status
' procedure takes no inputs.
Imports System.Collections.Generic
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetPreCheckInStatus
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " SQL Parameters "

  ''' <summary>
  ''' Always an empty list.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return (New List(Of SqlParameter) From {
             }
             )
    End Get
  End Property

#End Region

#Region " Linq Parameters "

  ''' <summary>
  ''' A new empty list on each read.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim ls As New List(Of SqlParameter)
      ls.AddRange(Me.SQLParameters)
      Return (ls)
    End Get
  End Property

#End Region

End Class
End Namespace
