Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBProcData

    ''' <summary>
    ''' Cache entry for the whole DBProcData list. ProcID is never sent to the procedure; ApplyLinq narrows the list to one procedure.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' Never sent to the database, so one cached list serves every ProcID.
        ''' </summary>
        Public Property ProcID As Integer?

#End Region

#Region " Properties "

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' The procedure takes no parameters, so the whole list is loaded once.
                Return New List(Of SqlParameter)
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ProcID As Integer?)
            Me.ProcID = ProcID
        End Sub

        Public Function ApplyLinq(ProcID As Integer?) As CacheItem
            ' The new entry first gets this entry's ProcID, which the argument then replaces. Only
            ' the metadata fields copied below carry across.
            Dim CacheItemInstance As New CacheItem(Me.ProcID)

            CacheItemInstance.ProcID = ProcID

            CacheItemInstance.CacheItemID = Me.CacheItemID
            CacheItemInstance.CacheExpiryMins = Me.CacheExpiryMins
            CacheItemInstance.ExpiryDateTime = Me.ExpiryDateTime
            CacheItemInstance.ProcName = Me.ProcName
            CacheItemInstance.RootName = Me.RootName
            CacheItemInstance.RootDisplayName = Me.RootDisplayName
            CacheItemInstance.IsMaxRows = Me.IsMaxRows

            ' With no ProcID, Copy returns the full table with its data, so the caller cannot
            ' alter the cached rows.
            If CacheItemInstance.ProcID IsNot Nothing Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' Field(Of Integer?) reads DBNull as Nothing. Comparing Nothing yields
                    ' Nothing, which Where treats as False, so rows with no PROCID are excluded.
                    filteredRows = (From row In Me.MasterData
                                   Where (If(CacheItemInstance.ProcID Is Nothing, True, row.Field(Of Integer?)(Fields.PROCID) = CacheItemInstance.ProcID))
                                   Select row).ToList()
                Catch Ex As Exception
                    ' Wraps failures such as a missing PROCID column or a value that cannot be
                    ' read as an integer.
                    Throw New Exception("Linq filtering exception for DBProcData", Ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so no match falls back to Clone.
                ' Clone gives an empty table with the same columns, for example when ProcID 42 is
                ' absent.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    CacheItemInstance.MasterData = filteredRows.CopyToDataTable
                Else
                    CacheItemInstance.MasterData = Me.MasterData.Clone
                End If
            Else
                CacheItemInstance.MasterData = Me.MasterData.Copy
            End If

            Return CacheItemInstance

        End Function

#End Region

    End Class

End Namespace
