' Holds the filter values for one dispatch load list query, turns them into stored procedure
' parameters, and derives a filtered copy of the loaded rows. The seven filter properties feed
' SQLParameters. ApplyLinq reads the inherited MasterData table, so that table must be filled
' before ApplyLinq is called. ApplyLinq then filters the rows in memory by haulier, load type,
' load number and chargeable flag, using the column names from the Fields module.
Imports System.Data.SqlDbType
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DispatchLoad_List
''' <summary>
''' Adds the dispatch load filters to the shared framework cache item, which supplies MasterData,
''' CacheItemID, expiry and naming members.
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' In ApplyLinq, Nothing in HaulierID, LoadTypeID or DispatchLoadNo means that filter keeps
    ''' every row.
    ''' </summary>
    Property HaulierID As Integer?
    Property LoadTypeID As Integer?
    Property DateFrom As Date?
    Property DateTo As Date?
    Property FilterDispatchLoadStatusID As Integer?
    Property DispatchLoadNo As Integer?
    ''' <summary>
    ''' In ApplyLinq, False means no chargeable filter and True keeps only chargeable rows.
    ''' </summary>
    Property IsChargeable As Boolean

    ''' <summary>
    ''' A new list is built on every read, with the seven filters in a fixed order, so adding a
    ''' filter means adding its parameter here too.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("HaulierID", Int, ParameterDirection.Input, HaulierID),
                ParameterHelper.CreateParameter("LoadTypeID", Int, ParameterDirection.Input, LoadTypeID),
                ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                ParameterHelper.CreateParameter("FilterDispatchLoadStatusID", Int, ParameterDirection.Input, FilterDispatchLoadStatusID),
                ParameterHelper.CreateParameter("DispatchLoadNo", Int, ParameterDirection.Input, DispatchLoadNo),
                ParameterHelper.CreateParameter("IsChargeable", Bit, ParameterDirection.Input, IsChargeable)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same parameters as SQLParameters, so a caller can change
    ''' this list without touching the other.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim p = New List(Of SqlParameter)
            p.AddRange(SQLParameters)
            Return p
        End Get
    End Property


    ''' <summary>
    ''' Leaves every nullable filter as Nothing and IsChargeable as False.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Copies each argument into the property of the same name.
    ''' </summary>
    Sub New(ByVal HaulierID As Integer?,
            ByVal LoadTypeID As Integer?,
            ByVal DateFrom As Date?,
            ByVal DateTo As Date?,
            ByVal FilterDispatchLoadStatusID As Integer?,
            ByVal DispatchLoadNo As Integer?,
            ByVal IsChargeable As Boolean)

        Me.HaulierID = HaulierID
        Me.LoadTypeID = LoadTypeID
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.FilterDispatchLoadStatusID = FilterDispatchLoadStatusID
        Me.DispatchLoadNo = DispatchLoadNo
        Me.IsChargeable = IsChargeable
    End Sub

    ''' <summary>
    ''' 1) Create new cacheitem  with same Main filters
    '''   (no data) for caller to then populate with needed linq filters
    ''' 2) Take a copy of MasterData table and filter the copy only using Linq to other filters
    '''    'Hmm, even thugh there is a one to one relationship between source and filtered cache item, I have to post it as a complete new
    ''' ... Could make original CacheItem a linked to legacy code, but this may cause bugs if our app has multiple users - better to risk some more memory use?
    ''' </summary>
    Public Function ApplyLinq(ByVal HaulierID As Integer?,
                              ByVal LoadTypeID As Integer?,
                              ByVal DispatchLoadNo As Integer?,
                              ByVal IsChargeable As Boolean) As CacheItem

        'Clone the current item, using master filters
        Dim _item As New CacheItem(Me.HaulierID,
                                   Me.LoadTypeID,
                                   DateFrom,
                                   DateTo,
                                   FilterDispatchLoadStatusID,
                                   Me.DispatchLoadNo,
                                   Me.IsChargeable) With {.HaulierID = HaulierID,
                                                          .LoadTypeID = LoadTypeID,
                                                          .DispatchLoadNo = DispatchLoadNo,
                                                          .IsChargeable = IsChargeable,
                                                          .CacheItemID = CacheItemID,
                                                          .CacheExpiryMins = CacheExpiryMins,
                                                          .ExpiryDateTime = ExpiryDateTime,
                                                          .ProcName = ProcName,
                                                          .RootName = RootName,
                                                          .RootDisplayName = RootDisplayName,
                                                          .IsMaxRows = IsMaxRows
                                                         }


        'Copy masterdata rows to new item that satisfy the linq parameters
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            ' At this point _item takes its date and status filters from this item, but its
            ' haulier, load type, load number and chargeable values come from the ApplyLinq
            ' arguments, because the With block overwrote the values the constructor copied.
            Dim DT As IEnumerable(Of DataRow)
            Try
                'DataTable.Select method doesn't give whole control over the filter, so using Linq. 
                'Build the Linq Filter....
                DT = Me.MasterData.AsEnumerable.
                    Where(Function(row As DataRow)
                              ' Each test passes when its filter is unset, so the row must match
                              ' every filter that is set. For example, a cached item loaded
                              ' without a haulier and then asked for HaulierID 5 keeps only rows
                              ' whose HAULIERID is 5. Field(Of Boolean) throws on a DBNull
                              ' chargeable value, and ToList runs the filter inside this Try, so
                              ' that error is caught here.
                              Return (
                                 (If(_item.HaulierID Is Nothing, True, row.Field(Of Integer?)(Fields.HAULIERID) = _item.HaulierID)) AndAlso
                                 (If(_item.LoadTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.LOADTYPEID) = _item.LoadTypeID)) AndAlso
                                 (If(_item.DispatchLoadNo Is Nothing, True, row.Field(Of Integer?)(Fields.DISPATCHLOADNO) = _item.DispatchLoadNo)) AndAlso
                                 (If(Not _item.IsChargeable, True, row.Field(Of Boolean)(Fields.ISCHARGEABLE))))
                          End Function).
                Select(Function(row) row).ToList()

            Catch ex As Exception
                ' Wraps any filtering error with the list name and keeps the original error as the
                ' inner exception.
                Throw New Exception("Linq filtering exception for DispatchLoad_List", ex)
            End Try

            'Copy filtered rows to cacheitem
            If DT IsNot Nothing AndAlso DT.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, which is why the count is checked
                ' first.
                _item.MasterData = DT.CopyToDataTable

            Else
                ' Clone copies only the schema, so no matching rows gives an empty table that
                ' still has every column.
                _item.MasterData = Me.MasterData.Clone()
            End If

        Else
            ' Copy brings over both the schema and the rows, so the result never shares a table
            ' with the cached item.
            _item.MasterData = Me.MasterData.Copy()
        End If

        Return _item
    End Function


