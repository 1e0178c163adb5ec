' Holds one cached result of the check-in lookup by unique identifier, extending the shared cache
' item with that key. The API's Get builds one from the caller's identifier, copies SQLParameters
' into Parameters, sends them to the stored procedure, and on later calls compares
' UniqueIdentifier to decide whether to reuse it.
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetCheckIn_ByUniqueIdentifier
    Public Class CacheItem
        Inherits Framework.CacheItem

        ' Properties
#Region "Properties"
        Public Property UniqueIdentifier As String
#End Region

        ' SQL and LINQ Parameters
#Region "SQL/Linq Parameters"
        ''' <summary>
        ''' Built afresh on each read from the current UniqueIdentifier, which may be Nothing; it
        ''' has a single NVarChar input.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim sqlParams As New List(Of SqlClient.SqlParameter)
                sqlParams.Add(ParameterHelper.CreateParameter("UniqueIdentifier", SqlDbType.NVarChar, ParameterDirection.Input, UniqueIdentifier))
                Return sqlParams
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim linqParams As New List(Of SqlClient.SqlParameter)
                linqParams.AddRange(SQLParameters)
                Return linqParams
            End Get
        End Property
#End Region

        ' Constructors
#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(UniqueIdentifier As String)
            Me.UniqueIdentifier = UniqueIdentifier
        End Sub
#End Region

    End Class
End Namespace
