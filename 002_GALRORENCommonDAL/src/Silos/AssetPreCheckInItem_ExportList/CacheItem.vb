' Holds the filter criteria for the asset pre-check-in export list and narrows rows that are
' already loaded, without another database call. SQLParameters turns all thirteen criteria into
' input parameters for the database. ApplyLinq builds a new item that keeps this item's date
' range, status filter and cache settings, swaps in eight new ID and text criteria, and filters
' this item's MasterData rows against them. The inherited MasterData must be set before ApplyLinq
' is called, because the result is taken from it rather than from the database.
Imports Microsoft.Data.SqlClient
Namespace Silos.AssetPreCheckInItem_ExportList
Public Class CacheItem
Inherits Framework.CacheItem


   ''' <summary>
   ''' The four date criteria reach the database only as parameters. ApplyLinq copies them unchanged
   ''' and never tests rows against them.
   ''' </summary>
   Public Property AddedFromDate As Nullable(Of Date)
   Public Property AddedToDate As Nullable(Of Date)
   Public Property CheckedInFromDate As Nullable(Of Date)
   Public Property CheckedInToDate As Nullable(Of Date)
   Public Property AddedByUID As Nullable(Of Integer)
   Public Property AssetModelID As Nullable(Of Integer)
   Public Property AssetSerialNo As String
   Public Property AssetTypeID As Nullable(Of Integer)
   Public Property CheckedInByUID As Nullable(Of Integer)
   Public Property ConsignmentClientID As Nullable(Of Integer)
   Public Property ReturnReasonID As Nullable(Of Integer)
   Public Property TrackingCode As String
   ''' <summary>
   ''' Like the dates, this status criterion is sent as a parameter and copied by ApplyLinq, but no
   ''' row is ever checked against it.
   ''' </summary>
   Public Property FilterAssetPreCheckInStatusID As Nullable(Of Integer)
   ''' <summary>
   ''' Builds a new list on each read, with one input parameter per criterion in the same order as
   ''' the properties above. Nullable values are handed to ParameterHelper as they stand.
   ''' </summary>
   Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
         Return New List(Of SqlParameter) From
         {
            DAL.Helpers.ParameterHelper.CreateParameter("AddedFromDate", SqlDbType.Date, ParameterDirection.Input, Me.AddedFromDate),
            DAL.Helpers.ParameterHelper.CreateParameter("AddedToDate", SqlDbType.Date, ParameterDirection.Input, Me.AddedToDate),
            DAL.Helpers.ParameterHelper.CreateParameter("CheckedInFromDate", SqlDbType.Date, ParameterDirection.Input, Me.CheckedInFromDate),
            DAL.Helpers.ParameterHelper.CreateParameter("CheckedInToDate", SqlDbType.Date, ParameterDirection.Input, Me.CheckedInToDate),
            DAL.Helpers.ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, Me.AddedByUID),
            DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.AssetModelID),
            DAL.Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, Me.AssetSerialNo),
            DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
            DAL.Helpers.ParameterHelper.CreateParameter("CheckedInByUID", SqlDbType.Int, ParameterDirection.Input, Me.CheckedInByUID),
            DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
            DAL.Helpers.ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, Me.ReturnReasonID),
            DAL.Helpers.ParameterHelper.CreateParameter("TrackingCode", SqlDbType.VarChar, ParameterDirection.Input, Me.TrackingCode),
            DAL.Helpers.ParameterHelper.CreateParameter("FilterAssetPreCheckInStatusID", SqlDbType.Int, ParameterDirection.Input, Me.FilterAssetPreCheckInStatusID)
         }
      End Get
   End Property
   ''' <summary>
   ''' Returns a separate list holding the parameters that SQLParameters creates, so adding to it
   ''' leaves SQLParameters unchanged.
   ''' </summary>
   Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
         Dim Result As List(Of SqlParameter) = New List(Of SqlParameter)
         Result.AddRange(Me.SQLParameters)
         Return Result
      End Get
   End Property

   ''' <summary>
   ''' Leaves every criterion Nothing, so callers can set the criteria through the properties.
   ''' </summary>
   Public Sub New()

   End Sub
   Public Sub New(
   ByVal AddedFromDate As Nullable(Of Date),
   ByVal AddedToDate As Nullable(Of Date),
   ByVal CheckedInFromDate As Nullable(Of Date),
   ByVal CheckedInToDate As Nullable(Of Date),
   ByVal AddedByUID As Nullable(Of Integer),
   ByVal AssetModelID As Nullable(Of Integer),
   ByVal AssetSerialNo As String,
   ByVal AssetTypeID As Nullable(Of Integer),
   ByVal CheckedInByUID As Nullable(Of Integer),
   ByVal ConsignmentClientID As Nullable(Of Integer),
   ByVal ReturnReasonID As Nullable(Of Integer),
   ByVal TrackingCode As String,
   ByVal FilterAssetPreCheckInStatusID As Nullable(Of Integer))

      Me.AddedFromDate = AddedFromDate
      Me.AddedToDate = AddedToDate
      Me.CheckedInFromDate = CheckedInFromDate
      Me.CheckedInToDate = CheckedInToDate
      Me.AddedByUID = AddedByUID
      Me.AssetModelID = AssetModelID
      Me.AssetSerialNo = AssetSerialNo
      Me.AssetTypeID = AssetTypeID
      Me.CheckedInByUID = CheckedInByUID
      Me.ConsignmentClientID = ConsignmentClientID
      Me.ReturnReasonID = ReturnReasonID
      Me.TrackingCode = TrackingCode
      Me.FilterAssetPreCheckInStatusID = FilterAssetPreCheckInStatusID

   End Sub

   ''' <summary>
   ''' Returns a narrowed copy of this cached item and leaves this item and its MasterData as they
   ''' are. Passing Nothing for a criterion matches every row on that column.
   ''' </summary>
   Public Function ApplyLinq(
         ByVal AddedByUID As Nullable(Of Integer),
         ByVal AssetModelID As Nullable(Of Integer),
         ByVal AssetSerialNo As String,
         ByVal AssetTypeID As Nullable(Of Integer),
         ByVal CheckedInByUID As Nullable(Of Integer),
         ByVal ConsignmentClientID As Nullable(Of Integer),
         ByVal ReturnReasonID As Nullable(Of Integer),
         ByVal TrackingCode As String) As CacheItem

      ' The constructor takes all thirteen of this item's criteria, and the arguments below then
      ' replace the eight ID and text ones. Only the dates and the status filter survive from this
      ' item.
      Dim ItemToAdd As CacheItem = New CacheItem(
         Me.AddedFromDate, Me.AddedToDate, Me.CheckedInFromDate, Me.CheckedInToDate,
         Me.AddedByUID,
Me.AssetModelID,
Me.AssetSerialNo,
Me.AssetTypeID,
Me.CheckedInByUID,
Me.ConsignmentClientID,
Me.ReturnReasonID,
Me.TrackingCode,
FilterAssetPreCheckInStatusID)

      ' These must be set before the query runs, because the Where clause reads them from
      ' ItemToAdd rather than from the arguments.
      ItemToAdd.AddedByUID = AddedByUID
      ItemToAdd.AssetModelID = AssetModelID
      ItemToAdd.AssetSerialNo = AssetSerialNo
      ItemToAdd.AssetTypeID = AssetTypeID
      ItemToAdd.CheckedInByUID = CheckedInByUID
      ItemToAdd.ConsignmentClientID = ConsignmentClientID
      ItemToAdd.ReturnReasonID = ReturnReasonID
      ItemToAdd.TrackingCode = TrackingCode
      ' Cache identity, expiry, proc name and max-rows flag are copied so the narrowed item keeps
      ' its source's cache settings.
      ItemToAdd.CacheItemID = Me.CacheItemID
      ItemToAdd.CacheExpiryMins = Me.CacheExpiryMins
      ItemToAdd.ExpiryDateTime = Me.ExpiryDateTime
      ItemToAdd.ProcName = Me.ProcName
      ItemToAdd.RootName = Me.RootName
      ItemToAdd.RootDisplayName = Me.RootDisplayName
      ItemToAdd.IsMaxRows = Me.IsMaxRows


      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
         Dim filtered As IEnumerable(Of DataRow)
         Try
            ' Each test passes when its criterion is Nothing. Text tests ignore case and read a
            ' null column as an empty string, so AssetSerialNo "ab12" matches a row holding
            ' "AB12", and "" matches a row whose serial is null.
            filtered = (From row As DataRow In Me.MasterData.AsEnumerable
                      Where ((ItemToAdd.AddedByUID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.ADDEDBYUID) = ItemToAdd.AddedByUID)) AndAlso
                      ((ItemToAdd.AssetModelID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.ASSETMODELID) = ItemToAdd.AssetModelID)) AndAlso
            ((ItemToAdd.AssetSerialNo Is Nothing OrElse If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = ItemToAdd.AssetSerialNo.ToUpper)) AndAlso
            ((ItemToAdd.AssetTypeID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.ASSETTYPEID) = ItemToAdd.AssetTypeID)) AndAlso
            ((ItemToAdd.CheckedInByUID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.CHECKEDINBYUID) = ItemToAdd.CheckedInByUID)) AndAlso
            ((ItemToAdd.ConsignmentClientID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.CONSIGNMENTCLIENTID) = ItemToAdd.ConsignmentClientID)) AndAlso
            ((ItemToAdd.ReturnReasonID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.RETURNREASONID) = ItemToAdd.ReturnReasonID)) AndAlso
            ((ItemToAdd.TrackingCode Is Nothing OrElse If(row.Field(Of String)(Fields.TRACKINGCODE), "").ToUpper = ItemToAdd.TrackingCode.ToUpper))
                      Select row).ToList()
         Catch ex As Exception
            ' ToList runs the query inside this Try, so column or cast errors are wrapped
            ' here.
            Throw New Exception("Linq filtering exception for AssetPreCheckInItem_ExportList", ex)
         End Try

         ' Count and CopyToDataTable read the list. CopyToDataTable throws on an empty
         ' sequence, so the empty result takes Clone instead.
         If filtered IsNot Nothing AndAlso filtered.Count > 0 Then
            ' CopyToDataTable builds a new table with the source columns and copies of the
            ' matching rows, so changes to it leave this item's MasterData untouched.
            ItemToAdd.MasterData = filtered.CopyToDataTable
         Else
            ' Clone gives the same columns with no rows, so the narrowed item still holds a usable
            ' empty table.
            ItemToAdd.MasterData = Me.MasterData.Clone
         End If
      Else
         ItemToAdd.MasterData = Me.MasterData.Copy
      End If

      Return ItemToAdd

   End Function


End Class
End Namespace
