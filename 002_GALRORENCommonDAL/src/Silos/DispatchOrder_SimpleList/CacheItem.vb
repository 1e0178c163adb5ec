' Holds one cached simple-list result together with the three values it was requested with.
' SQLParameters turns those values into stored-procedure inputs. ApplyLinq derives a copy for a
' specific request from a cached superset by filtering its MasterData on client and open flag.
Imports GALROREN.Common.DAL.Framework
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DispatchOrder_SimpleList
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ConsignmentClientID As Int32?
    Public Property IsAllOpen As Boolean    
    Public Property DispatchLoadID As Int32?

    Sub New()
    End Sub
    Sub New(
      ByVal ConsignmentClientID As Int32?,
     ByVal IsAllOpen As Boolean,
     ByVal DispatchLoadID As Int32?
    )
        Me.ConsignmentClientID = ConsignmentClientID
        Me.IsAllOpen = IsAllOpen
        Me.DispatchLoadID = DispatchLoadID
    End Sub

    'ADDITIONAL
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' Built anew on every read; null IDs are handed to CreateParameter as they are.
            Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
               Helpers.ParameterHelper.CreateParameter("IsAllOpen", SqlDbType.Bit, ParameterDirection.Input, IsAllOpen),
               Helpers.ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Always holds the three SQL parameters, so ApplyLinq takes its filtering path for this class.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim lp As New List(Of SqlClient.SqlParameter)
            lp.AddRange(Me.SQLParameters)
            Return lp
        End Get
    End Property

    Public Function ApplyLinq(
          ByVal ConsignmentClientID As Int32?,
         ByVal IsAllOpen As Boolean
       ) As CacheItem

        ' Starts from the cached item's values and then takes the requested client and flag.
        ' DispatchLoadID stays the cached one, which Get has already matched exactly.
        Dim newCI = New CacheItem(Me.ConsignmentClientID, Me.IsAllOpen, DispatchLoadID)
        newCI.ConsignmentClientID = ConsignmentClientID
        newCI.IsAllOpen = IsAllOpen

        newCI.CacheItemID = Me.CacheItemID
        newCI.CacheExpiryMins = Me.CacheExpiryMins
        newCI.ExpiryDateTime = Me.ExpiryDateTime
        newCI.ProcName = Me.ProcName
        newCI.RootName = Me.RootName
        newCI.RootDisplayName = Me.RootDisplayName
        newCI.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim q As IEnumerable(Of DataRow)
            Try
                ' A null client keeps all rows; IsAllOpen True keeps only ISALLOPEN rows. ToList
                ' reads the rows here, inside the Try, before q.Count below.
                q = (From row In Me.MasterData
                    Where (If(newCI.ConsignmentClientID Is Nothing, True, row.Field(Of Int32?)(Fields.CONSIGNMENTCLIENTID) = newCI.ConsignmentClientID)) And
                       (If(newCI.IsAllOpen = False, True, If(newCI.IsAllOpen = True, row.Field(Of Boolean)(Fields.ISALLOPEN) = True, False)))
                    Select row).ToList()
            Catch ex As Exception
                ' Any failure while reading row fields surfaces wrapped with the silo name and the
                ' original as the inner exception. One example is a DBNull ISALLOPEN read as
                ' Boolean under a True flag.
                Throw New Exception("Linq filtering exception for DispatchOrder_SimpleList", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone supplies
            ' the same columns with no rows.
            If q IsNot Nothing AndAlso q.Count > 0 Then
                newCI.MasterData = q.CopyToDataTable
            Else
                newCI.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy keeps both schema and rows in a table separate from the cached one.
            newCI.MasterData = Me.MasterData.Copy
        End If

        Return newCI
    End Function
End Class
End Namespace
