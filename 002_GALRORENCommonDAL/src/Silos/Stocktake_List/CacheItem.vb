' Holds the seven filter values of a Stocktake_List request together with the cached rows
' inherited from the framework cache item, and turns those values into stored-procedure
' parameters. SQLParameters is what gets sent to the database. ApplyLinq re-filters an already
' loaded MasterData in memory on five of the values, so a broad cached result can answer a
' narrower request. ApplyLinq does not alter the item it is called on: it returns a new item
' carrying the filtered table plus the cache identity and expiry fields.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient


Namespace Silos.Stocktake_List
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property LocationID As Integer?
    Public Property StocktakeRef As String
	Public Property StocktakeTypeID As Integer?
	Public Property DateFrom As Date?
    Public Property DateTo As Date?
    Public Property ConsignmentClientID As Integer?
    Public Property StocktakeStatusID As Integer?


    ''' <summary>
    ''' Builds a new list on every read from the current property values, in the order LocationID,
    ''' StocktakeRef, StocktakeTypeID, DateFrom, DateTo, ConsignmentClientID, StocktakeStatusID,
    ''' with the two dates typed as SQL Date.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                                                 ParameterHelper.CreateParameter("StocktakeRef", SqlDbType.VarChar, ParameterDirection.Input, StocktakeRef),
                                                 ParameterHelper.CreateParameter("StocktakeTypeID", SqlDbType.Int, ParameterDirection.Input, StocktakeTypeID),
                                                 ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                                                 ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                                           ParameterHelper.CreateParameter("StocktakeStatusID", SqlDbType.Int, ParameterDirection.Input, StocktakeStatusID)}
        End Get

    End Property

    ''' <summary>
    ''' Returns a separate list holding the same entries as SQLParameters; ApplyLinq only checks
    ''' that it is non-empty before filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            'We can be coded in one place to be applied in two places
            Dim _Params = New List(Of SqlParameter)
            _Params.AddRange(SQLParameters)

            Return _Params
        End Get
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets all seven filter values; ApplyLinq starts from this item's values through this
    ''' constructor and then overrides five of them.
    ''' </summary>
    Public Sub New(LocationID As Integer?, StocktakeRef As String, StocktakeTypeID As Integer?, DateFrom As Date?, DateTo As Date?, ConsignmentClientID As Integer?, StocktakeStatusID As Integer?)
        Me.LocationID = LocationID
        Me.StocktakeRef = StocktakeRef
        Me.StocktakeTypeID = StocktakeTypeID
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.ConsignmentClientID = ConsignmentClientID
        Me.StocktakeStatusID = StocktakeStatusID

    End Sub

    ''' <summary>
    ''' Returns a new item whose five filters come from the arguments, while DateFrom and DateTo
    ''' keep this item's values; rows of MasterData are kept only where every non-null argument
    ''' matches. Example: LocationID 3 and StocktakeRef "st01" with the rest Nothing keep rows whose
    ''' LOCATIONID is 3 and whose STOCKTAKEREF is "ST01" in any letter case.
    ''' </summary>
    Public Function ApplyLinq(LocationID As Integer?, StocktakeRef As String, StocktakeTypeID As Integer?, ConsignmentClientID As Integer?, StocktakeStatusID As Integer?) As CacheItem 'Send what we like - we only filter if the cacheitem paraneter has a value


        Dim _CacheItem = New CacheItem(Me.LocationID, Me.StocktakeRef, Me.StocktakeTypeID, Me.DateFrom, Me.DateTo, Me.ConsignmentClientID, Me.StocktakeStatusID) With {.LocationID = LocationID,
                                                                                     .StocktakeRef = StocktakeRef,
                                                                                     .StocktakeTypeID = StocktakeTypeID,
                                                                                     .ConsignmentClientID = ConsignmentClientID,
                                                                                     .StocktakeStatusID = StocktakeStatusID}


        ' Carries the cache identity, expiry, procedure and naming fields over, so the filtered
        ' copy still reports the cache entry it came from.
        _CacheItem.CacheItemID = Me.CacheItemID
        _CacheItem.CacheExpiryMins = Me.CacheExpiryMins
        _CacheItem.ExpiryDateTime = Me.ExpiryDateTime
        _CacheItem.ProcName = Me.ProcName
        _CacheItem.RootName = Me.RootName
        _CacheItem.RootDisplayName = Me.RootDisplayName
        _CacheItem.IsMaxRows = Me.IsMaxRows
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim results As IEnumerable(Of DataRow)
            Try
                ' A null filter value lets every row through. StocktakeRef is compared after
                ' upper-casing both sides, with a null column read as an empty string. Dates are
                ' not filtered here.
                results = (From row In Me.MasterData()
                           Where (_CacheItem.LocationID Is Nothing OrElse (_CacheItem.LocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = _CacheItem.LocationID)) AndAlso
                                 (_CacheItem.StocktakeRef Is Nothing OrElse (_CacheItem.StocktakeRef IsNot Nothing AndAlso If(row.Field(Of String)(Fields.STOCKTAKEREF), "").ToUpper = _CacheItem.StocktakeRef.ToUpper)) AndAlso
                                 (_CacheItem.StocktakeTypeID Is Nothing OrElse (_CacheItem.StocktakeTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKTAKETYPEID) = _CacheItem.StocktakeTypeID)) AndAlso
                                 (_CacheItem.ConsignmentClientID Is Nothing OrElse (_CacheItem.ConsignmentClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = _CacheItem.ConsignmentClientID)) AndAlso
                                 (_CacheItem.StocktakeStatusID Is Nothing OrElse (_CacheItem.StocktakeStatusID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKTAKESTATUSID) = _CacheItem.StocktakeStatusID))
                           Select row).ToList()
            Catch ex As Exception
                ' Wraps any failure with the silo name and keeps the original as the inner
                ' exception; a missing column or a column that cannot be read as Integer are
                ' examples of such failures.
                Throw New Exception("Linq filtering exception for Stocktake_List", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when nothing matches the code uses
            ' Clone, which keeps the columns but no rows.
            If results IsNot Nothing AndAlso results.Count > 0 Then
                _CacheItem.MasterData = results.CopyToDataTable()
            Else
                _CacheItem.MasterData = Me.MasterData.Clone 'an empty table
            End If

        Else
            ' Copy duplicates schema and rows, so the returned table is independent of the cached
            ' one.
            _CacheItem.MasterData = Me.MasterData.Copy
        End If

        Return _CacheItem

    End Function

End Class
End Namespace
