' Carries the ID, IsCredit and IsDebit filters of a simple-list request on top of the shared cache
' item, and applies them to cached rows. SQLParameters turns the filters into procedure
' parameters. ApplyLinq builds a new item for a request, copying this item's cache fields and
' filtering its MasterData with the requested values, while this item's own table is only read.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DebitCreditInvoiceLineType_SimpleList
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property DebitCreditInvoiceLineTypeID As Integer?

    Public Property IsCredit As Boolean

    Public Property IsDebit As Boolean

    ''' <summary>
    ''' Built afresh on each read, so each caller receives its own parameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                 ParameterHelper.CreateParameter("DebitCreditInvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, DebitCreditInvoiceLineTypeID),
                 ParameterHelper.CreateParameter("IsCredit", SqlDbType.Bit, ParameterDirection.Input, IsCredit),
                 ParameterHelper.CreateParameter("IsDebit", SqlDbType.Bit, ParameterDirection.Input, IsDebit)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim objList As New List(Of SqlParameter)

            objList.AddRange(SQLParameters)

            Return objList

        End Get
    End Property


    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(
         ByVal DebitCreditInvoiceLineTypeID As Integer?,
         ByVal IsCredit As Boolean,
         ByVal IsDebit As Boolean
        )
        MyBase.New
        Me.DebitCreditInvoiceLineTypeID = DebitCreditInvoiceLineTypeID
        Me.IsCredit = IsCredit
        Me.IsDebit = IsDebit
    End Sub

    ''' <summary>
    ''' The requested values may be narrower than this item's own filters, which is how one complete
    ''' cached result serves several requests.
    ''' </summary>
    Public Function ApplyLinq(
         ByVal DebitCreditInvoiceLineTypeID As Integer?,
         ByVal IsCredit As Boolean,
         ByVal IsDebit As Boolean
        ) As CacheItem

        Dim cachedData As New GALROREN.Common.DAL.Silos.DebitCreditInvoiceLineType_SimpleList.CacheItem(Me.DebitCreditInvoiceLineTypeID, Me.IsCredit, Me.IsDebit)

        ' Overwrites the values passed to the constructor, so the filter below uses the request,
        ' not the cached item's parameters.
        cachedData.DebitCreditInvoiceLineTypeID = DebitCreditInvoiceLineTypeID
        cachedData.IsCredit = IsCredit
        cachedData.IsDebit = IsDebit
        cachedData.CacheItemID = CacheItemID
        cachedData.CacheExpiryMins = CacheExpiryMins
        cachedData.ExpiryDateTime = ExpiryDateTime
        cachedData.ProcName = ProcName
        cachedData.RootName = RootName
        cachedData.RootDisplayName = RootDisplayName
        cachedData.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim results As IEnumerable(Of DataRow) = Nothing
            Try

                ' A row is kept when the requested ID is Nothing or equals the row's ID, and when
                ' each flag that is True is also True in the row; a False flag filters nothing.
                ' For example, IsCredit True with IsDebit False keeps every ISCREDIT row whatever
                ' its ISDEBIT value. ToList forces the lazy Where to run inside this Try.
                results = MasterData.AsEnumerable.Where(Function(row)

                                                            Return _
                        ((cachedData.DebitCreditInvoiceLineTypeID Is Nothing OrElse (Not cachedData.DebitCreditInvoiceLineTypeID Is Nothing AndAlso row.Field(Of Integer?)(Fields.DEBITCREDITINVOICELINETYPEID) = cachedData.DebitCreditInvoiceLineTypeID)) _
                        AndAlso (Not cachedData.IsCredit OrElse (cachedData.IsCredit AndAlso row.Field(Of Boolean)(Fields.ISCREDIT))) _
                        AndAlso (Not cachedData.IsDebit OrElse (cachedData.IsDebit AndAlso row.Field(Of Boolean)(Fields.ISDEBIT))) _
                        )


                                                        End Function).Select(Function(row) row).ToList()

            Catch ex As Exception

                ' Any failure while filtering, such as a missing column or a DBNull read as
                ' Boolean, is rethrown wrapped with the silo name.
                Throw New Exception("Linq filtering exception for DebitCreditInvoiceLineType_SimpleList", ex)

            End Try
            ' CopyToDataTable throws on an empty sequence, so no matches yields Clone instead: an
            ' empty table with the same columns.
            If results IsNot Nothing AndAlso results.Count > 0 Then
                cachedData.MasterData = results.CopyToDataTable
            Else
                cachedData.MasterData = Me.MasterData.Clone
            End If

        Else
            ' Copy duplicates schema and rows, so the returned table is separate from the cached
            ' one.
            cachedData.MasterData = Me.MasterData.Copy
        End If

        Return cachedData

    End Function

End Class
End Namespace
