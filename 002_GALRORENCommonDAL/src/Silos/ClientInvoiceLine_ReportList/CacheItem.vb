' Cache entry for the report list query, carrying the optional processed date that both feeds the
' procedure parameter and decides cache matches in the API. SQLParameters builds a new
' one-parameter list from the current ProcessedDate on every read. LinqParameters returns a
' separate copy of that list.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data

Namespace Silos.ClientInvoiceLine_ReportList
	Public Class CacheItem
		Inherits Framework.CacheItem

#Region " Variables "

#End Region

#Region " Properties "

		Public Property ProcessedDate As Date?

		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From {
					DAL.Helpers.ParameterHelper.CreateParameter("ProcessedDate", SqlDbType.Date, ParameterDirection.Input, ProcessedDate)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim result As New List(Of SqlClient.SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New()
		End Sub

		Public Sub New(ProcessedDate As Date?)
			Me.ProcessedDate = ProcessedDate
		End Sub

#End Region

	End Class
End Namespace
