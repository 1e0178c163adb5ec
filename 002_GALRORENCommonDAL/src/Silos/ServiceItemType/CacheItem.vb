Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceItemType

    ''' <summary>
    ''' Cache entry for one service item type, or all of them when ServiceItemTypeID is Nothing.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' Carried into SQLParameters as the ServiceItemTypeID input, read afresh each time that
        ''' property is read.
        ''' </summary>
        Public Property ServiceItemTypeID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Builds a new list on every read, so a caller may add to or change it without touching
        ''' this item; it holds one Int input parameter built from ServiceItemTypeID at that moment.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ServiceItemTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceItemTypeID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Another fresh list, filled from a new read of SQLParameters; it holds exactly the same
        ''' parameters.
        ''' </summary>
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

        ''' <summary>
        ''' The base's parameterless constructor still runs here implicitly, as in the empty
        ''' overload.
        ''' </summary>
        Public Sub New(ServiceItemTypeID As Integer?)
            Me.ServiceItemTypeID = ServiceItemTypeID
        End Sub

#End Region

    End Class

End Namespace
