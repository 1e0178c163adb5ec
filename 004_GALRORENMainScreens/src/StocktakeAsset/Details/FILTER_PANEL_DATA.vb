' Accepts any fields object as valid by always returning True.
Namespace StocktakeAsset.Details
Friend Module FILTER_PANEL_DATA

    Public Function IsValid(fields As Fields) As Boolean

        Return True
    End Function
End Module
End Namespace
