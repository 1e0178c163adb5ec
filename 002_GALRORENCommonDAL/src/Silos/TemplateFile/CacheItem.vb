Imports Microsoft.Data.SqlClient
Namespace Silos.TemplateFile
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property TemplateFileID As Integer?

    ''' <summary>
    ''' Builds new parameter objects on each read, so each command gets its own set.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            'Used to populate CacheItem with params of original proc call.
            Return New List(Of SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("TemplateFileID", SqlDbType.Int, ParameterDirection.Input, TemplateFileID)}
        End Get
    End Property

    ''' <summary>
    ''' Always holds one parameter, so ApplyLinq always takes the filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TemplateFileID As Integer?)
        Me.TemplateFileID = TemplateFileID
    End Sub

    ''' <summary>
    ''' Returns a new item. Me and its MasterData are left unchanged.
    ''' </summary>
    Public Function ApplyLinq(TemplateFileID As Integer?) As CacheItem
        'if called from Get() above (ie not via Filter in compo) then the args will be same as whats already been used to populate the CacheItems row-set.
        'if called via a compo Filter then the requested TemplateFileID may be different to that used to pre-populate the cache item row-set.
        Dim cacheItem As New CacheItem(Me.TemplateFileID) With {.TemplateFileID = TemplateFileID}
        With cacheItem
            .CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
            .RootDisplayName = Me.RootDisplayName
            .IsMaxRows = Me.IsMaxRows
            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A null ID keeps every row. Field maps DBNull to Nothing, and Nothing = ID is
                    ' not True, so rows with a null TEMPLATEFILEID are dropped.
                    rows = (From row In Me.MasterData
                           Where
                               (TemplateFileID Is Nothing OrElse row.Field(Of Integer?)(Fields.TEMPLATEFILEID) = TemplateFileID)
                           Select row).ToList()
                Catch ex As Exception
                    Throw New Exception(message:="Linq filtering exception for TemplateFile", innerException:=ex)
                End Try
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    .MasterData = rows.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty source, so no match yields an empty table
                    ' with the same columns.
                    .MasterData = Me.MasterData.Clone 'schema only...
                End If
            Else
                .MasterData = Me.MasterData.Copy
            End If
        End With
        Return cacheItem
    End Function

End Class
End Namespace
