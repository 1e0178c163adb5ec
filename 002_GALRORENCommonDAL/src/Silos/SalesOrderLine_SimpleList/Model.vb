' Defines the cached item for the simple list. It holds the two optional IDs, turns them into
' stored-procedure parameters, and produces filtered views of its master table for each caller.
' The API fetches with SQLParameters and then calls ApplyLinq on whichever item it found or
' created, passing the IDs that were actually requested.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_SimpleList
Public Class CacheExpiry
End Class
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property AssetID As Integer?
    Public Property SalesOrderLineID As Integer?

    ''' <summary>
    ''' Built anew on every read, so each command receives parameter objects that no other
    ''' collection owns.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From
            {
                ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID),
                ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim pList As New List(Of SqlClient.SqlParameter)
            pList.AddRange(SQLParameters)

            Return pList
        End Get
    End Property


    Public Sub New()
        Call MyBase.New()
    End Sub

    Public Sub New(AssetID As Integer?, SalesOrderLineID As Integer?)
        Call MyBase.New()

        Me.AssetID = AssetID
        Me.SalesOrderLineID = SalesOrderLineID
    End Sub

	Public Function ApplyLinq(AssetID As Integer?, SalesOrderLineID As Integer?, WebUID As Integer?) As CacheItem
		' The copy starts with this item's IDs and then takes the requested ones, which are what
		' the filter below compares against.
		Dim _cacheItem As CacheItem = New CacheItem(Me.AssetID, Me.SalesOrderLineID)
		_cacheItem.AssetID = AssetID
		_cacheItem.SalesOrderLineID = SalesOrderLineID
		_cacheItem.CacheItemID = Me.CacheItemID
		_cacheItem.CacheExpiryMins = Me.CacheExpiryMins
		_cacheItem.ExpiryDateTime = Me.ExpiryDateTime
		_cacheItem.ProcName = Me.ProcName
		_cacheItem.RootName = Me.RootName
		_cacheItem.RootDisplayName = Me.RootDisplayName
		_cacheItem.IsMaxRows = Me.IsMaxRows

		'apply row security if passed
		Dim clientIDs As New List(Of Integer?)
		If WebUID.HasValue Then
			' Collects the distinct CLIENTID values from this user's row-security data. Without a
			' WebUID the list stays empty and is never consulted.
			clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
		End If

		'if no linq params - get a copy of the master dt (simple filters => already in master)
		If WebUID.HasValue OrElse (Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0) Then
			'apply linq filters to master data
			Dim rows As IEnumerable(Of DataRow)

			' Example: a user allowed clients 3 and 7 who asks for AssetID 5 keeps rows with
			' ASSETID 5 and CLIENTID 3, 7 or null, and drops a row with CLIENTID 9.
			Try
				' Rows with a null CLIENTID pass the security filter. ToList evaluates it here,
				' inside the Try, before rows.Count and CopyToDataTable below.
				rows = (From row As DataRow In Me.MasterData
						Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True) AndAlso
								If(_cacheItem.AssetID.HasValue, row.Field(Of Integer?)(Fields.ASSETID) = _cacheItem.AssetID, True) AndAlso
								If(_cacheItem.SalesOrderLineID.HasValue, row.Field(Of Integer?)(Fields.SALESORDERLINEID) = _cacheItem.SalesOrderLineID, True)
						Select row).ToList()

			Catch ex As Exception
				' Not finalised here: the wrapped exception propagates out of API.Get, whose outer
				' block has only a Finally.
				Throw New Exception("Linq filtering exception for SalesOrderLine_SimpleList", ex)
			End Try

			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				' CopyToDataTable cannot build a table from an empty sequence, hence the branch.
				_cacheItem.MasterData = rows.CopyToDataTable
			Else
				' Clone keeps the master's columns with no rows, so an empty result still has the
				' expected schema.
				_cacheItem.MasterData = Me.MasterData.Clone
			End If
		Else
			' Copy duplicates both schema and rows, so the caller never edits the cached table.
			_cacheItem.MasterData = Me.MasterData.Copy
		End If

		'return the view
		Return _cacheItem
	End Function
End Class

End Namespace
