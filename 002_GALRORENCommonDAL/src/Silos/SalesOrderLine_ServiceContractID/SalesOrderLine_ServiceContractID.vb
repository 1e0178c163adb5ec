' Holds the inputs for one call of a stored procedure: ten nullable values, of which AssetSerialNo
' is a string and the rest are integers. It turns them into SQL input parameters on demand for a
' command. CacheItem inherits the base cache entry from DAL.Framework and adds these inputs and
' their parameter lists. The Fields module gives upper-case name constants. Besides the parameter
' names, it includes names such as SERVICECONTRACTID and many IS… flags that no property here
' uses.
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_ServiceContractID

	Public Class CacheItem
		Inherits DAL.Framework.CacheItem

		#Region "Parameters"
		Public Property AssetModelID As Integer?
		Public Property AssetSerialNo As String
		Public Property AssetTypeID As Integer?
		Public Property ManufacturerID As Integer?
		Public Property SalesOrderLineID As Integer?
		Public Property ManufactureYear As Integer?
		Public Property SalesOrderID As Integer?
		Public Property AssetMatchTypeID As Integer?
		Public Property SuggestedOwnerClientID As Integer?
		Public Property WebUID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				' Each read builds new SqlParameter objects from the current property values, so
				' changes made after construction are picked up. A fresh list also avoids reusing
				' one parameter object in two commands, which ADO.NET rejects while it still
				' belongs to another collection. AssetSerialNo is sent as VarChar and every other
				' value as Int.
				Return New List(Of SqlClient.SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
																DAL.Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
																DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
																DAL.Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
																DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID),
																DAL.Helpers.ParameterHelper.CreateParameter("ManufactureYear", SqlDbType.Int, ParameterDirection.Input, ManufactureYear),
																DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
																DAL.Helpers.ParameterHelper.CreateParameter("AssetMatchTypeID", SqlDbType.Int, ParameterDirection.Input, AssetMatchTypeID),
																DAL.Helpers.ParameterHelper.CreateParameter("SuggestedOwnerClientID", SqlDbType.Int, ParameterDirection.Input, SuggestedOwnerClientID),
																DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID)}
			End Get
		End Property

		''' <summary>
		''' Returns a separate list holding the objects from one fresh SQLParameters read, so
		''' callers can add or remove entries without affecting any other list.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim ret As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
				ret.AddRange(SQLParameters)
				Return ret
			End Get
		End Property

		''' <summary>
		''' Leaves every input as Nothing so that callers can set properties one by one.
		''' </summary>
		Public Sub New()
		End Sub
		''' <summary>
		''' Arguments are positional and follow the same order that SQLParameters uses to emit them.
		''' </summary>
		Public Sub New(ByVal AssetModelID As Integer?, ByVal AssetSerialNo As String, ByVal AssetTypeID As Integer?, ByVal ManufacturerID As Integer?, ByVal SalesOrderLineID As Integer?, ByVal ManufactureYear As Integer?, ByVal SalesOrderID As Integer?, ByVal AssetMatchTypeID As Integer?, ByVal SuggestedOwnerClientID As Integer?, ByVal WebUID As Integer?)
			Me.AssetModelID = AssetModelID
			Me.AssetSerialNo = AssetSerialNo
			Me.AssetTypeID = AssetTypeID
			Me.ManufacturerID = ManufacturerID
			Me.SalesOrderLineID = SalesOrderLineID
			Me.ManufactureYear = ManufactureYear
			Me.SalesOrderID = SalesOrderID
			Me.AssetMatchTypeID = AssetMatchTypeID
			Me.SuggestedOwnerClientID = SuggestedOwnerClientID
			Me.WebUID = WebUID
		End Sub
		#End Region

	End Class

	''' <summary>
	''' Each value is its own name in upper case, so code can refer to a column or parameter name
	''' through a symbol rather than a repeated literal.
	''' </summary>
	Public Module Fields

		Public ASSETMODELID As String = "ASSETMODELID"
		Public ASSETSERIALNO As String = "ASSETSERIALNO"
		Public ASSETTYPEID As String = "ASSETTYPEID"
		Public MANUFACTURERID As String = "MANUFACTURERID"
		Public SALESORDERLINEID As String = "SALESORDERLINEID"
		Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
		Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
		Public ISASSETMODELREQ As String = "ISASSETMODELREQ"
		Public ISBADGECLIENTREQ As String = "ISBADGECLIENTREQ"
		Public ISLABELCLIENTREQ As String = "ISLABELCLIENTREQ"
		Public ISMANUFACTURERSERIALNOREQ As String = "ISMANUFACTURERSERIALNOREQ"
		Public ISMODULESERIALNOREQ As String = "ISMODULESERIALNOREQ"
		Public ISMANUFACTURERREQ As String = "ISMANUFACTURERREQ"
		Public ISMANUFACTUREYEARREQ As String = "ISMANUFACTUREYEARREQ"
		Public ISSERVICECONTRACTLOOKUPCOMPLETE As String = "ISSERVICECONTRACTLOOKUPCOMPLETE"
		Public ISNOOFCAPSREQ As String = "ISNOOFCAPSREQ"
		Public SALESORDERID As String = "SALESORDERID"
		Public ASSETMATCHTYPEID As String = "ASSETMATCHTYPEID"
		Public ISCHECKINPHOTOREQ As String = "ISCHECKINPHOTOREQ"
		Public ISAUTODESTRUCTIONAPPROVEDONCHECKIN As String = "ISAUTODESTRUCTIONAPPROVEDONCHECKIN"
		Public ISTRIAGEREFURBISHMENT As String = "ISTRIAGEREFURBISHMENT"
		Public MODELGROUPNAME As String = "MODELGROUPNAME"
		Public SUGGESTEDOWNERCLIENTID As String = "SUGGESTEDOWNERCLIENTID"
		Public ISCLEANATCHECKINREQ As String = "ISCLEANATCHECKINREQ"
		Public ISREPAIRATCHECKINREQ As String = "ISREPAIRATCHECKINREQ"
		Public ISSIMRECOVERYATDESTRUCTION As String = "ISSIMRECOVERYATDESTRUCTION"
		Public ISREPATRIATION As String = "ISREPATRIATION"
		Public WEBUID As String = "WEBUID"

	End Module

End Namespace
