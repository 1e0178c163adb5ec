' Holds the criteria of one sales-order search and the rows it returned, turns those criteria into
' stored-procedure parameters, and derives narrower cached results without another database call.
' ApplyLinq builds a new item with this item's search text and cache settings, then filters the
' held MasterData in memory by new ID and flag values. The search text stays as it was, so a
' derived item only ever holds rows from the same server search.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrder_Search

Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"

    Public Property DBSearchText As String
    Public Property ConsignmentClientID As Integer?
    Public Property SalesOrderID As Integer?
    Public Property IsUnconfirmed As Boolean
    Public Property IsIncoming As Boolean
    Public Property IsSeparate As Boolean
    Public Property IsNotFullyInvoiced As Boolean
    
#End Region

#Region "Custom Properties"
    
    ''' <summary>
    ''' Built afresh on each read, with names matching the stored-procedure parameters; the four
    ''' flags are always sent as bits, so False goes as 0 rather than being left out.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From 
            {
                ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
                ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
                ParameterHelper.CreateParameter("IsUnconfirmed", SqlDbType.Bit, ParameterDirection.Input, IsUnconfirmed),
                ParameterHelper.CreateParameter("IsIncoming", SqlDbType.Bit, ParameterDirection.Input, IsIncoming),
                ParameterHelper.CreateParameter("IsSeparate", SqlDbType.Bit, ParameterDirection.Input, IsSeparate),
                ParameterHelper.CreateParameter("IsNotFullyInvoiced", SqlDbType.Bit, ParameterDirection.Input, IsNotFullyInvoiced)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list filled from a fresh SQLParameters call, so callers can add entries
    ''' without affecting later reads.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lp As New List(Of SqlParameter)
            lp.AddRange(SQLParameters)
            Return lp
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(DBSearchText As String, ConsignmentClientID As Integer?, SalesOrderID As Integer?, IsUnconfirmed As Boolean, IsIncoming As Boolean, IsSeparate As Boolean, IsNotFullyInvoiced As Boolean)
        Me.DBSearchText = DBSearchText
        Me.ConsignmentClientID = ConsignmentClientID
        Me.SalesOrderID = SalesOrderID
        Me.IsUnconfirmed = IsUnconfirmed
        Me.IsIncoming = IsIncoming
        Me.IsSeparate = IsSeparate
        Me.IsNotFullyInvoiced = IsNotFullyInvoiced
    End Sub

#End Region

#Region "Methods"
    
    ''' <summary>
    ''' The arguments replace the item's ID and flag criteria rather than adding to them, so passing
    ''' Nothing and False for all of them returns every cached row.
    ''' </summary>
    Public Overloads Function ApplyLinq(ConsignmentClientID As Integer?, SalesOrderID As Integer?, IsUnconfirmed As Boolean, IsIncoming As Boolean, IsSeparate As Boolean, IsNotFullyInvoiced As Boolean) As CacheItem
        Dim ci As New CacheItem(Me.DBSearchText, Me.ConsignmentClientID, Me.SalesOrderID, Me.IsUnconfirmed, Me.IsIncoming, Me.IsSeparate, Me.IsNotFullyInvoiced)
        ci.ConsignmentClientID = ConsignmentClientID
        ci.SalesOrderID = SalesOrderID
        ci.IsUnconfirmed = IsUnconfirmed
        ci.IsIncoming = IsIncoming
        ci.IsSeparate = IsSeparate
        ci.IsNotFullyInvoiced = IsNotFullyInvoiced
        ci.CacheItemID = Me.CacheItemID
        ci.CacheExpiryMins = Me.CacheExpiryMins
        ci.ExpiryDateTime = Me.ExpiryDateTime
        ci.ProcName = Me.ProcName
        ci.RootName = Me.RootName
        ci.RootDisplayName = Me.RootDisplayName
        ci.IsMaxRows = Me.IsMaxRows
        ' With no parameters, the whole table is copied unfiltered.
        If (Me.LinqParameters Is Nothing OrElse Me.LinqParameters.Count <= 0) Then
            ci.MasterData = Me.MasterData.Copy
        Else
            Dim r As IEnumerable(Of DataRow)
            Try
                ' Each criterion is skipped when its argument is Nothing or False; otherwise the
                ' row must match it. For example, SalesOrderID 42 with IsIncoming True keeps only
                ' rows whose SALESORDERID is 42 and whose ISINCOMING is true, whatever the other
                ' columns hold. A DBNull in a flag column that is being tested cannot be read as
                ' Boolean and raises an error here.
                r = (From row In (MasterData) Where ((Not ci.ConsignmentClientID.HasValue OrElse ((Not ci.ConsignmentClientID Is Nothing) AndAlso row.Field(Of Global.System.Nullable(Of Integer))(Fields.CONSIGNMENTCLIENTID) = ci.ConsignmentClientID))) AndAlso ((Not ci.SalesOrderID.HasValue OrElse ((Not ci.SalesOrderID Is Nothing) AndAlso row.Field(Of Global.System.Nullable(Of Integer))(Fields.SALESORDERID) = ci.SalesOrderID))) AndAlso ((Not ci.IsUnconfirmed) OrElse (ci.IsUnconfirmed = True AndAlso row.Field(Of Boolean)(Fields.ISUNCONFIRMED) = True)) AndAlso ((Not ci.IsIncoming) OrElse (ci.IsIncoming = True AndAlso row.Field(Of Boolean)(Fields.ISINCOMING) = True)) AndAlso ((Not ci.IsSeparate) OrElse (ci.IsSeparate = True AndAlso row.Field(Of Boolean)(Fields.ISSEPARATE) = True)) AndAlso ((Not ci.IsNotFullyInvoiced) OrElse (ci.IsNotFullyInvoiced = True AndAlso row.Field(Of Boolean)(Fields.ISNOTFULLYINVOICED) = True)) Select row).ToList()
            Catch ex As Exception
                ' Wraps any filtering error, such as a missing column or a null flag value, with
                ' the name of this search.
                Throw New Exception("Linq filtering exception for SalesOrder_Search", ex)
            End Try
            If (Not r Is Nothing AndAlso r.Count > 0) Then
                ci.MasterData = r.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the result
                ' is an empty table with the original columns instead.
                ci.MasterData = MasterData.Clone
            End If
        End If
        Return ci
    End Function

#End Region

End Class
End Namespace
