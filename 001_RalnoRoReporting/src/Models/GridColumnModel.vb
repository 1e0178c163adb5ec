' Holds the settings for one grid column: a header, a cell source that is either bound to data or
' fixed text, and optional width, summary and column type that stay null when unset.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces

Namespace Models

    Friend Class GridColumnModel
        Friend Property Header As TextItem
        Friend Property Data As DataBoundItem
        Friend Property Text As NonDataBoundItem
        Friend Property Width As Int32? = Nothing
        Friend Property IsHTML As Boolean = False
        Friend Property ColumnSummaryType As ColumnSummaryType?
        Friend Property ColumnType As ColumnType?
        Friend Property IsCheckBox As Boolean = False
        Friend Property HasIndent As Boolean = False
        Friend Property HasMultilinePadding As Boolean = False

    End Class

End Namespace
