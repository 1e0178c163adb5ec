Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ConsignmentClient_RepatAssetDecisionInProgress

Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ClientID As System.Nullable(Of Integer)

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' Builds new parameters on each read; a SqlParameter can sit in only one collection,
            ' so Parameters and the command each get their own.
            Return New List(Of SqlClient.SqlParameter) From {
                   Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
                   }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        ' LINQ is unable to handle nullable dates on the WHERE part of queries between ranges
        ' If you need to use ranges in the WHERE part of LINQ then process the ranges in the LINQ statement on the GUI and
        ' ensure that range values are never nullable otherwise LINQ barfs.
        Get
            ' Same parameters as SQLParameters, in a separate list.
            Dim linqParameterList As New List(Of SqlClient.SqlParameter)
            linqParameterList.AddRange(SQLParameters)
            Return linqParameterList
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal ClientID As System.Nullable(Of Integer))
         Me.ClientID = ClientID
    End Sub

End Class
End Namespace
