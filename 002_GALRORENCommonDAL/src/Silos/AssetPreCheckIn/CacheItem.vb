' Adds the AssetPreCheckInID key to the framework cache item and turns it into the parameter list
' for usp_GetAssetPreCheckIn. API.Get compares this key when searching the cache, and reads
' SQLParameters once for the stored Parameters and once for the command.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetPreCheckIn

    ''' <summary>
    ''' Describes a single cached item for AssetPreCheckIn
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ' ReSharper disable once InconsistentNaming
        Public Property AssetPreCheckInID As Integer?

        ''' <summary>
        ''' Builds new SqlParameter objects on every read, so each caller gets its own list; the ID
        ''' is passed as is, including Nothing.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetPreCheckInID", SqlDbType.Int, ParameterDirection.Input, AssetPreCheckInID)
                    }
            End Get
        End Property

        ''' <summary>
        ''' A further copy of the SQLParameters list, made from a fresh read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim l As New List(Of SqlParameter)
                l.AddRange(SQLParameters)
                Return l
            End Get
        End Property

        ''' <summary>
        ''' Leaves AssetPreCheckInID as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(AssetPreCheckInID As Integer?)
            MyBase.New
            Me.AssetPreCheckInID = AssetPreCheckInID
        End Sub

    End Class

End Namespace
