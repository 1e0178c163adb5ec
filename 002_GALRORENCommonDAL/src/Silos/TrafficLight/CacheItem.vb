' Holds one cached set of traffic-light rows and makes filtered copies of it. The inherited
' MasterData table is the row source. SQLParameters is always empty, so the stored procedure gets
' no arguments and returns every row. LinqParameters carries TrafficLightID, which is used only
' for the in-memory filter. ApplyLinq builds a new item that takes this item's metadata and keeps
' only the rows matching the requested ID.
Imports Microsoft.Data.SqlClient

Namespace Silos.TrafficLight


Public Class CacheItem
    Inherits Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter)
        End Get
    End Property

    Public Property TrafficLightID As Integer?

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' The list always starts with the TrafficLightID parameter, so its count is at least
            ' one even when SQLParameters is empty.
            Dim p = New List(Of SqlParameter) From
                       {
                        Helpers.ParameterHelper.CreateParameter("TrafficLightID", SqlDbType.Int, ParameterDirection.Input, TrafficLightID)
                    }
            p.AddRange(SQLParameters)

            Return p
        End Get
    End Property

    ' This routine is required for caching purposes.
    Public Function ApplyLinq(TrafficLightID As Integer?) As CacheItem
        Dim c As CacheItem = New CacheItem() With
                                    {
                                        .TrafficLightID = TrafficLightID
                                    }

        ' Copies the cache metadata so the filtered item expires and reports the same way as its
        ' source.
        With c
            .CacheItemID = CacheItemID
            .CacheExpiryMins = CacheExpiryMins
            .ExpiryDateTime = ExpiryDateTime
            .ProcName = ProcName
            .RootName = RootName
            .RootDisplayName = RootDisplayName
            .IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' With no ID every row passes. With ID 3 only rows whose TRAFFICLIGHTID is 3
                    ' are kept. A row with a null ID compares to Nothing, and Where treats that as
                    ' no match.
                    rows = (From row In MasterData
                           Where If(c.TrafficLightID.HasValue, row.Field(Of Integer?)(Fields.TRAFFICLIGHTID) = c.TrafficLightID, True)
                           Select row).ToList()
                Catch ex As Exception
                    ' Wraps any query failure so callers see which silo failed, with the original
                    ' exception kept as the inner one.
                    Throw New Exception("Linq filtering exception for TrafficLight", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so no matches yields Clone(), which
                ' has the same columns but no rows.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then .MasterData = rows.CopyToDataTable() Else .MasterData = MasterData.Clone()
            Else
                .MasterData = MasterData.Copy()
            End If
        End With

        Return c
    End Function
End Class


End Namespace
