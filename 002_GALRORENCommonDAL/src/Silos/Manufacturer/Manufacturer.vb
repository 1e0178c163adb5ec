' Defines the Manufacturer silo's cache item and the string constants that name its manufacturer
' columns. Here SQLParameters yields no parameters, so LinqParameters, which copies SQLParameters
' into a new list, is empty as well.
Namespace Silos.Manufacturer
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Linq Filters"

#Region "SQL Parameters"

#Region "Report Library Properties"
    ''' <summary>
    ''' A new empty list is built on each read, so a caller that adds to the returned list does not
    ''' change what the next read returns.
    ''' </summary>
    Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        End Get
    End Property
#End Region
#End Region

#Region "Standard Code dont change"
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim xParams As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            xParams.AddRange(SQLParameters)
            Return xParams
        End Get
    End Property
#End Region


#End Region

End Class
''' <summary>
''' Each constant's value is the same text as its own name, so code can refer to a column by symbol
''' rather than by a string literal.
''' </summary>
Public Module Fields
    Public MANUFACTURERID As String = "MANUFACTURERID"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public MANUFACTURERTEXT As String = "MANUFACTURERTEXT"
    Public MANUFACTURERCLIENTID As String = "MANUFACTURERCLIENTID"
    Public MANUFACTURERCLIENTFROMDATE As String = "MANUFACTURERCLIENTFROMDATE"
End Module
End Namespace
