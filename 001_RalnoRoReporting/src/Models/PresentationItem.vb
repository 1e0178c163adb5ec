' Holds the styling for one piece of text: alignment, rotation angle, font, colours, emphasis and
' border. It defaults to black Arial at size 8, aligned middle-left, with no border.
Imports RalnoRo.Reporting.Constants
Imports System.Drawing

Namespace Models

    Friend Class PresentationItem
        Friend Property AlignmentH As AlignmentH = AlignmentH.MiddleLeft
        Friend Property AlignmentV As AlignmentV = AlignmentV.Middle
        Friend Property Angle As Int32 = 0
        Friend Property Bold As Boolean = False
        Friend Property FontName As String = "Arial"
        Friend Property FontSize As Double? = 8
        Friend Property FontColor As Color = Color.Black
        ''' <summary>
        ''' Unlike FontColor, BackColor has no initializer, so it starts as the default empty Color.
        ''' </summary>
        Friend Property BackColor As Color
        Friend Property Italics As Boolean = False
        Friend Property Underline As Boolean = False
        Friend Property BorderType As BorderType = BorderType.None

        ''' <summary>
        ''' Copies every property into a new instance, so a caller can change the copy without
        ''' altering a style that other items share.
        ''' </summary>
        Friend Function Clone() As PresentationItem
            Dim myClone As PresentationItem = New PresentationItem With {
                .AlignmentH = Me.AlignmentH,
                .AlignmentV = Me.AlignmentV,
                .Angle = Me.Angle,
                .Bold = Me.Bold,
                .FontName = Me.FontName,
                .FontSize = Me.FontSize,
                .FontColor = Me.FontColor,
                .BackColor = Me.BackColor,
                .Italics = Me.Italics,
                .Underline = Me.Underline,
                .BorderType = Me.BorderType
            }
            Return myClone
        End Function

    End Class
End Namespace
