' Holds the three filters of a foreign-asset pending summary request together with the fetched
' rows. The API builds stored-procedure parameters from SQLParameters. After a fetch or cache hit,
' it calls ApplyLinq to copy the entry into a new item whose rows match the caller's filters.
' Filtering in the database and here follows the same rule: an unset client ID or a False flag
' means no restriction.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ForeignAssetPendingSummaryList

Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

  Public Property ConsignmentClientID As Integer?
  Public Property HasConsignmentEmailNotSent As Boolean
  Public Property HasActiveForeignAssetRecipient As Boolean

  ''' <summary>
  ''' Built afresh on each read, so each SqlCommand gets its own parameter objects, because a
  ''' SqlParameter cannot belong to two commands.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
        ParameterHelper.CreateParameter("HasConsignmentEmailNotSent", SqlDbType.Bit, ParameterDirection.Input, HasConsignmentEmailNotSent),
        ParameterHelper.CreateParameter("HasActiveForeignAssetRecipient", SqlDbType.Bit, ParameterDirection.Input, HasActiveForeignAssetRecipient)}
    End Get
  End Property
  ''' <summary>
  ''' A separate list holding the same parameters; ApplyLinq checks it to decide whether to filter
  ''' at all.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim param As New List(Of SqlParameter)
      param.AddRange(SQLParameters)
      Return param
    End Get
  End Property


  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(ConsignmentClientID As Integer?, HasConsignmentEmailNotSent As Boolean, HasActiveForeignAssetRecipient As Boolean)
    MyBase.New()
    Me.ConsignmentClientID = ConsignmentClientID
    Me.HasConsignmentEmailNotSent = HasConsignmentEmailNotSent
    Me.HasActiveForeignAssetRecipient = HasActiveForeignAssetRecipient
  End Sub

  Public Function ApplyLinq(ConsignmentClientID As Integer?, HasConsignmentEmailNotSent As Boolean, HasActiveForeignAssetRecipient As Boolean) As CacheItem
    ' Starts from this entry's filters, then replaces them with the caller's, so the result
    ' describes what was asked for.
    Dim item As New CacheItem(Me.ConsignmentClientID, Me.HasConsignmentEmailNotSent, Me.HasActiveForeignAssetRecipient)
    item.ConsignmentClientID = ConsignmentClientID
    item.HasConsignmentEmailNotSent = HasConsignmentEmailNotSent
    item.HasActiveForeignAssetRecipient = HasActiveForeignAssetRecipient
    ' Metadata comes from the cached entry, so the result keeps its ID, expiry and truncation
    ' flag.
    item.CacheItemID = CacheItemID
    item.CacheExpiryMins = CacheExpiryMins
    item.ExpiryDateTime = ExpiryDateTime
    item.ProcName = ProcName
    item.RootName = RootName
    item.RootDisplayName = RootDisplayName
    item.IsMaxRows = IsMaxRows
    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim results As IEnumerable(Of DataRow)
      Try
        ' A Nothing client ID or a False flag passes every row; True keeps only rows whose column
        ' is true. Example: client 5 with the email flag True keeps rows where CONSIGNMENTCLIENTID
        ' is 5 and HASCONSIGNMENTEMAILNOTSENT is set. A DBNull in a flag column makes Field(Of
        ' Boolean) throw, and that error is wrapped below.
        results = (From row In MasterData.AsEnumerable
                  Where (Not item.ConsignmentClientID.HasValue OrElse (item.ConsignmentClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = item.ConsignmentClientID)) AndAlso
                        (Not item.HasConsignmentEmailNotSent OrElse (item.HasConsignmentEmailNotSent AndAlso row.Field(Of Boolean)(Fields.HASCONSIGNMENTEMAILNOTSENT))) AndAlso
                        (Not item.HasActiveForeignAssetRecipient OrElse (item.HasActiveForeignAssetRecipient AndAlso row.Field(Of Boolean)(Fields.HASACTIVEFOREIGNASSETRECIPIENT)))
                  Select row).ToList()
      Catch ex As Exception
        Throw New Exception($"Linq filtering exception for SalesOrderLine_ForeignAssetPendingSummaryList", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so no matches yields an empty clone that
      ' keeps the columns.
      If results IsNot Nothing AndAlso results.Count > 0 Then
        item.MasterData = results.CopyToDataTable
      Else
        item.MasterData = MasterData.Clone
      End If
    Else
      ' Without parameters the whole table is copied, so the result never shares the cached table.
      item.MasterData = MasterData.Copy
    End If
    Return item
  End Function

End Class

Public Class CacheExpiry
End Class
End Namespace
