' Describes paper size, orientation and margins, and derives the printable area from them;
' landscape swaps paper width and height before the margins are taken off.
Imports RalnoRo.Reporting.Constants
Imports System.Drawing.Printing

Namespace Models

    Public Class PageType

#Region "Public Properties"

        Public Property IsLandscape As Boolean
        Public Property IsContinuousPaper As Boolean
        Public Property PaperKind As PaperKind
        Public Property PaperHeight As Int32
        Public Property PaperWidth As Int32
        Public Property Margin As Int32
        Public Property WidthReduction As Int32

        Public Property PrintWidth As Int32?
        Public Property PrintHeight As Int32?

#End Region

#Region "Public ReadOnly Properties"

        Public ReadOnly Property Height As Int32
            Get
                Dim myNewHeight = If(IsLandscape, PaperWidth, PaperHeight)
                ' Margin is removed from both ends. For example, portrait with PaperHeight 1100
                ' and Margin 50 gives 1100 - 100 = 1000.
                Return myNewHeight - (2 * Margin)
            End Get
        End Property

        Public ReadOnly Property Width As Int32
            Get
                Dim myNewWidth = If(IsLandscape, PaperHeight, PaperWidth)
                ' Width also subtracts WidthReduction. For example, landscape with PaperHeight
                ' 1100, Margin 50 and WidthReduction 20 gives 1100 - 100 - 20 = 980.
                Return myNewWidth - (2 * Margin) - WidthReduction
            End Get
        End Property

#End Region


    End Class
End Namespace
