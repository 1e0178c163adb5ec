' Describes one imported column: its DataTable field name, expected header caption, .NET type,
' optional maximum length, and whether a value is required.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.FileImportHelper.Model
Public Class ImportColumnModel

    ''' <summary>
    ''' Used in error messages; it falls back to FieldName when no caption is set.
    ''' </summary>
    Public ReadOnly Property CompositeCaption As String
        Get
            Return If(Caption, FieldName)
        End Get
    End Property
    Public Property Caption As String = Nothing
    Public Property FieldName As String = Nothing
    Public Property Type As Type = Nothing
    Public Property IsRequired As Boolean = False
    Public Property Length As Integer? = Nothing

End Class
End Namespace
