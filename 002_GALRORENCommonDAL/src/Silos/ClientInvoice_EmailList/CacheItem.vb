Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoice_EmailList

''' <summary>
''' this extends the base class(known as Middle Tier Class) with added properties and methods
''' </summary>
''' <remarks>
''' this base class is generated
''' </remarks>
Public Class CacheItem
  Inherits Framework.CacheItem

#Region " Properties "

  ''' <summary>
  ''' Returns a List of SQLParameters for this CacheItem. 
  ''' Can be used in DataAccessLayer calls from Helper
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      ' A new empty list on every read, so the proc is called with no parameters. Callers may add
      ' to the result without changing the next read.
      Return New List(Of SqlParameter)
    End Get
  End Property

  ''' <summary>
  ''' Returns a List of LinqParameters for this CacheItem. 
  ''' Can be used in Linq expression filters.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      ' Copies the SQL parameter list, so this is empty as well.
      Dim ret As New List(Of SqlParameter)
      ret.AddRange(SQLParameters)
      Return ret
    End Get
  End Property

#End Region

#Region " Methods "

  ''' <summary>
  ''' default constructor for this MT Class
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

#End Region

End Class

End Namespace
