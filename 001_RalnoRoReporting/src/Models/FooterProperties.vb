' Carries optional footer settings: run date and time, column width, height and text, each Nothing
' until a caller sets it.
Imports System.Drawing.Printing

Namespace Models
    Public Class FooterProperties

        Public Property RunDateTime As DateTime? = Nothing
        Public Property ColumnWidth As Integer? = Nothing
        Public Property Height As Integer? = Nothing
        Public Property FooterText As String = Nothing

        Public Sub New()
            'Empty Constructor
        End Sub

    End Class

End Namespace
