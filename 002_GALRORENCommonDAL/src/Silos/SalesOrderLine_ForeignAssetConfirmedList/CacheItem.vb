' Holds the filter values of one query for the confirmed foreign-asset sales order line list,
' turns them into stored-procedure parameters, and narrows cached rows in memory. The base class
' supplies MasterData, expiry and procedure metadata. ApplyLinq copies that metadata onto a new
' item and fills its MasterData with only the matching rows of this item's MasterData, leaving
' this item's table untouched. The properties are read at call time, so SQLParameters always
' reflects the current filter values.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ForeignAssetConfirmedList

	Public Class CacheItem

		Inherits GALROREN.Common.DAL.Framework.CacheItem

		Property AssetSerialNo As String
		Property AssetTypeID As Nullable(Of Integer)
		Property ConsignmentClientID As Nullable(Of Integer)
		Property LocationID As Nullable(Of Integer)
		Property OriginatorClientID As Nullable(Of Integer)
		Property SalesOrderID As Nullable(Of Integer)
		Property ForeignAssetStatusID As Nullable(Of Integer)

		''' <summary>
		''' Parameter names are passed without an @ prefix and every one is an input; Nothing values
		''' are handed to ParameterHelper.CreateParameter as they are. Shadows hides the base
		''' member, so callers typed as the base class reach the base version instead.
		''' </summary>
		Public Shadows ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					ParameterHelper.CreateParameter(
						"AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
					ParameterHelper.CreateParameter(
						"AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
					ParameterHelper.CreateParameter(
						"ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
					ParameterHelper.CreateParameter(
						"LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
					ParameterHelper.CreateParameter(
						"OriginatorClientID", SqlDbType.int, ParameterDirection.Input, OriginatorClientID),
					ParameterHelper.CreateParameter(
						"SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
					ParameterHelper.CreateParameter(
						"ForeignAssetStatusID", SqlDbType.Int, ParameterDirection.Input, ForeignAssetStatusID)}
			End Get
		End Property

		''' <summary>
		''' Returns a new list on each call, so a caller can add to it without changing what
		''' SQLParameters returns.
		''' </summary>
		Public Shadows ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim l As New List(Of SqlParameter)
				l.AddRange(SQLParameters)
				Return l
			End Get
		End Property

		Public Sub New()
			'needed for xml serialisation: do not remove!
			MyBase.New
		End Sub

		Public Sub New(
			ByVal AssetSerialNo As String,
			ByVal AssetTypeID As Nullable(Of Integer),
			ByVal ConsignmentClientID As Nullable(Of Integer),
			ByVal LocationID As Nullable(Of Integer),
			ByVal OriginatorClientID As Nullable(Of Integer),
			ByVal SalesOrderID As Nullable(Of Integer),
			ByVal ForeignAssetStatusID As Nullable(Of Integer))

			MyBase.New

			Me.AssetSerialNo = AssetSerialNo
			Me.AssetTypeID = AssetTypeID
			Me.ConsignmentClientID = ConsignmentClientID
			Me.LocationID = LocationID
			Me.OriginatorClientID = OriginatorClientID
			Me.SalesOrderID = SalesOrderID
			Me.ForeignAssetStatusID = ForeignAssetStatusID

		End Sub

		''' <summary>
		''' OriginatorClientID is not a parameter here: the copy keeps this item's value, and rows
		''' are not filtered on it.
		''' </summary>
		Public Shadows Function ApplyLinq(
			ByVal AssetSerialNo As String,
			ByVal AssetTypeID As Nullable(Of Integer),
			ByVal ConsignmentClientID As Nullable(Of Integer),
			ByVal LocationID As Nullable(Of Integer),
			ByVal SalesOrderID As Nullable(Of Integer),
			ByVal ForeignAssetStatusID As Nullable(Of Integer)
			) As CacheItem

			Dim ci As New CacheItem(
				Me.AssetSerialNo,
				Me.AssetTypeID,
				Me.ConsignmentClientID,
				Me.LocationID,
				Me.OriginatorClientID,
				Me.SalesOrderID,
				Me.ForeignAssetStatusID)

			ci.AssetSerialNo = AssetSerialNo
			ci.AssetTypeID = AssetTypeID
			ci.ConsignmentClientID = ConsignmentClientID
			ci.LocationID = LocationID
			ci.SalesOrderID = SalesOrderID
			ci.ForeignAssetStatusID = ForeignAssetStatusID

			' Cache metadata is copied so the narrowed item expires, reports and flags truncation
			' like its source.
			ci.CacheItemID = CacheItemID
			ci.CacheExpiryMins = CacheExpiryMins
			ci.ExpiryDateTime = ExpiryDateTime
			ci.ProcName = ProcName
			ci.RootName = RootName
			ci.RootDisplayName = RootDisplayName
			ci.IsMaxRows = IsMaxRows

			If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then

				Dim q As IEnumerable(Of System.Data.DataRow)
				Try
					' Each filter left as Nothing matches every row. The serial number is compared
					' upper-cased, with a null column read as an empty string, so
					' ApplyLinq("ab12", Nothing, Nothing, Nothing, Nothing, Nothing) keeps rows
					' whose ASSETSERIALNO is AB12 or ab12, whatever their other columns hold.
					q = (From row In MasterData Where
					(ci.AssetSerialNo Is Nothing OrElse (
						ci.AssetSerialNo IsNot Nothing AndAlso
						If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = ci.AssetSerialNo.ToUpper)) _
						AndAlso
						(ci.AssetTypeID Is Nothing OrElse (
							ci.AssetTypeID IsNot Nothing AndAlso
							row.Field(Of Integer?)(Fields.ASSETTYPEID) = ci.AssetTypeID)) _
						AndAlso
						(ci.ConsignmentClientID Is Nothing OrElse (
							ci.ConsignmentClientID IsNot Nothing AndAlso
							row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = ci.ConsignmentClientID)) _
						AndAlso
						(ci.LocationID Is Nothing OrElse (
							ci.LocationID IsNot Nothing AndAlso
							row.Field(Of Integer?)(Fields.LOCATIONID) = ci.LocationID)) _
						AndAlso
						(ci.SalesOrderID Is Nothing OrElse (
							ci.SalesOrderID IsNot Nothing AndAlso
							row.Field(Of Integer?)(Fields.SALESORDERID) = ci.SalesOrderID)) _
						AndAlso
						(ci.ForeignAssetStatusID Is Nothing OrElse (
							ci.ForeignAssetStatusID IsNot Nothing AndAlso
							row.Field(Of Integer?)(Fields.FOREIGNASSETSTATUSID) = ci.ForeignAssetStatusID))
					 Select row).ToList()
				Catch ex As Exception
					' Any failure, such as a missing column or a type mismatch in Field, is
					' rethrown with the list name, keeping the original as InnerException.
					Throw New Exception(
					 "Linq filtering exception for SalesOrderLine_ForeignAssetConfirmedList", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone is
				' used instead, giving the same columns with no rows.
				If Not q Is Nothing AndAlso q.Count > 0 Then
					ci.MasterData = q.CopyToDataTable
				Else
					ci.MasterData = MasterData.Clone
				End If

			Else
				' Copy duplicates both schema and rows, so changes to the returned item's table do
				' not reach this item's table.
				ci.MasterData = MasterData.Copy
			End If

			Return ci

		End Function

	End Class

End Namespace
