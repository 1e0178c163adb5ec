' Stand-in for Telerik Reporting (not to be had here): the Telerik.Reporting.Drawing types that
' RalnoRo.Reporting uses (units, sizes, styles, conditional formatting, colour palettes).
' Written from the callers; only the members they use.
Imports System.Drawing

Namespace Telerik.Reporting.Drawing

    ''' <summary>
    ''' Each Unit holds a value and a UnitType, and the + and - operators convert both operands to
    ''' points and rebuild the result in the left operand's unit: for example, 96 pixels is 72
    ''' points. Two Units count as equal when they differ by less than 0.0001 points. Style stores
    ''' each value in a dictionary under a key and returns a fixed default for any key that was
    ''' never set. FontStyleValues and SideValues write into their owning Style's dictionary under
    ''' dotted keys such as "Font.Bold" or "BorderColor.Left", so Apply and Clone copy those values
    ''' too. A side that was not set falls back to Default, and then to the fallback given at
    ''' construction.
    ''' </summary>
    Public Enum UnitType
        Pixel
        Point
        Pica
        Inch
        Mm
        Cm
    End Enum

    ''' <summary>A length with its unit; Pixel is 1/96 inch.</summary>
    Public Structure Unit
        Public ReadOnly Property Value As Double
        Public ReadOnly Property Type As UnitType

        Public Sub New(value As Double)
            Me.New(value, UnitType.Pixel)
        End Sub

        Public Sub New(value As Double, type As UnitType)
            _Value = value
            _Type = type
        End Sub

        Public Shared Function Pixel(value As Double) As Unit
            Return New Unit(value, UnitType.Pixel)
        End Function

        Public Shared Function Point(value As Double) As Unit
            Return New Unit(value, UnitType.Point)
        End Function

        ''' <summary>The length in PDF points (1/72 inch).</summary>
        Public ReadOnly Property Points As Double
            Get
                Select Case Type
                    Case UnitType.Point : Return Value
                    Case UnitType.Pica : Return Value * 12
                    Case UnitType.Inch : Return Value * 72
                    Case UnitType.Mm : Return Value * 72 / 25.4
                    Case UnitType.Cm : Return Value * 72 / 2.54
                    Case Else : Return Value * 0.75
                End Select
            End Get
        End Property

        Private Function Convert(points As Double) As Unit
            Dim one = New Unit(1, Type).Points
            Return New Unit(points / one, Type)
        End Function

        Public Shared Operator +(a As Unit, b As Unit) As Unit
            Return a.Convert(a.Points + b.Points)
        End Operator

        Public Shared Operator -(a As Unit, b As Unit) As Unit
            Return a.Convert(a.Points - b.Points)
        End Operator

        Public Shared Operator =(a As Unit, b As Unit) As Boolean
            Return Math.Abs(a.Points - b.Points) < 0.0001
        End Operator

        Public Shared Operator <>(a As Unit, b As Unit) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function ToString() As String
            Return Value.ToString(Globalization.CultureInfo.InvariantCulture) & Type.ToString().ToLowerInvariant()
        End Function
    End Structure

    Public Class PointU
        Public ReadOnly Property X As Unit
        Public ReadOnly Property Y As Unit
        Public Sub New(x As Unit, y As Unit)
            _X = x
            _Y = y
        End Sub
    End Class

    Public Class SizeU
        Public ReadOnly Property Width As Unit
        Public ReadOnly Property Height As Unit
        Public Sub New(width As Unit, height As Unit)
            _Width = width
            _Height = height
        End Sub
    End Class

    Public Enum BorderType
        None
        Solid
        Dashed
        Dotted
    End Enum

    Public Enum HorizontalAlign
        Left
        Center
        Right
    End Enum

    Public Enum VerticalAlign
        Top
        Middle
        Bottom
    End Enum

    Public Enum ImageSizeMode
        Stretch
        ScaleProportional
    End Enum

    Public Enum LineStyle
        Solid
        Dashed
    End Enum

    ''' <summary>
    ''' Style values are kept by name, so a style only holds what was set on it; a formatting rule
    ''' applies just the values its style set.
    ''' </summary>
    Public Class Style
        Friend ReadOnly Values As New Dictionary(Of String, Object)

        Friend Function [Get](Of T)(key As String, defaultValue As T) As T
            Dim v As Object = Nothing
            If Values.TryGetValue(key, v) Then Return CType(v, T)
            Return defaultValue
        End Function

        Friend Sub [Set](key As String, value As Object)
            Values(key) = value
        End Sub

        ''' <summary>Copies every value set on other over this style.</summary>
        Friend Sub Apply(other As Style)
            For Each kv In other.Values
                Values(kv.Key) = kv.Value
            Next
        End Sub

        Friend Function Clone() As Style
            Dim s As New Style
            s.Apply(Me)
            Return s
        End Function

        Public Property BackgroundColor As Color
            Get
                Return [Get]("BackgroundColor", Color.Empty)
            End Get
            Set(value As Color)
                [Set]("BackgroundColor", value)
            End Set
        End Property

        Public Property Color As Color
            Get
                Return [Get]("Color", System.Drawing.Color.Black)
            End Get
            Set(value As Color)
                [Set]("Color", value)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return [Get]("Visible", True)
            End Get
            Set(value As Boolean)
                [Set]("Visible", value)
            End Set
        End Property

        Public Property TextAlign As HorizontalAlign
            Get
                Return [Get]("TextAlign", HorizontalAlign.Left)
            End Get
            Set(value As HorizontalAlign)
                [Set]("TextAlign", value)
            End Set
        End Property

        Public Property VerticalAlign As VerticalAlign
            Get
                Return [Get]("VerticalAlign", Drawing.VerticalAlign.Top)
            End Get
            Set(value As VerticalAlign)
                [Set]("VerticalAlign", value)
            End Set
        End Property

        Public Property LineWidth As Unit
            Get
                Return [Get]("LineWidth", Unit.Point(1))
            End Get
            Set(value As Unit)
                [Set]("LineWidth", value)
            End Set
        End Property

        Public Property LineColor As Color
            Get
                Return [Get]("LineColor", System.Drawing.Color.Black)
            End Get
            Set(value As Color)
                [Set]("LineColor", value)
            End Set
        End Property

        Public Property LineStyle As LineStyle
            Get
                Return [Get]("LineStyle", Drawing.LineStyle.Solid)
            End Get
            Set(value As LineStyle)
                [Set]("LineStyle", value)
            End Set
        End Property

        Public ReadOnly Property Font As New FontStyleValues(Me)
        Public ReadOnly Property BorderStyle As New SideValues(Of BorderType)(Me, "BorderStyle", BorderType.None)
        Public ReadOnly Property BorderColor As New SideValues(Of Color)(Me, "BorderColor", System.Drawing.Color.Black)
        Public ReadOnly Property BorderWidth As New SideValues(Of Unit)(Me, "BorderWidth", Unit.Point(0.5))
        Public ReadOnly Property Padding As New SideValues(Of Unit)(Me, "Padding", Unit.Pixel(0))
    End Class

    ''' <summary>Font part of a Style.</summary>
    Public Class FontStyleValues
        Private ReadOnly _style As Style
        Friend Sub New(style As Style)
            _style = style
        End Sub

        Public Property Name As String
            Get
                Return _style.Get("Font.Name", "Arial")
            End Get
            Set(value As String)
                _style.Set("Font.Name", value)
            End Set
        End Property

        Public Property Size As Unit
            Get
                Return _style.Get("Font.Size", Unit.Point(8))
            End Get
            Set(value As Unit)
                _style.Set("Font.Size", value)
            End Set
        End Property

        Public Property Bold As Boolean
            Get
                Return _style.Get("Font.Bold", False)
            End Get
            Set(value As Boolean)
                _style.Set("Font.Bold", value)
            End Set
        End Property

        Public Property Italic As Boolean
            Get
                Return _style.Get("Font.Italic", False)
            End Get
            Set(value As Boolean)
                _style.Set("Font.Italic", value)
            End Set
        End Property

        Public Property Underline As Boolean
            Get
                Return _style.Get("Font.Underline", False)
            End Get
            Set(value As Boolean)
                _style.Set("Font.Underline", value)
            End Set
        End Property

        Public Property Style As System.Drawing.FontStyle
            Get
                Return If(Bold, FontStyle.Bold, FontStyle.Regular) Or If(Italic, FontStyle.Italic, FontStyle.Regular) Or If(Underline, FontStyle.Underline, FontStyle.Regular)
            End Get
            Set(value As System.Drawing.FontStyle)
                Bold = value.HasFlag(FontStyle.Bold)
                Italic = value.HasFlag(FontStyle.Italic)
                Underline = value.HasFlag(FontStyle.Underline)
            End Set
        End Property
    End Class

    ''' <summary>A value per side; a side that was not set takes Default.</summary>
    Public Class SideValues(Of T)
        Private ReadOnly _style As Style
        Private ReadOnly _key As String
        Private ReadOnly _fallback As T

        Friend Sub New(style As Style, key As String, fallback As T)
            _style = style
            _key = key
            _fallback = fallback
        End Sub

        Private Function Side(name As String) As T
            Return _style.Get(_key & "." & name, [Default])
        End Function

        Public Property [Default] As T
            Get
                Return _style.Get(_key & ".Default", _fallback)
            End Get
            Set(value As T)
                _style.Set(_key & ".Default", value)
            End Set
        End Property

        Public Property Left As T
            Get
                Return Side("Left")
            End Get
            Set(value As T)
                _style.Set(_key & ".Left", value)
            End Set
        End Property

        Public Property Right As T
            Get
                Return Side("Right")
            End Get
            Set(value As T)
                _style.Set(_key & ".Right", value)
            End Set
        End Property

        Public Property Top As T
            Get
                Return Side("Top")
            End Get
            Set(value As T)
                _style.Set(_key & ".Top", value)
            End Set
        End Property

        Public Property Bottom As T
            Get
                Return Side("Bottom")
            End Get
            Set(value As T)
                _style.Set(_key & ".Bottom", value)
            End Set
        End Property
    End Class

    ''' <summary>Filters that must all hold for the rule's Style to be applied.</summary>
    Public Class FormattingRule
        Public ReadOnly Property Filters As New List(Of Filter)
        Public ReadOnly Property Style As New Style
    End Class

    Public Class ConditionalFormatting
        Inherits List(Of FormattingRule)
    End Class

    Public Class ColorPalette
        Public ReadOnly Property Colors As New List(Of Color)
        Public Sub AddColors(ParamArray colors As Color())
            Me.Colors.AddRange(colors)
        End Sub
    End Class

End Namespace
