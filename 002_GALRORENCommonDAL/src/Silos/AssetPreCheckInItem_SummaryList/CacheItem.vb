' Extends the framework cache item with the two optional dates that key this list. It turns them
' into input parameters for the stored procedure, and API.Get compares them to find cached
' matches.
Imports System.Collections.Generic
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetPreCheckInItem_SummaryList
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties and Methods "

  ''' <summary>
  ''' Leaves both dates Nothing.
  ''' </summary>
  Public Sub New()
  End Sub

  Public Sub New(AddedFromDate As Date?, AddedToDate As Date?)
    Me.AddedFromDate = AddedFromDate
    Me.AddedToDate = AddedToDate
  End Sub

#End Region

#Region " SQL Parameters "

  Public Property AddedFromDate As Date?
  Public Property AddedToDate As Date?
  ''' <summary>
  ''' Built anew on each read; SqlDbType.Date carries only the date part to the database.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("AddedFromDate", SqlDbType.Date, ParameterDirection.Input, Me.AddedFromDate),
        ParameterHelper.CreateParameter("AddedToDate", SqlDbType.Date, ParameterDirection.Input, Me.AddedToDate)
              }
    End Get
  End Property

#End Region

#Region " Linq Parameters "

  ''' <summary>
  ''' A separate list holding the same parameters as SQLParameters.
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
