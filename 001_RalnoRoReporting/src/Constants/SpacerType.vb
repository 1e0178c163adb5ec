Namespace Constants
    ''' <summary>
    ''' What RalnoRoReport.AddSection puts after a section: nothing, a short (5 px) spacer, a full
    ''' line spacer, a page break, or a spacer followed by a horizontal line.
    ''' </summary>
    Public Enum SpacerType
        None
        [Short]
        Full
        PageBreak
        Line
    End Enum
End Namespace
