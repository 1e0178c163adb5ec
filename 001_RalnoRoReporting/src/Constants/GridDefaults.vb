' Shared layout and style values for report grids: row height and padding, the grouping indent,
' footer padding when grouping, the alternate row colour, font name and sizes, and the border
' style and colour.
Imports Telerik.Reporting.Drawing

Namespace Constants
Public Module GridDefaults
    Public Const ROWHEIGHT As Integer = 20
    Public Const ROWHORIZONTALPADDING As Integer = 5
    Public Const ROWVERTICALPADDING As Integer = 3
    Public Const FOOTERPADDING_WHENGROUPING As Integer = 10
    Public Const GROUPINGINDENT As Integer = 20
    ''' <summary>
    ''' ReadOnly rather than Const because VB cannot declare a Color structure as a constant.
    ''' </summary>
    Public ReadOnly ROWALTERNATECOLOR As System.Drawing.Color = System.Drawing.Color.LightGreen
End Module

Public Module StyleDefaults
    Public Const FONTNAME As String = "Arial"
    Public Const DEFAULTFONTSIZE As Double = 8.0
    Public Const GRIDFONTSIZE As Double = 8.0
    Public Const FOOTERFONTSIZE As Double = 7.0


    Public ReadOnly BORDERTYPE As Telerik.Reporting.Drawing.BorderType = Telerik.Reporting.Drawing.BorderType.Dashed
    Public ReadOnly BORDERCOLOR As System.Drawing.Color = System.Drawing.Color.Black
End Module
End Namespace
