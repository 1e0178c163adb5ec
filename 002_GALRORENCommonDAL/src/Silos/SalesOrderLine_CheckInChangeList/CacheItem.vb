' Carries the criteria for one call of the check-in change list procedure and the rows it
' returned, on top of the shared cache item base. SQLParameters turns the criteria into procedure
' inputs, and ApplyLinq cuts a cached result down to a narrower request without another database
' call.
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_CheckInChangeList
Public Class CacheItem
	Inherits DAL.Framework.CacheItem

	Public Property SalesOrderID As Integer?
	Public Property ConsignmentClientID As Integer?
	Public Property CheckedInDateFrom As Date?
	Public Property CheckedInDateTo As Date?
    Public Property IsServiceContractDiff As Boolean

    ''' <summary>
    ''' Builds a new list on every read from the current property values, in the order given here.
    ''' The two dates are sent as SQL dates.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter)({
				DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
				DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
				DAL.Helpers.ParameterHelper.CreateParameter("CheckedInDateFrom", SqlDbType.Date, ParameterDirection.Input, CheckedInDateFrom),
				DAL.Helpers.ParameterHelper.CreateParameter("CheckedInDateTo", SqlDbType.Date, ParameterDirection.Input, CheckedInDateTo),
                DAL.Helpers.ParameterHelper.CreateParameter("IsServiceContractDiff", SqlDbType.Bit, ParameterDirection.Input, IsServiceContractDiff)
            })
		End Get
	End Property
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim l = New List(Of SqlClient.SqlParameter)
			l.AddRange(SQLParameters)
			Return l
		End Get
	End Property

	Public Sub New()

	End Sub

	Public Sub New(
		ByVal SalesOrderID As Integer?,
		ByVal ConsignmentClientID As Integer?,
		ByVal CheckedInDateFrom As Date?,
		ByVal CheckedInDateTo As Date?,
		ByVal IsServiceContractDiff As Boolean
	)

		Me.SalesOrderID = SalesOrderID
		Me.ConsignmentClientID = ConsignmentClientID
		Me.CheckedInDateFrom = CheckedInDateFrom
		Me.CheckedInDateTo = CheckedInDateTo
		Me.IsServiceContractDiff = IsServiceContractDiff

	End Sub

	''' <summary>
	''' Returns a copy of this item holding only the rows that match the request's sales order,
	''' client and difference flag. The date range is kept from this item, since the cache lookup in
	''' Get matches dates exactly.
	''' </summary>
	Public Function ApplyLinq(ByVal SalesOrderID As Integer?, ByVal ConsignmentClientID As Integer?, ByVal IsServiceContractDiff As Boolean) As CacheItem
		'create a copy of the current cache item
		Dim newCi As New CacheItem(Me.SalesOrderID, Me.ConsignmentClientID, Me.CheckedInDateFrom, Me.CheckedInDateTo, Me.IsServiceContractDiff)
		' The request's own values replace the cached ones. For example, a cached item with
		' SalesOrderID Nothing that holds orders 5 and 7 yields only the order 5 rows when 5 is
		' asked for.
		newCi.SalesOrderID = SalesOrderID
		newCi.ConsignmentClientID = ConsignmentClientID
		newCi.IsServiceContractDiff = IsServiceContractDiff
		' Keeps the cache identity, expiry and max-rows flag, so the caller sees the same cache
		' state as the stored item.
		newCi.CacheItemID = CacheItemID
		newCi.CacheExpiryMins = CacheExpiryMins
		newCi.ExpiryDateTime = ExpiryDateTime
		newCi.ProcName = ProcName
		newCi.RootName = RootName
		newCi.RootDisplayName = RootDisplayName
		newCi.IsMaxRows = IsMaxRows


		'apply linq to the data
		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim filteredData As IEnumerable(Of DataRow)

			Try
				' ToList reads the rows here, inside the Try, so Field errors surface and are
				' wrapped here. A DBNull difference flag throws only when the request asks for
				' differences.
				filteredData = MasterData.AsEnumerable.Where(Function(row) _
												  (newCi.SalesOrderID Is Nothing OrElse row.Field(Of Integer?)(Fields.SALESORDERID) = newCi.SalesOrderID) _
												  AndAlso (newCi.ConsignmentClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = newCi.ConsignmentClientID) _
												  AndAlso (Not newCi.IsServiceContractDiff OrElse (newCi.IsServiceContractDiff AndAlso row.Field(Of Boolean)(Fields.ISSERVICECONTRACTDIFF))) _
												  ).Select(Function(row) row).ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for SalesOrderLine_CheckInChangeList", ex)
			End Try

			If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
				newCi.MasterData = filteredData.CopyToDataTable
			Else
				' CopyToDataTable throws when it is given no rows, so an empty match yields an
				' empty table with the cached schema instead.
				newCi.MasterData = MasterData.Clone
			End If
		Else
			' Copy keeps both the schema and the rows, unlike Clone above.
			newCi.MasterData = MasterData.Copy
		End If

		Return newCi
	End Function
End Class
End Namespace
