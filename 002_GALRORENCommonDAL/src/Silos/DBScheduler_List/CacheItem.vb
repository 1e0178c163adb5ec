Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.DBScheduler_List
  ''' <summary>
  ''' Represents a set of records retrieved using a particular set of parameters with 
  ''' methods to extract various forms of the record set.
  ''' </summary>
  ''' <remarks>
  ''' A CacheItem object is stored in the CacheItemList (a memory-based collection of
  ''' CacheItem objects). Each CacheItem can be queried in many 
  ''' different ways to filter and return information.
  ''' </remarks>
  Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' The procedure takes no parameters, so this is always an empty list, built anew on each read.
    ''' </summary>
    ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameterList As New List(Of SqlParameter)
        Return parameterList
      End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters, so this list is always empty too.
    ''' </summary>
    ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameterList As New List(Of SqlParameter)
        parameterList.AddRange(SQLParameters)
        Return parameterList
      End Get
    End Property

  End Class
End Namespace
