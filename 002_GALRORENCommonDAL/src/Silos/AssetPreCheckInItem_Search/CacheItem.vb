' Extends the framework cache entry with the three search filters, which both identify a cached
' search and become the stored procedure's inputs.
#Region " Option Statements "

#End Region

#Region " Imports "

Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

#End Region

Namespace Silos.AssetPreCheckInItem_Search

#Region " CacheItem "

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property AssetSerialNo As String
        Public Property ConsignmentClientID As Integer?
        Public Property ParentAssetInstanceID As Integer?

        ''' <summary>
        ''' Each read builds fresh parameters from the current property values, in the order serial
        ''' number, client, parent instance. The serial number is sent as VarChar and the two ids as
        ''' Int, with Nothing passed through to the helper.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter("ParentAssetInstanceID", SqlDbType.Int, ParameterDirection.Input, ParentAssetInstanceID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list holding the same three parameters as a new SQLParameters read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Leaves all three filters as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(AssetSerialNo As String, ConsignmentClientID As Integer?, ParentAssetInstanceID As Integer?)
            Me.AssetSerialNo = AssetSerialNo
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ParentAssetInstanceID = ParentAssetInstanceID
        End Sub

    End Class

#End Region
End Namespace
