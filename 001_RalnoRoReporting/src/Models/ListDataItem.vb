' Describes one list entry: a caption, a value from any IDataItem or a fixed text, plus optional
' row span and height.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces

Namespace Models

    Friend Class ListDataItem

        Friend Property Caption As TextItem
        Friend Property Data As IDataItem
        Friend Property StaticValue As TextItem
        Friend Property isHtml As Boolean
        Friend Property RowSpan As Int32?
        Friend Property Height As Int32?

    End Class
End Namespace
