Namespace Global.GALROREN.Common

    ''' <summary>
    ''' Display names screens put into their titles and messages.
    ''' </summary>
    Public NotInheritable Class Resource

        Public Const StockLocationName As String = "Stock Location"

    End Class

End Namespace
