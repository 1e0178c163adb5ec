' Holds the row-by-row layout data for flowing report text. A FlowTextRow collects FlowTextItems
' in order through AddItem, and carries its height, the height it needs, keep-together and
' page-break flags and an optional group section number. Each item holds text or an image stream
' with its presentation, optional sizes, row index and span, left padding and border flags.
Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing
Imports Telerik.Reporting.Processing
Imports Telerik.Reporting.Processing.Expressions
Imports ConstantsCS = RalnoRo.Reporting.Constants

Namespace Models
    Friend Class FlowTextItem

        Friend Property Text As String = Nothing
        Friend Property ImageStream As System.IO.MemoryStream
        Friend Property Presentation As PresentationItem = New PresentationItem
        Friend Property Width As Integer? = Nothing
        Friend Property Height As Integer? = Nothing
        Friend Property OriginalHeight As Integer? = Nothing
        Friend Property RowIndex As Integer
        Friend Property RowSpan As Integer
        Friend Property LeftPadding As Integer = 0
        Friend Property HasVerticalBorders As Boolean
        Friend Property HasHorizontalBorders As Boolean
        Friend Property HasTopBorder As Boolean
        Friend Property HasBottomBorder As Boolean
    End Class
    Friend Class FlowTextRow
        Friend Property Height As Integer = 0
        Friend Property RequiredHeight As Integer = 0
        ''' <summary>
        ''' Starts as an empty list, so AddItem works on a new row without further setup.
        ''' </summary>
        Friend Property TextItems As New List(Of FlowTextItem)
        Friend Property IsKeepTogetherStart As Boolean
        Friend Property IsKeepTogetherEnd As Boolean
        Friend Property IsKeepTogetherHeaderStart As Boolean
        Friend Property IsKeepTogetherHeaderEnd As Boolean
        Friend Property IsPageBreak As Boolean
        Friend Property GroupSectionNo As Integer?
        Friend Sub AddItem(ByVal textItem As FlowTextItem)
            TextItems.Add(textItem)
        End Sub
    End Class

End Namespace
