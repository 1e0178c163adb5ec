' A cache entry for the sales order line processing list that holds the request's two dates and
' six ID filters. It turns those values into stored procedure parameters and keeps the fetched
' table in MasterData. ApplyLinq cuts a per-request copy from the cached table by filtering rows
' on the six IDs in memory. API fills these entries, stores them, and passes a matched entry's
' result through ApplyLinq.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_OperativeProcessingList
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region " Properties "
        ''' <summary>
        ''' The dates go to SQL only; they are never filtered in memory, so cached entries must
        ''' match them exactly.
        ''' </summary>
        Public Property DateFrom() As Date?

        Public Property DateTo() As Date?

        Public Property AssetModelID() As Integer?

        Public Property AssetTypeID() As Integer?

        Public Property ConsignmentClientID() As Integer?

        Public Property ProcessedByUID() As Integer?

        Public Property ServiceContractID() As Integer?

        Public Property UserRoleID() As Integer?

        ''' <summary>
        ''' Hides the base member with eight input parameters whose names and order are the ones the
        ''' procedure call receives. A new list is built on each read.
        ''' </summary>
        Public Overloads ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, CType(DateFrom, Object)),
                    ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, CType(DateTo, Object)),
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, CType(AssetModelID, Object)),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, CType(AssetTypeID, Object)),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, CType(ConsignmentClientID, Object)),
                    ParameterHelper.CreateParameter("ProcessedByUID", SqlDbType.Int, ParameterDirection.Input, CType(ProcessedByUID, Object)),
                    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, CType(ServiceContractID, Object)),
                    ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, CType(UserRoleID, Object))
                }
            End Get
        End Property

        ''' <summary>
        ''' A copy of SQLParameters, so it holds the same eight entries and adding to it leaves
        ''' SQLParameters untouched.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim linqParams As New List(Of SqlParameter)
                linqParams.AddRange(SQLParameters)
                Return linqParams
            End Get
        End Property

#End Region

#Region " Ctors "
        Public Sub New()

        End Sub

        Public Sub New(DateFrom As Date?, DateTo As Date?, AssetModelID As Integer?, AssetTypeID As Integer?, ConsignmentClientID As Integer?, ProcessedByUID As Integer?, ServiceContractID As Integer?, UserRoleID As Integer?)
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.AssetModelID = AssetModelID
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ProcessedByUID = ProcessedByUID
            Me.ServiceContractID = ServiceContractID
            Me.UserRoleID = UserRoleID
        End Sub

#End Region

#Region " Methods "
        ''' <summary>
        ''' Builds a new item that keeps this item's dates and metadata but the caller's six ID
        ''' filters. Its table is filtered from MasterData, so the cached item stays unchanged.
        ''' </summary>
        Public Function ApplyLinq(AssetModelID As Integer?, AssetTypeID As Integer?, ConsignmentClientID As Integer?, ProcessedByUID As Integer?, ServiceContractID As Integer?, UserRoleID As Integer?) As CacheItem

            ' The constructor first copies this item's IDs, and the With block then overwrites all
            ' six with the request's values. For example, a cached entry with AssetTypeID Nothing
            ' asked for 7 yields an item with AssetTypeID 7.
            Dim newCi As New CacheItem(DateFrom:=DateFrom, DateTo:=DateTo, AssetModelID:=Me.AssetModelID, AssetTypeID:=Me.AssetTypeID, ConsignmentClientID:=Me.ConsignmentClientID, ProcessedByUID:=Me.ProcessedByUID, ServiceContractID:=Me.ServiceContractID, UserRoleID:=Me.UserRoleID) With {
                .AssetModelID = AssetModelID,
                .AssetTypeID = AssetTypeID,
                .ConsignmentClientID = ConsignmentClientID,
                .ProcessedByUID = ProcessedByUID,
                .ServiceContractID = ServiceContractID,
                .UserRoleID = UserRoleID
            }

            ' The copy shares its ID, expiry and truncation flag with the cached entry, so callers
            ' can relate the result to that entry.
            newCi.CacheItemID = CacheItemID
            newCi.CacheExpiryMins = CacheExpiryMins
            newCi.ExpiryDateTime = ExpiryDateTime
            newCi.ProcName = ProcName
            newCi.RootName = RootName
            newCi.RootDisplayName = RootDisplayName
            newCi.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim LinqResults As IEnumerable(Of DataRow)

                Try
                    ' A filter left as Nothing lets every row through; otherwise the row's column
                    ' must equal the filter. ToList runs the query here, so any failure is caught
                    ' and wrapped inside this Try.
                    LinqResults = (From row In MasterData Where (If(newCi.AssetModelID Is Nothing, True, If(newCi.AssetModelID Is Nothing, False, row.Field(Of Integer?)(Fields.ASSETMODELID) = newCi.AssetModelID))) AndAlso (If(newCi.AssetTypeID Is Nothing, True, If(newCi.AssetTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.ASSETTYPEID) = newCi.AssetTypeID))) AndAlso (If(newCi.ConsignmentClientID Is Nothing, True, If(newCi.ConsignmentClientID Is Nothing, False, row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = newCi.ConsignmentClientID))) AndAlso (If(newCi.ProcessedByUID Is Nothing, True, If(newCi.ProcessedByUID Is Nothing, False, row.Field(Of Integer?)(Fields.PROCESSEDBYUID) = newCi.ProcessedByUID))) AndAlso (If(newCi.ServiceContractID Is Nothing, True, If(newCi.ServiceContractID Is Nothing, False, row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = newCi.ServiceContractID))) AndAlso (If(newCi.UserRoleID Is Nothing, True, If(newCi.UserRoleID Is Nothing, False, row.Field(Of Integer?)(Fields.USERROLEID) = newCi.UserRoleID))) Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for SalesOrderLine_OperativeProcessingList", ex)
                End Try

                If LinqResults IsNot Nothing AndAlso LinqResults.Count > 0 Then
                    ' CopyToDataTable throws on an empty sequence, so it is called only when at
                    ' least one row is left.
                    newCi.MasterData = LinqResults.CopyToDataTable()
                Else
                    ' Clone gives the same columns with no rows, so a query with no matches
                    ' returns an empty table rather than Nothing.
                    newCi.MasterData = MasterData.Clone
                End If

            Else
                ' Copy takes both schema and rows, keeping the result separate from the cached
                ' table.
                newCi.MasterData = MasterData.Copy
            End If

            Return newCi
        End Function

#End Region
    End Class
End Namespace