End Class

''' <summary>
''' Gives the result column names by which ApplyLinq reads rows. These must match the MasterData
''' columns, or Field throws when it looks up the name.
''' </summary>
Public Module Fields
    Public DISPATCHDATE As String = "DISPATCHDATE"
    Public DISPATCHLOADID As String = "DISPATCHLOADID"
    Public DISPATCHLOADSTATUSNAME As String = "DISPATCHLOADSTATUSNAME"
    Public DISPATCHPALLETCOUNT As String = "DISPATCHPALLETCOUNT"
    Public DRIVERNAME As String = "DRIVERNAME"
    Public HAULIERID As String = "HAULIERID"
    Public HAULIERNAME As String = "HAULIERNAME"
    Public LOADTYPEID As String = "LOADTYPEID"
    Public LOADTYPENAME As String = "LOADTYPENAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public VEHICLEREG As String = "VEHICLEREG"
    Public HAULIERBOOKINGREF As String = "HAULIERBOOKINGREF"
    Public FILTERDISPATCHLOADSTATUSID As String = "FILTERDISPATCHLOADSTATUSID"
    Public DISPATCHLOADNOTEXT As String = "DISPATCHLOADNOTEXT"
    Public DISPATCHLOADNO As String = "DISPATCHLOADNO"
    Public ISALLOPEN As String = "ISALLOPEN"
    Public DISPATCHTOCLIENTNAMETEXT As String = "DISPATCHTOCLIENTNAMETEXT"
    Public DISPATCHTOSHORTADDRESS As String = "DISPATCHTOSHORTADDRESS"
    Public ISCHARGEABLE As String = "ISCHARGEABLE"
End Module
End Namespace
