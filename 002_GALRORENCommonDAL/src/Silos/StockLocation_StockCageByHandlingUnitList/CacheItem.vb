' Holds one stock cage result set keyed by a single handling unit ID. SQLParameters sends that ID
' to the stored procedure as an Int input.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.StockLocation_StockCageByHandlingUnitList
Public Class CacheItem
  Inherits Framework.CacheItem

#Region " Properties "

    Public Property HandlingUnitStockLocationID As Integer?

#End Region

#Region " "

    ''' <summary>
    ''' Builds a new list on every read, so the API's stored Parameters and the command's parameters
    ''' are distinct objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("HandlingUnitStockLocationID", SqlDbType.Int, ParameterDirection.Input, HandlingUnitStockLocationID)
            }
        End Get
    End Property
#End Region

#Region " "

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim TmpList As New List(Of SqlParameter)
            TmpList.AddRange(SQLParameters)
            Return TmpList
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal HandlingUnitStockLocationID As Integer?)
        MyBase.New

        Me.HandlingUnitStockLocationID = HandlingUnitStockLocationID

    End Sub

End Class
End Namespace
