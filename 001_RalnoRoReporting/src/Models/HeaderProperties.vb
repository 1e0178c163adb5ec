' Public settings for a report header: logo, title, left and right texts, subtitle, background
' colour and layout options. Font sizes, column widths, logo scale and header height are nullable
' and default to Nothing, so an unset value can be told apart from zero.
Imports RalnoRo.Reporting.Constants
Imports System.Drawing

Namespace Models

    Public Class HeaderProperties

        Public Property Logo As Drawing.Bitmap
        Public Property TitleText As String
        Public Property TitleFontSize As Double? = Nothing
        Public Property LeftText As String = Nothing
        Public Property LeftFontSize As Double? = Nothing
        Public Property LeftColumnWidth As Int32? = Nothing
        Public Property RightText As String = Nothing
        Public Property RightFontSize As Double? = Nothing
        Public Property RightColumnWidth As Int32? = Nothing
        Public Property SubTitleText As String = Nothing
        Public Property SubTitleFontSize As Double? = Nothing
        ''' <summary>
        ''' Assigning Nothing to a Color structure gives its default empty colour, not a null
        ''' reference.
        ''' </summary>
        Public Property ReportHeaderBackgroundColor As Color = Nothing
        Public Property LogoAlignment As Drawing.ContentAlignment = ContentAlignment.MiddleRight
        Public Property LogoScaleFactor As Decimal? = Nothing
        Public Property HeaderHeight As Int32? = Nothing
        Public Property IsSubTitleBold As Boolean
        Public Property HideSeparatorLine As Boolean
        Public Property IsFirstPageOnly As Boolean
    End Class
End Namespace
