' Cache entry for one AssetCheckIn Get, keyed by AssetCheckInID, able to rebuild its procedure
' parameters on demand.
Namespace Silos.AssetCheckIn

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property AssetCheckInID As Integer?

        ''' <summary>
        ''' Builds a new list on every read, holding one input parameter with AssetCheckInID.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                SQLParameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)
                SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("AssetCheckInID", SqlDbType.Int, ParameterDirection.Input, Me.AssetCheckInID))
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters, so each read also rebuilds that list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                LinqParameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)
                LinqParameters.AddRange(SQLParameters)
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(AssetCheckInID As Integer?)
            Me.AssetCheckInID = AssetCheckInID
        End Sub

    End Class

End Namespace
