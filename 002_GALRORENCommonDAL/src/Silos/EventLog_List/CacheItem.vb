Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.EventLog_List

    ''' <summary>
    ''' Cache entry for the event log list; the procedure takes no parameters.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "


#End Region

#Region " Properties "

        ''' <summary>
        ''' Always a new, empty list, so the command gets no parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters, so this list is empty as well.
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

        ''' <summary>
        ''' The only constructor; there are no filters to set.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

#End Region

    End Class

End Namespace
