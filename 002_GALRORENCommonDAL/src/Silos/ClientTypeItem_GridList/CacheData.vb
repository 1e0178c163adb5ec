' Holds the optional client ID used to filter a cached client-type grid list and turns it into SQL
' parameters. The Fields module supplies the upper-case column names for that list.
Option Strict Off

Imports Microsoft.Data.SqlClient

Namespace Silos.ClientTypeItem_GridList

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem


        Public Property ClientID As Integer?


        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' A new list is built on every read, so callers never share or change one
                ' instance; a Nothing ClientID is handed to CreateParameter unchanged.
                Return New List(Of SqlParameter)({
                                                            DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
                                                            })
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' Copies SQLParameters into a separate list, so it holds the same single ClientID
                ' parameter and can be added to without touching the source.
                Dim oParams = New List(Of SqlParameter)()
                oParams.AddRange(SQLParameters)
                Return oParams
            End Get
        End Property


        Public Sub New()
        End Sub
        Public Sub New(ClientID As Integer?)
            Me.ClientID = ClientID
        End Sub


    End Class

    Public Module Fields

        ''' <summary>
        ''' These are module-level String fields, not Const values, and each holds its own name as
        ''' its value.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTTYPEID As String = "CLIENTTYPEID"
        Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
        Public ISSELECTED As String = "ISSELECTED"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"


    End Module

End Namespace
