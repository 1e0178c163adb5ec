Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContract_SimpleList
    ''' <summary>
    ''' One result set, together with the filters that produced it or that the caller asked for.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Nothing leaves clients unfiltered in ApplyLinq; any value must equal the row's CLIENTID
        ''' column. The same rule holds for the three nullable IDs below, each against its own
        ''' column.
        ''' </summary>
        Public Property ClientID As Integer?
        Public Property AssetTypeID As Integer?
        Public Property ServiceTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        ''' <summary>
        ''' For these flags, False means no filter. True keeps only rows whose matching column is
        ''' True. No value selects rows where the flag is False.
        ''' </summary>
        Public Property IsActive As Boolean
        ''' <summary>
        ''' As with IsActive, ApplyLinq narrows rows on the ISNOTQUARANTINE column only when this is
        ''' True. False passes every row whatever the column holds, and the next two flags behave
        ''' the same way.
        ''' </summary>
        Public Property IsNotQuarantine As Boolean
        Public Property IsNotRepatriation As Boolean
        Public Property IsConfirmed As Boolean

        ''' <summary>
        ''' Built afresh on each read. The parameter names must match the stored procedure's
        ''' parameter names.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Each read calls CreateParameter again for all eight values. The list's order
                ' follows the property order, and the two SqlDbType choices follow the property
                ' types: Int for the nullable IDs, Bit for the flags.
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                    ParameterHelper.CreateParameter("IsNotQuarantine", SqlDbType.Bit, ParameterDirection.Input, IsNotQuarantine),
                    ParameterHelper.CreateParameter("IsNotRepatriation", SqlDbType.Bit, ParameterDirection.Input, IsNotRepatriation),
                    ParameterHelper.CreateParameter("IsConfirmed", SqlDbType.Bit, ParameterDirection.Input, IsConfirmed)
                }
            End Get
        End Property

        ''' <summary>
        ''' Always holds the eight SQLParameters entries.
        ''' </summary>
        Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' The result is a separate list filled from a fresh SQLParameters read. Overloads
                ' makes this property hide any same-signature LinqParameters on the base
                ' CacheItem.
                Dim LinqParameters_ As New List(Of SqlParameter)
                LinqParameters_.AddRange(SQLParameters)
                Return LinqParameters_
            End Get
        End Property


        ''' <summary>
        ''' The nullable IDs start as Nothing and the flags as False, so an item built this way
        ''' keeps every row when its values are used as ApplyLinq filters.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' ApplyLinq relies on this argument order: the four nullable IDs first, then the four
        ''' flags.
        ''' </summary>
        Public Sub New(ClientID? As Integer, AssetTypeID? As Integer, ServiceTypeID? As Integer, ConsignmentClientID? As Integer, IsActive As Boolean, IsNotQuarantine As Boolean, IsNotRepatriation As Boolean, IsConfirmed As Boolean)
            Me.ClientID = ClientID
            Me.AssetTypeID = AssetTypeID
            Me.ServiceTypeID = ServiceTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.IsActive = IsActive
            Me.IsNotQuarantine = IsNotQuarantine
            Me.IsNotRepatriation = IsNotRepatriation
            Me.IsConfirmed = IsConfirmed
        End Sub

        ''' <summary>
        ''' Returns a new item carrying the request's filters and this entry's cache metadata. Its
        ''' rows are this entry's MasterData narrowed by those filters. This item is not changed.
        ''' </summary>
        Public Function ApplyLinq(
            ClientID? As Integer,
            AssetTypeID? As Integer,
            ServiceTypeID? As Integer,
            ConsignmentClientID? As Integer,
            IsActive As Boolean,
            IsNotQuarantine As Boolean,
            IsNotRepatriation As Boolean,
            IsConfirmed As Boolean
        ) As CacheItem

            ' This entry's filters seed the new item, but the next block replaces every one of
            ' them. Only the separate instance matters to the rest of the method.
            Dim cachedItem As New CacheItem(Me.ClientID, Me.AssetTypeID, Me.ServiceTypeID, Me.ConsignmentClientID, Me.IsActive, Me.IsNotQuarantine, Me.IsNotRepatriation, Me.IsConfirmed)

            ' The request's filters replace the cached entry's filters, so the result describes
            ' the caller's query.
            cachedItem.ClientID = ClientID
            cachedItem.AssetTypeID = AssetTypeID
            cachedItem.ServiceTypeID = ServiceTypeID
            cachedItem.ConsignmentClientID = ConsignmentClientID
            cachedItem.IsActive = IsActive
            cachedItem.IsNotQuarantine = IsNotQuarantine
            cachedItem.IsNotRepatriation = IsNotRepatriation
            cachedItem.IsConfirmed = IsConfirmed

            ' The result keeps the id and expiry of the cache entry it was taken from.
            cachedItem.CacheItemID = CacheItemID
            cachedItem.CacheExpiryMins = CacheExpiryMins
            cachedItem.ExpiryDateTime = ExpiryDateTime
            ' Procedure, root names and the max-rows flag are carried over too, so the filtered
            ' item reports the same source and row-cap state as the entry it came from.
            cachedItem.ProcName = ProcName
            cachedItem.RootName = RootName
            cachedItem.RootDisplayName = RootDisplayName
            cachedItem.IsMaxRows = IsMaxRows

            ' Each read of LinqParameters rebuilds the list from SQLParameters, so this test
            ' builds two fresh lists.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                ' This is declared outside the Try so the result is still in scope for the
                ' table-building step after it.
                Dim resultsLinq As IEnumerable(Of DataRow)

                Try
                    ' A nullable filter set to Nothing passes every row. Otherwise the row's
                    ' column must equal it. A Boolean filter set to True keeps only rows whose
                    ' column is True. Example: ClientID 5 with IsActive True keeps only rows with
                    ' CLIENTID 5 and ISACTIVE True.
                    resultsLinq = MasterData.AsEnumerable() _
                        .Where(Function(row)
                                   ' Worked case: filters ClientID Nothing, AssetTypeID 3 and all
                                   ' flags False. A row with ASSETTYPEID 3 and ISACTIVE False is
                                   ' kept, because only the AssetTypeID clause tests anything. The
                                   ' same row with ASSETTYPEID 4 is dropped. The lambda reads
                                   ' cachedItem, which holds the request's filters, not this
                                   ' entry's own.
                                   Return (
                                           (
                                               cachedItem.ClientID Is Nothing OrElse
                                               (
                                                   cachedItem.ClientID IsNot Nothing AndAlso
                                                   (row.Field(Of Integer?)(Fields.CLIENTID) = cachedItem.ClientID)
                                               )
                                           ) _
                                           AndAlso (
                                               cachedItem.AssetTypeID Is Nothing OrElse
                                               (
                                                   cachedItem.AssetTypeID IsNot Nothing AndAlso
                                                   (row.Field(Of Integer?)(Fields.ASSETTYPEID) = cachedItem.AssetTypeID)
                                               )
                                           ) _
                                           AndAlso (
                                               cachedItem.ServiceTypeID Is Nothing OrElse
                                               (
                                                   cachedItem.ServiceTypeID IsNot Nothing AndAlso
                                                   (row.Field(Of Integer?)(Fields.SERVICETYPEID) = cachedItem.ServiceTypeID)
                                               )
                                           ) _
                                           AndAlso (
                                               cachedItem.ConsignmentClientID Is Nothing OrElse
                                               (
                                                   cachedItem.ConsignmentClientID IsNot Nothing AndAlso
                                                   (row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = cachedItem.ConsignmentClientID)
                                               )
                                           ) _
                                           AndAlso (
                                               (
                                                   Not cachedItem.IsActive OrElse
                                                   (
                                                       cachedItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)
                                                   )
                                               )
                                           ) _
                                           AndAlso (
                                               (
                                                   Not cachedItem.IsNotQuarantine OrElse
                                                   (
                                                       cachedItem.IsNotQuarantine AndAlso row.Field(Of Boolean)(Fields.ISNOTQUARANTINE)
                                                   )
                                               )
                                           ) _
                                           AndAlso (
                                               (
                                                   Not cachedItem.IsNotRepatriation OrElse
                                                   (
                                                       cachedItem.IsNotRepatriation AndAlso row.Field(Of Boolean)(Fields.ISNOTREPATRIATION)
                                                   )
                                               )
                                           ) _
                                           AndAlso (
                                               (
                                                   Not cachedItem.IsConfirmed OrElse
                                                   (
                                                       cachedItem.IsConfirmed AndAlso row.Field(Of Boolean)(Fields.ISCONFIRMED)
                                                   )
                                               )
                                           )
                                       )
                               End Function
                               ) _
                               .Select(Function(row) row).ToList()
                Catch ex As Exception
                    ' ToList forces the Where to run inside the Try, so a failure on any row
                    ' surfaces here as the inner exception. One example is Field(Of Boolean)
                    ' meeting a DBNull in a flag column, which throws an InvalidCastException.
                    Throw New Exception("Linq filtering exception for ServiceContract_SimpleList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence. With no rows left, Clone returns
                ' the same columns with no rows instead.
                If resultsLinq IsNot Nothing AndAlso resultsLinq.Count > 0 Then
                    ' resultsLinq is already a materialised List, so Count does not re-run the
                    ' filter. CopyToDataTable builds a new table from the surviving rows.
                    cachedItem.MasterData = resultsLinq.CopyToDataTable
                Else
                    cachedItem.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both columns and rows, so the returned table is separate from
                ' this entry's MasterData.
                cachedItem.MasterData = MasterData.Copy
            End If

            ' Each branch gives the returned item a newly built DataTable. Changing its rows
            ' therefore leaves the cached entry's MasterData as it was.
            Return cachedItem
        End Function
    End Class
End Namespace
