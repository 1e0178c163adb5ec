' Cache entry for the originator recipient list, keyed by OriginatorClientID and IsExternal,
' together with the names of its result columns. SQLParameters turns the key into stored-procedure
' inputs. ApplyLinq turns a cached entry into a per-request copy whose rows match the requested
' IsExternal flag.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ForeignAsset_OriginatorRecipientList

    Public Class CacheExpiry
    End Class

    Public Class CacheItem

        Inherits Framework.CacheItem

        Public Sub New()
        End Sub

        Public Sub New(OriginatorClientID As Integer?, IsExternal As Boolean)
            Me.OriginatorClientID = OriginatorClientID
            Me.IsExternal = IsExternal
        End Sub

        Public Property OriginatorClientID As Integer?
        Public Property IsExternal As Boolean
        ''' <summary>
        ''' Builds a new list with new SqlParameter objects on each read. A parameter can belong to
        ''' only one command's collection, so values are never shared between commands.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("OriginatorClientID", SqlDbType.Int, ParameterDirection.Input, OriginatorClientID),
                ParameterHelper.CreateParameter("IsExternal", SqlDbType.Bit, ParameterDirection.Input, IsExternal)
            }
            End Get
        End Property
        ''' <summary>
        ''' Always holds the two SQL parameters, so ApplyLinq always takes its filtering branch for
        ''' this type.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim linqParameterList As New List(Of SqlParameter)
                linqParameterList.AddRange(SQLParameters)
                Return linqParameterList
            End Get
        End Property

        Public Function ApplyLinq(IsExternal As Boolean) As CacheItem

            ' Copies the identity, timing and truncation metadata; MasterData is filled separately
            ' below.
            Dim linqCacheItem As New CacheItem(OriginatorClientID, Me.IsExternal) With {
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            ' Overrides the flag from the constructor, so the copy reports the requested flag
            ' rather than the one the cache was loaded with.
            linqCacheItem.IsExternal = IsExternal

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim linqFilterResults As IEnumerable(Of DataRow)
                Try

                    ' Keeps every row when IsExternal is False, and otherwise only rows whose
                    ' ISEXTERNAL column is true. For example, rows flagged True, False, True give
                    ' two rows for an external request. Reading a null ISEXTERNAL as Boolean fails
                    ' and is wrapped below.
                    linqFilterResults = MasterData.
                    AsEnumerable().
                    Where(Function(row) Not linqCacheItem.IsExternal OrElse (linqCacheItem.IsExternal AndAlso row.Field(Of Boolean)(Fields.ISEXTERNAL))).
                    Select(Function(row) row).ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ForeignAsset_OriginatorRecipientList", ex)
                End Try

                ' CopyToDataTable cannot build from an empty sequence, so an empty result uses
                ' Clone, which gives the schema without rows.
                If linqFilterResults IsNot Nothing AndAlso linqFilterResults.Count > 0 Then
                    linqCacheItem.MasterData = linqFilterResults.CopyToDataTable
                Else
                    linqCacheItem.MasterData = MasterData.Clone
                End If

            Else

                ' Copy duplicates both schema and rows, so callers cannot change the cached table.
                linqCacheItem.MasterData = MasterData.Copy

            End If

            Return linqCacheItem

        End Function

    End Class

    ''' <summary>
    ''' Result column names; ISEXTERNAL drives the filter in ApplyLinq.
    ''' </summary>
    Public Module Fields

        Public DISPLAYNAME As String = "DISPLAYNAME"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public ISBCC As String = "ISBCC"
        Public ISCC As String = "ISCC"
        Public ORIGINATORCLIENTID As String = "ORIGINATORCLIENTID"
        Public ISEXTERNAL As String = "ISEXTERNAL"

    End Module

End Namespace
