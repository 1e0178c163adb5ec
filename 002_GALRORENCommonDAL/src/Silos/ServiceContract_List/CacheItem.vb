Imports Microsoft.Data.SqlClient

Namespace Silos.ServiceContract_List
''' <summary>
''' One cached fetch for a single parameter set, plus the rows returned for it.
''' </summary>
Public Class CacheItem
		Inherits Framework.CacheItem

#Region "Default Properties"

#End Region

#Region "Non Default Properties"
		Public Property AssetTypeID As System.Int32?

    Public Property ClientID As System.Int32?

    ''' <summary>
    ''' False means no filter and True means active rows only. Inactive-only cannot be requested.
    ''' </summary>
    Public Property IsActive As System.Boolean

    Public Property ServiceTypeID As System.Int32?

    ''' <summary>
    ''' Same rule as IsActive: False means no filter.
    ''' </summary>
    Public Property IsDefault As System.Boolean

    ''' <summary>
    ''' Sent only to the stored procedure. The in-memory filter ignores it.
    ''' </summary>
    Public Property DBSearchText As System.String
#End Region

#Region "SQL Parameters"
		''' <summary>
		''' Builds new parameter objects on each read.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
					DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID),
					DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive),
					DAL.Helpers.ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceTypeID),
					DAL.Helpers.ParameterHelper.CreateParameter("IsDefault", SqlDbType.Bit, ParameterDirection.Input, Me.IsDefault),
					DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText)}
			End Get
		End Property
#End Region

#Region "Linq Parameters"
		''' <summary>
		''' Always contains the six SQL parameters, so its Count is never zero and ApplyLinq always
		''' filters.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim params As New List(Of SqlParameter)
				params.AddRange(Me.SQLParameters)
				'As well as (or instead of) the proc parameters, add whatever columns are needed for linq filtering, typically columns that are no returned by the DB but are added for the linq filter
				'For example, when refreshing other lists from inside the dialog, the dialog instance ID is passed to the SQL so it know which row of data to return, because linq needs to filter it 
				'by CLIENTID, then CLIENTID must be added to the LinqParameters list here.
				Return params
			End Get
		End Property
#End Region

#Region "Constructors"
		Sub New()
		End Sub

		Sub New(ByVal AssetTypeID As System.Int32?, ByVal ClientID As System.Int32?, ByVal IsActive As System.Boolean, ByVal ServiceTypeID As System.Int32?, ByVal IsDefault As System.Boolean, ByVal DBSearchText As System.String)
			Me.AssetTypeID = AssetTypeID
			Me.ClientID = ClientID
			Me.IsActive = IsActive
			Me.ServiceTypeID = ServiceTypeID
			Me.IsDefault = IsDefault
			Me.DBSearchText = DBSearchText
		End Sub
#End Region

#Region "Apply Linq"
		''' <summary>
		''' Returns a new item filtered from MasterData. Me and its table are left unchanged.
		''' DBSearchText is carried over from Me.
		''' </summary>
		Public Function ApplyLinq(ByVal AssetTypeID As System.Int32?, ByVal ClientID As System.Int32?, ByVal IsActive As System.Boolean, ByVal ServiceTypeID As System.Int32?, ByVal IsDefault As System.Boolean) As CacheItem

			'Create a new cache item with all non filtered properies ased
			Dim response As New CacheItem(Me.AssetTypeID, Me.ClientID, Me.IsActive, Me.ServiceTypeID, Me.IsDefault, DBSearchText)

			'Apply all linq criteria
			response.AssetTypeID = AssetTypeID
			response.ClientID = ClientID
			response.IsActive = IsActive
			response.ServiceTypeID = ServiceTypeID
			response.IsDefault = IsDefault

			'Copy non filter relevant properties to the response
			response.CacheItemID = Me.CacheItemID
			response.CacheExpiryMins = Me.CacheExpiryMins
			response.ExpiryDateTime = Me.ExpiryDateTime
			response.ProcName = Me.ProcName
			response.RootName = Me.RootName
			response.RootDisplayName = Me.RootDisplayName
			response.IsMaxRows = Me.IsMaxRows

			'From this point, don't reference Me except for use of MasterData datatable
			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim linqResult As IEnumerable(Of DataRow)
				Try
					' A Nothing or False criterion matches every row. ToList runs the query here, so
					' errors reading row fields surface inside this Try, not at Count and
					' CopyToDataTable below.
					linqResult = (From row In Me.MasterData Where (response.AssetTypeID Is Nothing OrElse (row.Field(Of System.Int32?)(Fields.ASSETTYPEID) = response.AssetTypeID)) AndAlso (response.ClientID Is Nothing OrElse (row.Field(Of System.Int32?)(Fields.CLIENTID) = response.ClientID)) AndAlso (response.IsActive = False OrElse response.IsActive = row.Field(Of System.Boolean)(Fields.ISACTIVE)) AndAlso (response.ServiceTypeID Is Nothing OrElse (row.Field(Of System.Int32?)(Fields.SERVICETYPEID) = response.ServiceTypeID)) AndAlso (response.IsDefault = False OrElse response.IsDefault = row.Field(Of System.Boolean)(Fields.ISDEFAULT))).ToList()
				Catch Excep As Exception
					Throw New Exception("Linq filtering exception for ServiceContract_List", Excep)
				End Try

				' CopyToDataTable throws on an empty sequence. No matches therefore give an empty
				' table with the same columns.
				If linqResult IsNot Nothing AndAlso linqResult.Count > 0 Then
					response.MasterData = linqResult.CopyToDataTable
				Else
					response.MasterData = Me.MasterData.Clone
				End If
			Else
				' Duplicates both schema and rows so the caller cannot alter the cached table.
				response.MasterData = Me.MasterData.Copy
			End If

			Return response

		End Function

#End Region

End Class
End Namespace
