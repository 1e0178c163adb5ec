' Holds five asset model filter values, turns them into stored procedure input parameters, and
' builds narrowed cache entries from an entry that is already loaded. ApplyLinq copies the cache
' bookkeeping from the source entry and filters its MasterData rows in memory with the new values.
' A broader cached result can therefore answer a narrower request without another query.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetModel
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Properties"

    ''' <summary>
    ''' In ApplyLinq, a Nothing value for any nullable filter here means that column is not
    ''' filtered.
    ''' </summary>
    Public Property AssetTypeID As Integer?
    Public Property AssetModelName As String
    ''' <summary>
    ''' False does not mean inactive only: ApplyLinq then skips the active filter, while True keeps
    ''' only rows whose ISACTIVE is True.
    ''' </summary>
    Public Property IsActive As Boolean
    Public Property HazardGroupID As Integer?
    Public Property SmartMeterGroupID As Integer?


#End Region


    ''' <summary>
    ''' Each read calls ParameterHelper.CreateParameter again, so the list always reflects the
    ''' current property values.
    ''' </summary>
    Public ReadOnly Property SQLParameters As Generic.List(Of SqlParameter)
        Get
            Return New Generic.List(Of SqlParameter) From {ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                                                           ParameterHelper.CreateParameter("AssetModelName", SqlDbType.VarChar, ParameterDirection.Input, AssetModelName),
                                                           ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                                                           ParameterHelper.CreateParameter("HazardGroupID", SqlDbType.Int, ParameterDirection.Input, HazardGroupID),
                                                           ParameterHelper.CreateParameter("SmartMeterGroupID", SqlDbType.Int, ParameterDirection.Input, SmartMeterGroupID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Puts a fresh SQLParameters result into another list; ApplyLinq checks only that this list is
    ''' not empty before filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As Generic.List(Of SqlParameter)
        Get
            Dim lClone As New Generic.List(Of SqlParameter)
            lClone.AddRange(SQLParameters)
            Return lClone
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal AssetTypeID As Integer?, ByVal AssetModelName As String, ByVal IsActive As Boolean, ByVal HazardGroupID As Integer?, ByVal SmartMeterGroupID As Integer?)

        Me.AssetTypeID = AssetTypeID
        Me.AssetModelName = AssetModelName
        Me.IsActive = IsActive
        Me.HazardGroupID = HazardGroupID
        Me.SmartMeterGroupID = SmartMeterGroupID

    End Sub

    Public Function ApplyLinq(ByVal AssetTypeID As Integer?, ByVal AssetModelName As String, ByVal IsActive As Boolean, ByVal HazardGroupID As Integer?, ByVal SmartMeterGroupID As Integer?) As CacheItem
        ' The new values overwrite these constructor values straight after; only the base-class
        ' cache fields copied below carry over from this entry.
        Dim cached As New AssetModel.CacheItem(Me.AssetTypeID, Me.AssetModelName, Me.IsActive, Me.HazardGroupID, Me.SmartMeterGroupID)
        cached.AssetTypeID = AssetTypeID
        cached.AssetModelName = AssetModelName
        cached.IsActive = IsActive
        cached.HazardGroupID = HazardGroupID
        cached.SmartMeterGroupID = SmartMeterGroupID


        ' Carrying over the ID, the expiry and the max-rows flag makes the derived entry expire
        ' with its source, and it still reports whether the source was truncated.
        cached.CacheItemID = Me.CacheItemID
        cached.CacheExpiryMins = Me.CacheExpiryMins
        cached.ExpiryDateTime = Me.ExpiryDateTime
        cached.ProcName = Me.ProcName
        cached.RootName = Me.RootName
        cached.RootDisplayName = Me.RootDisplayName
        cached.IsMaxRows = Me.IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filteredResult As IEnumerable(Of DataRow)
            Try
                ' Example: AssetTypeID 3, AssetModelName "pump", IsActive True and the rest
                ' Nothing keep rows with ASSETTYPEID 3, a name equal to PUMP after upper-casing,
                ' and ISACTIVE True. A null name in a row compares as an empty string.
                filteredResult = (From rows In MasterData
                                  Where
                                  (cached.AssetTypeID Is Nothing OrElse (cached.AssetTypeID IsNot Nothing AndAlso rows.Field(Of Integer?)(Fields.ASSETTYPEID) = cached.AssetTypeID)) AndAlso
                                  (cached.AssetModelName Is Nothing OrElse (cached.AssetModelName IsNot Nothing AndAlso If(rows.Field(Of String)(Fields.ASSETMODELNAME), String.Empty).ToUpper() = cached.AssetModelName.ToUpper())) AndAlso
                                  (Not cached.IsActive OrElse (cached.IsActive AndAlso rows.Field(Of Boolean)(Fields.ISACTIVE) = True)) AndAlso
                                  (cached.HazardGroupID Is Nothing OrElse (cached.HazardGroupID IsNot Nothing AndAlso rows.Field(Of Integer?)(Fields.HAZARDGROUPID) = cached.HazardGroupID)) AndAlso
                                  (cached.SmartMeterGroupID Is Nothing OrElse (cached.SmartMeterGroupID IsNot Nothing AndAlso rows.Field(Of Integer?)(Fields.SMARTMETERGROUPID) = cached.SmartMeterGroupID))
                                  Select rows).ToList()
            Catch ex As Exception
                ' Any failure inside the query, such as a missing column or a type mismatch in
                ' Field, is rethrown with the original exception as InnerException.
                Throw New Exception("Linq filtering exception for AssetModel", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone gives an
            ' empty table with the same columns instead.
            If filteredResult IsNot Nothing AndAlso filteredResult.Count > 0 Then
                cached.MasterData = filteredResult.CopyToDataTable
            Else
                cached.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates the schema and the rows, so the derived entry does not share its
            ' table with this one.
            cached.MasterData = MasterData.Copy
        End If

        Return cached
    End Function
End Class
End Namespace
