Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_OriginalServiceContractList

    ''' <summary>
    ''' Cache entry for one filter set of the original service contract list.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' The six filters. API.Get compares each one against a request to find a cached match and
        ''' sends each as the stored-procedure parameter of the same name.
        ''' </summary>
        Public Property ConsignmentClientID As Integer?
        Public Property OriginalAssetModelID As Integer?
        Public Property OriginalAssetTypeID As Integer?
        Public Property OriginalManufacturerID As Integer?
        Public Property OriginalManufactureYear As Integer?
        Public Property SalesOrderID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Builds a new list on each read, with one Int input parameter per filter in the order the
        ''' properties are declared. A filter left as Nothing is still passed to
        ''' ParameterHelper.CreateParameter rather than left out.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
                    ParameterHelper.CreateParameter("OriginalAssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.OriginalAssetModelID),
                    ParameterHelper.CreateParameter("OriginalAssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.OriginalAssetTypeID),
                    ParameterHelper.CreateParameter("OriginalManufacturerID", SqlDbType.Int, ParameterDirection.Input, Me.OriginalManufacturerID),
                    ParameterHelper.CreateParameter("OriginalManufactureYear", SqlDbType.Int, ParameterDirection.Input, Me.OriginalManufactureYear),
                    ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the parameters SQLParameters returns at that moment, read fresh
        ''' through its getter, so changes to this list do not reach other callers.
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
        ''' Leaves every filter as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' VB runs the base class's parameterless constructor implicitly before these assignments.
        ''' Each argument is stored as given, including Nothing.
        ''' </summary>
        Public Sub New(ConsignmentClientID As Integer?, OriginalAssetModelID As Integer?, OriginalAssetTypeID As Integer?, OriginalManufacturerID As Integer?, OriginalManufactureYear As Integer?, SalesOrderID As Integer?)
            Me.ConsignmentClientID = ConsignmentClientID
            Me.OriginalAssetModelID = OriginalAssetModelID
            Me.OriginalAssetTypeID = OriginalAssetTypeID
            Me.OriginalManufacturerID = OriginalManufacturerID
            Me.OriginalManufactureYear = OriginalManufactureYear
            Me.SalesOrderID = SalesOrderID
        End Sub

#End Region

    End Class

End Namespace
