' Holds one cached result of the destruction-list procedure together with the seven request values
' that produced it. Those values build the stored procedure's parameters and also serve as the
' cache key that the API compares against. ApplyLinq turns a cached entry into the answer for a
' possibly narrower request: it copies the entry's metadata onto a new item and filters the cached
' rows in memory by the four optional asset, contract and service filters.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices

Namespace Silos.SalesOrderLine_ProcessingDestructionList
Partial Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' Request values, where Nothing means the filter was not supplied.
    ''' </summary>
    Public Property DateFrom As Date? = Nothing
    Public Property DateTo As Date? = Nothing
    Public Property AssetModelID As Integer? = Nothing
    Public Property AssetTypeID As Integer? = Nothing
    Public Property ConsignmentClientID As Integer? = Nothing
    Public Property ServiceContractID As Integer? = Nothing
    Public Property ServiceTypeID As Integer? = Nothing


    ''' <summary>
    ''' Return List of sql parameters (Excluding Top Rows/GetData params) 
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Parameter names and SQL types must match the stored procedure, and each property
            ' value, including Nothing, is passed to ParameterHelper.CreateParameter unchanged.
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("DateFrom", SqlDbType.DateTime, ParameterDirection.Input, DateFrom),
                ParameterHelper.CreateParameter("DateTo", SqlDbType.DateTime, ParameterDirection.Input, DateTo),
                ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()
        'needed for deserialization
    End Sub


    Public Sub New(ByVal DateFrom? As Date, ByVal DateTo? As Date, ByVal AssetModelID? As Integer, ByVal AssetTypeID? As Integer, ByVal ConsignmentClientID? As Integer, ByVal ServiceContractID? As Integer, ByVal ServiceTypeID? As Integer)
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
        Me.ServiceContractID = ServiceContractID
        Me.ServiceTypeID = ServiceTypeID
    End Sub



#Region " Cache Parameters "




#End Region

#Region " Constructor "



		''' <summary>
		''' Called on the entry that holds the rows, whether cached or newly loaded; the arguments
		''' are the caller's requested filters, which may be narrower than the entry's own.
		''' </summary>
		Public Function ApplyLinq(
		 ByVal AssetModelID As Integer?,
		 ByVal AssetTypeID As Integer?,
		 ByVal ServiceContractID As Integer?,
		 ByVal ServiceTypeID As Integer?) As CacheItem
			' Starts from this entry's values, then overwrites the four filterable IDs with the
			' requested ones. The returned item thus reports the filters actually applied, while
			' its dates and client stay those of the entry, which the lookup already required to
			' match.
			Dim result As New CacheItem(DateFrom, DateTo, Me.AssetModelID, Me.AssetTypeID, ConsignmentClientID, Me.ServiceContractID, Me.ServiceTypeID)
			result.AssetModelID = AssetModelID
			result.AssetTypeID = AssetTypeID
			result.ServiceContractID = ServiceContractID
			result.ServiceTypeID = ServiceTypeID
			' The result carries the source entry's id and expiry, so CacheExists on its id refers
			' to the cached entry.
			result.CacheItemID = CacheItemID
			result.CacheExpiryMins = CacheExpiryMins
			result.ExpiryDateTime = ExpiryDateTime
			result.ProcName = ProcName
			result.RootName = RootName
			result.RootDisplayName = RootDisplayName
			result.IsMaxRows = IsMaxRows
			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim linqResult As IEnumerable(Of DataRow)
				Try
					' A Nothing filter keeps every row, and a set filter keeps only rows whose
					' column equals it. Example: AssetModelID Nothing and ServiceTypeID 3 keep
					' every row whose SERVICETYPEID is 3. ToList runs the query here, so its
					' errors surface inside this Try.
					linqResult = (From row In MasterData
												Where (If(result.AssetModelID Is Nothing,
														True, row.Field(Of Integer?)(Fields.ASSETMODELID) = result.AssetModelID) AndAlso
														If(result.AssetTypeID Is Nothing,
														True, row.Field(Of Integer?)(Fields.ASSETTYPEID) = result.AssetTypeID) AndAlso
														If(result.ServiceContractID Is Nothing,
														True, row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = result.ServiceContractID) AndAlso
														If(result.ServiceTypeID Is Nothing,
														True, row.Field(Of Integer?)(Fields.SERVICETYPEID) = result.ServiceTypeID)
												)
												Select row).ToList()
				Catch ex As Exception
					' Reading a column as Integer? can fail here, and such an error is rethrown
					' with the silo name, keeping the original as InnerException.
					Throw New Exception($"Linq filtering exception for SalesOrderLine_ProcessingDestructionList", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so when no rows match the result
				' gets MasterData.Clone instead: an empty table with the cached columns.
				If linqResult IsNot Nothing AndAlso linqResult.Count > 0 Then
					result.MasterData = linqResult.CopyToDataTable
				Else
					result.MasterData = MasterData.Clone
				End If
			Else
				' copy in case CGMD in cache is disposed for any reason
				result.MasterData = MasterData.Copy
			End If
			Return result
		End Function

#End Region

End Class
End Namespace
