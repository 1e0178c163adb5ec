' A cache entry keyed on DBUserID and DeviceName. SQLParameters turns both keys into procedure
' inputs. API.Get uses them for the command and stores them on the item. LinqParameters is just a
' fresh copy of the same parameters.
Imports Microsoft.Data.SqlClient

Namespace Silos.TwoFactorDevice


Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DBUserID As Integer?
    Public Property DeviceName As String

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Each read builds a new list, so callers never share one parameter collection.
            Return New List(Of SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID),
                Helpers.ParameterHelper.CreateParameter("DeviceName", SqlDbType.VarChar, ParameterDirection.Input, DeviceName)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim p = New List(Of SqlParameter)
            p.AddRange(SQLParameters)

            Return p
        End Get
    End Property

    ''' <summary>
    ''' Leaves both keys Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Used by API.Get, which then compares cached items on these two keys.
    ''' </summary>
    Public Sub New(
                    DBUserID As Integer?,
                    DeviceName As String
                    )
        Me.DBUserID = DBUserID
        Me.DeviceName = DeviceName
    End Sub
End Class


End Namespace
