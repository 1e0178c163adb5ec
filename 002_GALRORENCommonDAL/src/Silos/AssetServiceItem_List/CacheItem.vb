' Defines the AssetServiceItem_List cache entry: the two request arguments, the stored-procedure
' parameters built from them, and ApplyLinq, which derives the copy handed to callers. API.Get
' stores instances of this class in its cache. It calls ApplyLinq on its successful paths, so
' callers normally receive a copy rather than the cached MasterData.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetServiceItem_List

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property ServiceItemTypeID As Integer?

        Public Property SalesOrderLineID As Integer?

        ''' <summary>
        ''' Builds a new list on each read, holding the two arguments as Int input parameters in a
        ''' fixed order.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ServiceItemTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceItemTypeID),
                    ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A separate list with the same two parameters, so it is never empty and ApplyLinq takes
        ''' its filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params = New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property


        Public Sub New()
        End Sub

        Public Sub New(ByVal ServiceItemTypeID As Integer?, SalesOrderLineID As Integer?)
            Me.ServiceItemTypeID = ServiceItemTypeID
            Me.SalesOrderLineID = SalesOrderLineID
        End Sub

        ''' <summary>
        ''' The argument replaces the stored ServiceItemTypeID on the copy, so an entry cached for
        ''' all types can yield a copy for one type. Example: an entry holding rows of types 3 and
        ''' 7, called with 7, returns only the type 7 rows. Called with Nothing, it returns all
        ''' rows.
        ''' </summary>
        Public Function ApplyLinq(ServiceItemTypeID As Integer?) As CacheItem

            'apply the Linq request to the cache itme data 2nd stage
            Dim linqFiltered As CacheItem = New CacheItem(Me.ServiceItemTypeID, Me.SalesOrderLineID) With {
                .ServiceItemTypeID = ServiceItemTypeID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
                }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A Nothing request keeps every row. Otherwise a row stays when its
                    ' SERVICEITEMTYPEID field equals the requested value.
                    rows = (From row In MasterData Where If(linqFiltered.ServiceItemTypeID Is Nothing, True, linqFiltered.ServiceItemTypeID = row.Field(Of Integer?)(Fields.SERVICEITEMTYPEID))
                           Select row).ToList()
                Catch ex As Exception
                    ' Wraps any failure with the silo name and keeps the original as
                    ' InnerException.
                    Throw New Exception("Linq filtering exception for AssetServiceItem_List", ex)
                End Try

                ' The query has already run inside the Try. CopyToDataTable throws
                ' on no rows, so an empty match falls back to Clone, which has the schema but no
                ' rows.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ' CopyToDataTable builds a new table, so changes the caller makes to the
                    ' result do not reach the cached MasterData.
                    linqFiltered.MasterData = rows.CopyToDataTable()
                Else
                    linqFiltered.MasterData = MasterData.Clone()
                End If
            Else
                linqFiltered.MasterData = MasterData.Copy()
            End If

            Return linqFiltered

        End Function

    End Class

End Namespace
