' Holds a filtered copy of cached Config master data. ApplyLinq builds a new item that carries
' over this item's cache metadata and keeps only the MasterData rows that match a given ConfigID.
' LinqParameters joins the ConfigID parameter with the SQLParameters list, which is always empty,
' so it always has at least one entry.
Option Explicit On
Option Strict On

Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Config
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

	''' <summary>
	''' Returns a new empty list on every read, and LinqParameters appends it after the ConfigID
	''' parameter.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim ret As New List(Of SqlParameter)
			Return ret
		End Get
	End Property


    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim ret As New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.Input, ConfigID)
            }
            ret.AddRange(SQLParameters)

            Return ret
        End Get
    End Property

	Public Property ConfigID As Integer?

	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' The ConfigID argument shadows the property, so the filter uses the argument and not this
	''' item's ConfigID. For example, ConfigID 5 keeps only rows whose CONFIGID field is 5, while
	''' Nothing keeps every row.
	''' </summary>
	Public Function ApplyLinq(ConfigID As Integer?) As CacheItem
		Dim ret As New CacheItem
        ret.ConfigID = ConfigID
        ret.CacheItemID = Me.CacheItemID
		ret.CacheExpiryMins = Me.CacheExpiryMins
		ret.ExpiryDateTime = Me.ExpiryDateTime
		ret.ProcName = Me.ProcName
		ret.RootName = Me.RootName
		ret.RootDisplayName = Me.RootDisplayName
		ret.IsMaxRows = Me.IsMaxRows
		'apply the filter value changes here....
		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            'any errors will cause a fatal error to be thrown on the server for ADO etc clients...
            Try
                rows = MasterData.AsEnumerable.Where(Function(row)
                                                         Return ((
                                                                (ConfigID Is Nothing OrElse (ConfigID IsNot Nothing AndAlso Nullable.Equals(row.Field(Of Integer?)(Fields.CONFIGID), ConfigID)))
                                                                ))
                                                     End Function).Select(Function(row) row).ToList()

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Config", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone gives an
            ' empty table with the same columns instead.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                ret.MasterData = rows.CopyToDataTable
            Else
                ret.MasterData = MasterData.Clone
            End If
        Else
            'just copy from the parent's masterdata
            ret.MasterData = MasterData.Copy
        End If
        Return ret
	End Function
End Class
End Namespace
