' Carries the single InvoiceTypeID filter of a list request on top of the shared cache item.
' SQLParameters turns it into one Int input parameter named InvoiceTypeID, built afresh on each
' read. LinqParameters returns a separate list holding those same newly built parameters.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DebitCreditInvoiceLineType_List
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property InvoiceTypeID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("InvoiceTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceTypeID)
            }
        End Get
    End Property


    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim objList As New List(Of SqlParameter)

            objList.AddRange(SQLParameters)

            Return objList

        End Get
    End Property

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(
        ByVal InvoiceTypeID As Integer?
        )
        MyBase.New
        Me.InvoiceTypeID = InvoiceTypeID
    End Sub

End Class
End Namespace
