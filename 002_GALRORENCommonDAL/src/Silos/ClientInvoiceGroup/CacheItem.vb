' Holds one cached result of the invoice group query, together with the filter values it was
' fetched with. The same values feed the stored procedure parameters and the in-memory filter.
' ApplyLinq lets a broader cached result answer a narrower request without a database round trip.
' It copies the cache metadata, filters the rows by client and active flag, and returns a new
' item. The Fields module supplies the column names that the filter reads from each row.
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceGroup
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

	''' <summary>
	''' Nothing means no client filter, so rows for every client are returned.
	''' </summary>
	Public Property ClientID() As Integer?
	''' <summary>
	''' Only narrows when True; False means active and inactive rows are both included, not inactive
	''' only.
	''' </summary>
	Public Property IsActive() As Boolean
	''' <summary>
	''' Built anew on each read, so callers get fresh SqlParameter objects that can be added to a
	''' command without being tied to an earlier one.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From
			{
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
			}
		End Get
	End Property
	''' <summary>
	''' A separate copy of SQLParameters; ApplyLinq only checks its count to decide whether to
	''' filter.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim _params As New List(Of SqlParameter)
			_params.AddRange(SQLParameters)
			Return _params
		End Get
	End Property
	Public Sub New()
		'nothing
	End Sub
	Public Sub New(
			ByVal ClientID As Integer?,
			ByVal IsActive As Boolean
		)
		Me.ClientID = ClientID
		Me.IsActive = IsActive
	End Sub

	''' <summary>
	''' Returns a new item that shares the source's cache identity and expiry but holds only the
	''' matching rows. The source's MasterData is left unchanged.
	''' </summary>
	Public Function ApplyLinq(
			ByVal ClientID As Integer?,
			ByVal IsActive As Boolean
		) As CacheItem

		' The constructor values are overwritten straight away by the requested filter, so the
		' result reflects the arguments and not this item's own filter.
		Dim _cachedObject = New CacheItem(Me.ClientID, Me.IsActive)
		_cachedObject.ClientID = ClientID
		_cachedObject.IsActive = IsActive
		_cachedObject.CacheItemID = CacheItemID
		_cachedObject.CacheExpiryMins = CacheExpiryMins
		_cachedObject.ExpiryDateTime = ExpiryDateTime

		_cachedObject.ProcName = ProcName
		_cachedObject.RootName = RootName
		_cachedObject.RootDisplayName = RootDisplayName
		_cachedObject.IsMaxRows = IsMaxRows
		If (LinqParameters IsNot Nothing) AndAlso (LinqParameters.Count > 0) Then
			Dim _data As IEnumerable(Of DataRow)
			Try
				' A row is kept if it matches the client (or no client was given) and, when
				' IsActive is True, the row is active. For example, ClientID 5 with IsActive False
				' keeps every row whose CLIENTID is 5.
				_data =
				(From row In MasterData
				Where (Not _cachedObject.ClientID.HasValue OrElse (_cachedObject.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = _cachedObject.ClientID)) AndAlso
					(Not _cachedObject.IsActive OrElse (_cachedObject.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
				Select row).ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for ClientInvoiceGroup", ex)
			End Try
			' CopyToDataTable needs at least one row, so an empty match is handled separately.
			If _data IsNot Nothing AndAlso _data.Count > 0 Then
				_cachedObject.MasterData = _data.CopyToDataTable
			Else
				' Clone gives the same columns with no rows, so callers see an empty table rather
				' than Nothing.
				_cachedObject.MasterData = MasterData.Clone
			End If
		Else
			_cachedObject.MasterData = MasterData.Copy
		End If
		Return _cachedObject
	End Function
End Class

''' <summary>
''' Column names in the query result; the filter in ApplyLinq reads CLIENTID and ISACTIVE through
''' these.
''' </summary>
Public Module Fields
	Public CLIENTID As String = "CLIENTID"
	Public CLIENTINVOICEGROUPID As String = "CLIENTINVOICEGROUPID"
	Public CLIENTINVOICEGROUPNAME As String = "CLIENTINVOICEGROUPNAME"
	Public DESCRIPTION As String = "DESCRIPTION"
	Public ISACTIVE As String = "ISACTIVE"
	Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
	Public SALESORDERCOUNT As String = "SALESORDERCOUNT"
	Public CLIENTNAME As String = "CLIENTNAME"
End Module
End Namespace
