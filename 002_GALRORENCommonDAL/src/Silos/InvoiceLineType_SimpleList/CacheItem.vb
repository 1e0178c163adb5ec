Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.InvoiceLineType_SimpleList
Public Class CacheItem
  Inherits DAL.Framework.CacheItem

#Region "Properties"
  ''' <summary>
  ''' The filter the entry was built with; Nothing means the full, unfiltered list was fetched.
  ''' </summary>
  Public Property ServiceItemTypeID As Integer?
#End Region

#Region "Query Properties"
  ''' <summary>
  ''' Builds a new list on each read, holding the single ServiceItemTypeID input parameter.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ServiceItemTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceItemTypeID)}
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property
#End Region

#Region "Constructors"
  Public Sub New()
  End Sub

  Public Sub New(ByVal ServiceItemTypeID As Integer?)
    Me.ServiceItemTypeID = ServiceItemTypeID
  End Sub
#End Region

#Region "Linq"
  ''' <summary>
  ''' Builds the caller's copy of a cached entry. The copy carries the requested ServiceItemTypeID
  ''' and its own table, so filtering never alters the cached MasterData.
  ''' </summary>
  Public Function ApplyLinq(ByVal ServiceItemTypeID As Integer?) As CacheItem
    Dim newItem As New CacheItem(Me.ServiceItemTypeID) With {.ServiceItemTypeID = ServiceItemTypeID}

    'Copy all other properties
    newItem.CacheItemID = Me.CacheItemID
    newItem.CacheExpiryMins = Me.CacheExpiryMins
    newItem.ExpiryDateTime = Me.ExpiryDateTime
    newItem.ProcName = Me.ProcName
    newItem.RootName = Me.RootName
    newItem.RootDisplayName = Me.RootDisplayName
    newItem.IsMaxRows = Me.IsMaxRows

    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      Dim linqData As IEnumerable(Of DataRow) = Nothing
      Try
        linqData = (From row In Me.MasterData
                   Where
          ' A Nothing filter keeps every row; otherwise only rows whose SERVICEITEMTYPEID equals
          ' the requested value are kept.
          If(newItem.ServiceItemTypeID Is Nothing, True, If(newItem.ServiceItemTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.SERVICEITEMTYPEID) = newItem.ServiceItemTypeID))
                   Select row).ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for InvoiceLineType_SimpleList", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so when nothing matches a Clone is used
      ' instead, giving the same columns and no rows.
      If linqData IsNot Nothing AndAlso linqData.Count > 0 Then
        newItem.MasterData = linqData.CopyToDataTable
      Else
        'Return empty table
        newItem.MasterData = Me.MasterData.Clone
      End If
    Else
      ' Copy duplicates both schema and rows, again leaving the cached table untouched.
      newItem.MasterData = Me.MasterData.Copy
    End If

    Return newItem
  End Function
#End Region

End Class
End Namespace
