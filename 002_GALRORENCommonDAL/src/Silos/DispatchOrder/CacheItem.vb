' Identifies a dispatch order cache entry by an optional DispatchOrderID and turns that ID into
' SQL parameters. Both parameter properties build new lists on every read, and LinqParameters
' copies what SQLParameters returns.
Option Explicit On
Option Strict On
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchOrder
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property DispatchOrderID As Integer?

        Public ReadOnly Property SQLParameters As Collections.Generic.List(Of SqlParameter)
            Get
                Dim l As New Generic.List(Of SqlParameter)
                ' A fresh list is built on each read, so a caller that adds to it never changes
                ' what later reads return.
                l.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
                Return l
            End Get
        End Property

        Public ReadOnly Property LinqParameters As Generic.List(Of SqlParameter)
            Get
                Dim l As New Generic.List(Of SqlParameter)
                l.AddRange(SQLParameters)
                Return l
            End Get
        End Property

        Public Sub New()
            MyBase.new()
        End Sub

        ''' <summary>
        '''Pass values for just the fields used to form the Cache Item ID
        ''' </summary>
        Public Sub New(DispatchOrderID As Integer?)
            MyBase.new()
            ' Only the ID is set here; the base class fields keep whatever the base constructor
            ' gives them.
            Me.DispatchOrderID = DispatchOrderID
        End Sub
    End Class
End Namespace
