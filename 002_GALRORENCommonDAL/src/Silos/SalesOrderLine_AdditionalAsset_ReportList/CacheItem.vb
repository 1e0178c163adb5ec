' A cache entry for the additional-asset report list. It stores the three request inputs, turns
' them into stored-procedure parameters, and keeps the fetched table in MasterData. ApplyLinq
' narrows a cached entry to a caller's flags. It builds a separate item whose rows are filtered on
' the ISDISPOSAL and ISTRIAGEREFURBISHMENT columns, so callers never share the cached table.
Namespace Silos.SalesOrderLine_AdditionalAsset_ReportList
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property IsDisposal As Boolean
    Public Property IsTriageRefurbishment As Boolean
    Public Property SalesOrderID As Integer?

    ''' <summary>
    ''' A new list is built on each read. Both flags are sent as Bit and the order ID as Int.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)

            ' Check GALROREN.Common.DAL.Helpers.ParameterHelper for clues
            parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsDisposal", SqlDbType.Bit, ParameterDirection.Input, IsDisposal))
            parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsTriageRefurbishment", SqlDbType.Bit, ParameterDirection.Input, IsTriageRefurbishment))
            parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' This mirrors SQLParameters and always has three entries, so the filter branch in ApplyLinq
    ''' is the one taken.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)

            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property



    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(IsDisposal As Boolean, IsTriageRefurbishment As Boolean, SalesOrderID As Integer?)
        Me.IsDisposal = IsDisposal
        Me.IsTriageRefurbishment = IsTriageRefurbishment
        Me.SalesOrderID = SalesOrderID
    End Sub


    ''' <summary>
    ''' The copy takes this entry's metadata but the caller's flags. This lets an entry cached with
    ''' False flags serve a request with True flags.
    ''' </summary>
    Public Function ApplyLinq(IsDisposal As Boolean, IsTriageRefurbishment As Boolean) As CacheItem

        ' The cached flags set here are replaced by the requested ones just below.
        Dim newItem As New CacheItem(Me.IsDisposal, Me.IsTriageRefurbishment, SalesOrderID)
        newItem.IsDisposal = IsDisposal
        newItem.IsTriageRefurbishment = IsTriageRefurbishment
        newItem.CacheItemID = Me.CacheItemID
        newItem.CacheExpiryMins = Me.CacheExpiryMins
        newItem.ExpiryDateTime = Me.ExpiryDateTime
        newItem.ProcName = Me.ProcName
        newItem.RootName = Me.RootName
        newItem.RootDisplayName = Me.RootDisplayName
        newItem.IsMaxRows = Me.IsMaxRows


        ' Apply LinqParameters on the MasterData (to get the data [for this item] requested)
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A row is kept when the requested flag is False or the row's column is true. For
                ' example, (True, False) keeps only the rows with ISDISPOSAL true, whatever their
                ' triage value. Field(Of Boolean) throws on a DBNull value.
                rows = (From row In Me.MasterData
                        Where _
                (
                    (newItem.IsDisposal = False OrElse (newItem.IsDisposal AndAlso row.Field(Of Boolean)(Fields.ISDISPOSAL))) _
                    AndAlso
                    (newItem.IsTriageRefurbishment = False OrElse (newItem.IsTriageRefurbishment AndAlso row.Field(Of Boolean)(Fields.ISTRIAGEREFURBISHMENT)))
                )
                        Select row
                        ).ToList()

            Catch ex As Exception
                ' Wrapping keeps the original error as the inner exception and names the silo that
                ' failed.
                Throw New Exception($"Linq filtering exception for SalesOrderLine_AdditionalAsset_ReportList", ex)
            End Try


            ' CopyToDataTable throws on an empty sequence, so no matches yields an empty table
            ' with the same schema via Clone.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                newItem.MasterData = rows.CopyToDataTable
            Else
                newItem.MasterData = Me.MasterData.Clone
            End If

        Else
            ' Copy duplicates both schema and rows, so changes made by the caller do not reach the
            ' cached table.
            newItem.MasterData = Me.MasterData.Copy
        End If


        Return newItem

    End Function

End Class
End Namespace
