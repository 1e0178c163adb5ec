' Extends the framework cache item with the nullable RepatAssetActionID, which both keys cache
' lookups and feeds the procedure's single Int parameter. API.Get creates one per request and
' reads SQLParameters when it queries.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.RepatAssetAction_ValidImport
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Nothing is a valid value and is passed to CreateParameter as it is.
    ''' </summary>
    Public Property RepatAssetActionID As Integer?

    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim pl As New List(Of Microsoft.Data.SqlClient.SqlParameter)

            ' A new list is built on each read, holding one Int input parameter.
            pl.Add(Helpers.ParameterHelper.CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionID))

            Return pl
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim pl As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            pl.AddRange(SQLParameters)
            Return pl
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(RepatAssetActionID As Integer?)
        Me.RepatAssetActionID = RepatAssetActionID
    End Sub

End Class
End Namespace
