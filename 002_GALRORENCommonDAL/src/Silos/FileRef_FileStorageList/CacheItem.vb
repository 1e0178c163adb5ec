Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.FileRef_FileStorageList
    Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem


		''' <summary>
		''' Define the sql parameters for calling the stored procedure.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new list is built on every read, so each caller gets its own list. The
                ' procedure currently takes no parameters.
                Dim retVal As New List(Of SqlParameter)
                'Add any mandatory parameters
                Return retVal
            End Get
        End Property

        ''' <summary>
        ''' Gets the linq parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' Copies SQLParameters and adds nothing of its own.
                Dim retVal As New List(Of SqlParameter)
                retVal.AddRange(SQLParameters)
                Return retVal
            End Get
        End Property

    End Class
End Namespace
