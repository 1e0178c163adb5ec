Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.FileRef_OrphanList
    Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem


		''' <summary>
		''' Define the sql parameters for calling the stored procedure.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A fresh list on each read keeps callers from sharing one. No parameters are
                ' passed today.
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
                ' Mirrors SQLParameters with nothing extra.
                Dim retVal As New List(Of SqlParameter)
                retVal.AddRange(SQLParameters)
                Return retVal
            End Get
        End Property

    End Class
End Namespace
