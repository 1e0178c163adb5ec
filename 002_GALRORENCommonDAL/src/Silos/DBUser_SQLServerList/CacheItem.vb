Imports GALROREN.Common.DAL.Constants.Verbs
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.Data
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUser_SQLServerList
    ''' <summary>
    ''' Adds the IsNotSystem flag, the stored procedure parameter built from it, and the
    ''' copy-and-filter step that Get uses on every successful return.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(IsNotSystem As Boolean)
            MyBase.New()
            Me.IsNotSystem = IsNotSystem
        End Sub

        ''' <summary>
        ''' Builds a new item that copies this item's metadata. The flag passed in decides which
        ''' rows of this item's MasterData go into the copy.
        ''' </summary>
        Public Function ApplyLinq(IsNotSystem As Boolean) As CacheItem
            Dim resultCacheItem As CacheItem
            resultCacheItem = New CacheItem(Me.IsNotSystem)
            ' The requested flag replaces the cached one. A full cached entry loaded with False
            ' can then be filtered for a True request.
            resultCacheItem.IsNotSystem = IsNotSystem
            resultCacheItem.CacheItemID = CacheItemID
            resultCacheItem.CacheExpiryMins = CacheExpiryMins
            resultCacheItem.ExpiryDateTime = ExpiryDateTime
            resultCacheItem.ProcName = ProcName
            resultCacheItem.RootName = RootName
            resultCacheItem.RootDisplayName = RootDisplayName
            resultCacheItem.IsMaxRows = IsMaxRows
            ' LinqParameters always holds the single IsNotSystem parameter, so this filtering
            ' branch is the one that runs.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then 'cache item requires filtering
                Dim filteredrows As IEnumerable(Of DataRow)
                Try
                    ' With the flag False every row is kept. With True, only rows whose
                    ' ISNOTSYSTEM column is True are kept. Field(Of Boolean) throws on a DBNull
                    ' value, and that error is wrapped below.
                    filteredrows = (From row As DataRow In MasterData
                                   Where
                                       Not resultCacheItem.IsNotSystem OrElse
                                       (resultCacheItem.IsNotSystem AndAlso row.Field(Of Boolean)(Fields.ISNOTSYSTEM))
                                   Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for DBUser_SQLServerList", ex)
                End Try
                ' CopyToDataTable throws when it gets no rows. An empty result therefore becomes a
                ' Clone instead, which has the same columns and no rows.
                If filteredrows IsNot Nothing AndAlso filteredrows.Count > 0 Then
                    resultCacheItem.MasterData = filteredrows.CopyToDataTable
                Else
                    resultCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both the schema and the rows, keeping the cached table separate
                ' from the returned one.
                resultCacheItem.MasterData = MasterData.Copy
            End If
            Return resultCacheItem
        End Function
        Private _IsNotSystem As Boolean
        Public Property IsNotSystem() As Boolean
            Get
                Return _IsNotSystem
            End Get
            Set
                _IsNotSystem = Value
            End Set
        End Property

        ''' <summary>
        ''' Builds a new list on each read, holding one bit parameter taken from the current flag.
        ''' Get passes it to the stored procedure.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, IsNotSystem)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property
    End Class
End Namespace
