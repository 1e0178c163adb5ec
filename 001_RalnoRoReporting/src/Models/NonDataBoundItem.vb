' Supplies a literal value through IDataItem; its type defaults to String, and its format and
' rules stay Nothing until set.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces

Namespace Models

    Friend Class NonDataBoundItem
        Implements IDataItem

        Friend Property Value As String = Nothing
        Friend Property Type As Type = GetType(String) Implements IDataItem.Type
        Friend Property Format As String = Nothing Implements IDataItem.Format
        ''' <summary>
        ''' Each instance gets its own new PresentationItem, so restyling one item does not affect
        ''' another.
        ''' </summary>
        Friend Property Presentation As PresentationItem = New PresentationItem Implements IDataItem.Presentation
        Friend Property ConditionalFormattingRules As List(Of ConditionalFormattingRule) = Nothing Implements IDataItem.ConditionalFormattingRules

    End Class
End Namespace
