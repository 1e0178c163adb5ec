' Builds Tahoma fonts of a chosen size and style, and random opaque colours drawn from one shared
' Random instance.
Imports System.Drawing

Namespace Helpers
    Public Class StyleHelper
        Private Shared ReadOnly rand As System.Random = New System.Random()

        Public Shared Function GetFont(Optional fontSize As Single = 8.25!, Optional isBold As Boolean = False, Optional isItalic As Boolean = False, Optional bold As Boolean = False) As Font
            ' Starts as Regular (0); either bold flag sets Bold, and italic is ORed in, so isBold
            ' with isItalic gives Bold Or Italic.
            Dim selectedStyle As FontStyle = CType(0, FontStyle)
            ' Some screens name the bold flag bold.
            If isBold OrElse bold Then _
                selectedStyle = FontStyle.Bold
            If isItalic Then _
                selectedStyle = Drawing.FontStyle.Italic Or selectedStyle
            Return New Font(New FontFamily("Tahoma"), fontSize, selectedStyle)
        End Function

        Public Shared Function RandomColour() As Color
            ' Next(256) yields 0 to 255 for each channel, and this overload leaves alpha at 255.
            Return Drawing.Color.FromArgb(rand.Next(256), rand.Next(256), rand.Next(256))
        End Function


    End Class
End Namespace
