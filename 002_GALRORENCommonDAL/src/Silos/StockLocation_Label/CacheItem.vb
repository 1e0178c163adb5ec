' Carries the StockLocationID filter for the label cache and converts it to parameters. Each read
' of SQLParameters builds a fresh one-item list with an Int input parameter named StockLocationID,
' and LinqParameters returns a new list copied from it. The parameterless constructor leaves the
' ID Nothing.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.ParameterHelper

Namespace Silos.StockLocation_Label
Public Class CacheItem
Inherits DAL.Framework.CacheItem

    Public Property StockLocationID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
            CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID)
        }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim p As New List(Of SqlClient.SqlParameter)
            p.AddRange(SQLParameters)
            Return p
        End Get
    End Property

#Region " Constructors "

    Public Sub New()
    End Sub
    Public Sub New(StockLocationID As Integer?)

        Me.StockLocationID = StockLocationID

    End Sub

#End Region

End Class
End Namespace
