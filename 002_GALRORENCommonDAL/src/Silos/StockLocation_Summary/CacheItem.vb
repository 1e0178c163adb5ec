' Holds one cached StockLocation_Summary result with the three filters it was fetched with, and
' produces the copies that API.Get returns. SQLParameters turns the filters into procedure inputs.
' ApplyLinq copies the item's settings and narrows the cached rows by the requested HasNoAsset
' flag, so one stored table can serve both flag values.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_Summary

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property LocationID As Integer?
    Public Property HasAsset As Boolean
    Public Property HasNoAsset As Boolean

    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
          ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
          ParameterHelper.CreateParameter("HasAsset", SqlDbType.Bit, ParameterDirection.Input, HasAsset),
          ParameterHelper.CreateParameter("HasNoAsset", SqlDbType.Bit, ParameterDirection.Input, HasNoAsset)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim _LinqParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        _LinqParameters.AddRange(SQLParameters)
        Return _LinqParameters
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(LocationID As Integer?, HasAsset As Boolean, HasNoAsset As Boolean)
      Me.LocationID = LocationID
      Me.HasAsset = HasAsset
      Me.HasNoAsset = HasNoAsset
    End Sub

    ''' <summary>
    ''' The parameter shadows the property: Me.HasNoAsset goes to the constructor, then the
    ''' initializer below overwrites it with the requested value, since initializers run after the
    ''' constructor.
    ''' </summary>
    Public Function ApplyLinq(HasNoAsset As Boolean) As CacheItem

      Dim result = New CacheItem(LocationID, HasAsset, Me.HasNoAsset) With {
        .HasNoAsset = HasNoAsset,
        .CacheItemID = CacheItemID,
        .CacheExpiryMins = CacheExpiryMins,
        .ExpiryDateTime = ExpiryDateTime,
        .ProcName = ProcName,
        .RootName = RootName,
        .RootDisplayName = RootDisplayName,
        .IsMaxRows = IsMaxRows
      }

      ' SQLParameters always yields three entries, so this branch is the one taken.
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        Dim rows As IEnumerable(Of DataRow)
        Try
          ' With the flag False every row passes; with it True only rows whose HASNOASSET column
          ' is True remain. Ten cached rows with three flagged give three.
          rows = (From row In MasterData.AsEnumerable
                  Where (Not result.HasNoAsset) OrElse (result.HasNoAsset AndAlso row.Field(Of Boolean)(Fields.HASNOASSET) = True)
                  Select row).ToList()
        Catch e As Exception
          ' Any failure, such as a null HASNOASSET value read as Boolean, is rewrapped naming this
          ' silo with the original as the inner exception.
          Throw New Exception("Linq filtering exception for StockLocation_Summary", e)
        End Try

        ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone, which copies
        ' only the schema.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          result.MasterData = rows.CopyToDataTable
        Else
          result.MasterData = MasterData.Clone
        End If

      Else
        ' Copy duplicates schema and rows, so callers cannot alter the cached table.
        result.MasterData = MasterData.Copy
      End If

      Return result

    End Function

  End Class

End Namespace
