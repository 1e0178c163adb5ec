' Holds one cached result set for the foreign-asset confirmed summary list, along with the three
' filter values it was selected by, and derives filtered copies of it in memory. The same filter
' values feed the SQL parameter list and the LINQ filter in ApplyLinq. ApplyLinq builds a new
' CacheItem that carries this item's cache metadata and a table of only the matching MasterData
' rows. Fields supplies the column names the filter reads, so they must match MasterData's
' columns.
#Region " Imports "

Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

#End Region

Namespace Silos.SalesOrderLine_ForeignAssetConfirmedSummaryList

  Public Class CacheItem
    Inherits Framework.CacheItem

#Region " SELECT Parameters "

    ''' <summary>
    ''' Nothing means ApplyLinq applies no client filter; a value keeps only rows whose
    ''' ORIGINATORCLIENTID equals it.
    ''' </summary>
    Public Property OriginatorClientID As Nullable(Of Integer)
    ''' <summary>
    ''' When False, ApplyLinq skips this flag entirely rather than selecting rows where it is false;
    ''' the property below behaves the same way.
    ''' </summary>
    Public Property HasOriginatorEmailNotSent As Boolean
    Public Property HasActiveForeignAssetRecipient As Boolean

#End Region

#Region " Parameters "

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
            CreateParameter("OriginatorClientID", SqlDbType.Int, ParameterDirection.Input, OriginatorClientID),
            CreateParameter("HasOriginatorEmailNotSent", SqlDbType.Bit, ParameterDirection.Input, HasOriginatorEmailNotSent),
            CreateParameter("HasActiveForeignAssetRecipient", SqlDbType.Bit, ParameterDirection.Input, HasActiveForeignAssetRecipient)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        ' Holds the same three parameters as SQLParameters, and its count is what ApplyLinq checks
        ' before filtering.
        Dim listParams = New List(Of SqlParameter)
        listParams.AddRange(SQLParameters)
        Return listParams
      End Get
    End Property

#End Region

    Public Sub New()

    End Sub

    Public Sub New(ByVal OriginatorClientID As Nullable(Of Integer), ByVal HasOriginatorEmailNotSent As Boolean, ByVal HasActiveForeignAssetRecipient As Boolean)
      Me.OriginatorClientID = OriginatorClientID
      Me.HasOriginatorEmailNotSent = HasOriginatorEmailNotSent
      Me.HasActiveForeignAssetRecipient = HasActiveForeignAssetRecipient
    End Sub

#Region " Linq Filtering "

    ''' <summary>
    ''' Example: on an item with rows for clients 5 and 7, ApplyLinq(5, True, False) keeps the
    ''' client 5 rows whose HASORIGINATOREMAILNOTSENT is true, whatever their recipient flag; this
    ''' item is left unchanged.
    ''' </summary>
    Public Function ApplyLinq(ByVal OriginatorClientID As Nullable(Of Integer), ByVal HasOriginatorEmailNotSent As Boolean, ByVal HasActiveForeignAssetRecipient As Boolean) As CacheItem
      ' Create new
      Dim cacheItem = New CacheItem(Me.OriginatorClientID, Me.HasOriginatorEmailNotSent, Me.HasActiveForeignAssetRecipient)
      ' Update Linq Parameters
      cacheItem.OriginatorClientID = OriginatorClientID
      cacheItem.HasOriginatorEmailNotSent = HasOriginatorEmailNotSent
      cacheItem.HasActiveForeignAssetRecipient = HasActiveForeignAssetRecipient
      ' Update Others
      cacheItem.CacheItemID = Me.CacheItemID
      cacheItem.CacheExpiryMins = Me.CacheExpiryMins
      cacheItem.ExpiryDateTime = Me.ExpiryDateTime
      cacheItem.ProcName = Me.ProcName
      cacheItem.RootName = Me.RootName
      cacheItem.RootDisplayName = Me.RootDisplayName
      cacheItem.IsMaxRows = Me.IsMaxRows
      ' Linq the Data
      If (Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0) Then
        Dim linqData As IEnumerable(Of DataRow)
        Try
          ' Each condition reads Not flag OrElse match, so an unset filter lets every row through
          ' for that column.
          linqData = (From row In Me.MasterData
                      Where
                        (Not cacheItem.OriginatorClientID.HasValue OrElse (cacheItem.OriginatorClientID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.ORIGINATORCLIENTID) = cacheItem.OriginatorClientID)) AndAlso
        (Not (cacheItem.HasOriginatorEmailNotSent) OrElse (cacheItem.HasOriginatorEmailNotSent AndAlso row.Field(Of Boolean)(Fields.HASORIGINATOREMAILNOTSENT))) AndAlso
        (Not (cacheItem.HasActiveForeignAssetRecipient) OrElse (cacheItem.HasActiveForeignAssetRecipient AndAlso row.Field(Of Boolean)(Fields.HASACTIVEFOREIGNASSETRECIPIENT)))
        Select row).ToList()
        Catch ex As Exception
          ' ToList runs the query here, so rows are read inside this Try, not when linqData is
          ' read below.
          Throw New Exception("Linq filtering exception for SalesOrderLine_ForeignAssetConfirmedSummaryList", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies a
        ' table with the same columns and no rows.
        If (linqData Is Nothing OrElse linqData.Count = 0) Then
          cacheItem.MasterData = Me.MasterData.Clone()
        Else
          cacheItem.MasterData = linqData.CopyToDataTable()
        End If
      Else
        ' Copy duplicates both schema and rows, so the new item never shares its table with this
        ' one.
        cacheItem.MasterData = Me.MasterData.Copy()
      End If
      ' Return
      Return cacheItem
    End Function

#End Region

  End Class

#Region " Fields "

  Public Module Fields
    ''' <summary>
    ''' Column names of MasterData; ApplyLinq reads three of them by name, so they must match the
    ''' result columns exactly.
    ''' </summary>
    Public FOREIGNASSETCONFIRMEDCOUNT As String = "FOREIGNASSETCONFIRMEDCOUNT"
    Public ORIGINATORCLIENTID As String = "ORIGINATORCLIENTID"
    Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
    Public ORIGINATOREMAILNOTSENTCOUNT As String = "ORIGINATOREMAILNOTSENTCOUNT"
    Public ORIGINATOREMAILSENTCOUNT As String = "ORIGINATOREMAILSENTCOUNT"
    Public HASORIGINATOREMAILNOTSENT As String = "HASORIGINATOREMAILNOTSENT"
    Public APPROVEDFORDESTRUCTIONCOUNT As String = "APPROVEDFORDESTRUCTIONCOUNT"
    Public APPROVEDFORDISPATCHCOUNT As String = "APPROVEDFORDISPATCHCOUNT"
    Public HASORIGINATOREMAILSENT As String = "HASORIGINATOREMAILSENT"
    Public ORIGINATORDAYSEXPIREDCOUNT As String = "ORIGINATORDAYSEXPIREDCOUNT"
    Public HASNOACTIVEFOREIGNASSETRECIPIENT As String = "HASNOACTIVEFOREIGNASSETRECIPIENT"
    Public HASACTIVEFOREIGNASSETRECIPIENT As String = "HASACTIVEFOREIGNASSETRECIPIENT"
  End Module

#End Region

End Namespace
