Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.CSVExportHelper.Constant

Namespace Global.GALROREN.Common.Helpers.CSVExportHelper.Model
Public Class CSVColumn
    ''' <summary>
    ''' Db field name to pull data from
    ''' </summary>
    Public Property FieldName As String = Nothing

    ''' <summary>
    ''' Name of the column when being output in the CSV (if different to fieldname)
    ''' </summary>
    Public Property Caption As String = Nothing

    ''' <summary>
    ''' Determine if column represents a Boolean value
    ''' </summary>
    Public Property IsBoolean As Boolean = False

    Public Property Format As Constants.Format = Constants.Format.Text

    Public Property NewLineReplacement As Constants.NewLineReplacement = Constants.NewLineReplacement.Space

    Public ReadOnly Property NewLineReplacementChar As String
        Get
            ' Comma gives the separator character followed by a space, and every other setting
            ' gives a single space, e.g. "a\nb" becomes "a b".
            Return If(NewLineReplacement = Constants.NewLineReplacement.Comma, "٬", "") & " "
        End Get
    End Property
End Class
End Namespace
