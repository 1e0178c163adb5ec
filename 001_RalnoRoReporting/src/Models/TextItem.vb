' Pairs a text string with its own fresh default PresentationItem styling.
Imports RalnoRo.Reporting.Constants

Namespace Models

    Friend Class TextItem
        Friend Property Text As String = Nothing
        Friend Property Presentation As PresentationItem = New PresentationItem
    End Class
End Namespace
