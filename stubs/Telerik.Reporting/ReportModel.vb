' Stand-in for Telerik Reporting (not to be had here): the report object model RalnoRo.Reporting
' builds (report, sections, groups, text boxes, pictures, panels, sub-reports, graphs).
' Written from the callers; only the members they use. Processing.ReportProcessor renders it.
Imports System.Drawing
Imports Telerik.Reporting.Drawing

Namespace Telerik.Reporting

    <Flags> Public Enum PageBreak
        None = 0
        Before = 1
        After = 2
    End Enum

    <Flags> Public Enum AnchoringStyles
        None = 0
        Top = 1
        Bottom = 2
        Left = 4
        Right = 8
    End Enum

    ''' <summary>
    ''' Only six comparison operators exist here, while Telerik's FilterOperator also has Like, In,
    ''' TopN and others, so a filter using them cannot be built against this stub.
    ''' </summary>
    Public Enum FilterOperator
        Equal
        NotEqual
        GreaterThan
        GreaterOrEqual
        LessThan
        LessOrEqual
    End Enum

    Public Enum SortDirection
        Asc
        Desc
    End Enum

    ''' <summary>Binds an expression's value to a property path (Visible is the one honoured).</summary>
    Public Class Binding
        Public Property Path As String
        Public Property Expression As String
    End Class

    Public Class Filter
        Public ReadOnly Property Expression As String
        Public ReadOnly Property [Operator] As FilterOperator
        Public ReadOnly Property Value As String
        Public Sub New(expression As String, [operator] As FilterOperator, value As String)
            _Expression = expression
            _Operator = [operator]
            _Value = value
        End Sub
    End Class

    Public Class Grouping
        Public ReadOnly Property Expression As String
        Public Sub New(expression As String)
            _Expression = expression
        End Sub
    End Class

    Public Class Sorting
        Public ReadOnly Property Expression As String
        Public ReadOnly Property Direction As SortDirection
        Public Sub New(expression As String, direction As SortDirection)
            _Expression = expression
            _Direction = direction
        End Sub
    End Class

    ''' <summary>Base of every report item and section.</summary>
    Public MustInherit Class ReportItemBase
        Public Property Name As String
        Public ReadOnly Property Style As New Style
        Public ReadOnly Property Items As New ItemCollection
        Public ReadOnly Property Bindings As New List(Of Binding)
        Public ReadOnly Property ConditionalFormatting As New ConditionalFormatting
        Public Property Location As New PointU(Unit.Pixel(0), Unit.Pixel(0))
        Public Property Size As New SizeU(Unit.Pixel(0), Unit.Pixel(0))
        Public Property Anchoring As AnchoringStyles
        Public Property KeepTogether As Boolean
        Public Property DocumentMapText As String

        Public Property Width As Unit
            Get
                Return Size.Width
            End Get
            Set(value As Unit)
                Size = New SizeU(value, Size.Height)
            End Set
        End Property

        Public Property Height As Unit
            Get
                Return Size.Height
            End Get
            Set(value As Unit)
                Size = New SizeU(Size.Width, value)
            End Set
        End Property

        Public Class ItemCollection
            Inherits List(Of ReportItemBase)

            ''' <summary>Items with this name, searching nested items too when recursive.</summary>
            Public Function Find(name As String, recursive As Boolean) As ReportItemBase()
                Dim found As New List(Of ReportItemBase)
                For Each it In Me
                    If it.Name = name Then found.Add(it)
                    If recursive Then found.AddRange(it.Items.Find(name, True))
                    If recursive AndAlso TypeOf it Is Report Then
                        For Each g In CType(it, Report).Groups
                            If g.GroupHeader IsNot Nothing Then found.AddRange(g.GroupHeader.Items.Find(name, True))
                            If g.GroupFooter IsNot Nothing Then found.AddRange(g.GroupFooter.Items.Find(name, True))
                        Next
                    End If
                Next
                Return found.ToArray
            End Function
        End Class
    End Class

    Public Class TextBox
        Inherits ReportItemBase
        Public Property Value As String
        Public Property Format As String
        Public Property CanGrow As Boolean = True
        Public Property Angle As Double
    End Class

    Public Class HtmlTextBox
        Inherits ReportItemBase
        Public Property Value As String
        Public Property CanGrow As Boolean = True
    End Class

    Public Class PictureBox
        Inherits ReportItemBase
        ''' <summary>An Image, or an expression naming a field that holds image bytes.</summary>
        Public Property Value As Object
        Public Property MimeType As String
        Public Property Sizing As ImageSizeMode
    End Class

    Public Class Panel
        Inherits ReportItemBase
    End Class

    Public Class SubReport
        Inherits ReportItemBase
        Public Property ReportSource As ReportSource
    End Class

    Public MustInherit Class ReportSectionBase
        Inherits ReportItemBase
        Public Property PageBreak As PageBreak
    End Class

    Public Class DetailSection
        Inherits ReportSectionBase
    End Class

    Public Class PageHeaderSection
        Inherits ReportSectionBase
    End Class

    Public Class PageFooterSection
        Inherits ReportSectionBase
    End Class

    Public MustInherit Class GroupSection
        Inherits ReportSectionBase
        Public Property PrintOnEveryPage As Boolean
    End Class

    Public Class GroupHeaderSection
        Inherits GroupSection
    End Class

    Public Class GroupFooterSection
        Inherits GroupSection
    End Class

    Public MustInherit Class GroupBase
        Public Property Name As String
        Public ReadOnly Property Groupings As New List(Of Grouping)
        Public ReadOnly Property Sortings As New List(Of Sorting)
    End Class

    ''' <summary>Rows sharing the Groupings' values; an empty Groupings list holds all rows.</summary>
    Public Class Group
        Inherits GroupBase
        Public Property GroupHeader As GroupHeaderSection
        Public Property GroupFooter As GroupFooterSection
    End Class

    Public Class MarginsU
        Public Property Left As Unit = Unit.Pixel(96)
        Public Property Right As Unit = Unit.Pixel(96)
        Public Property Top As Unit = Unit.Pixel(96)
        Public Property Bottom As Unit = Unit.Pixel(96)
    End Class

    Public Class PageSettings
        Public Property PaperKind As Printing.PaperKind = Printing.PaperKind.A4
        Public Property Landscape As Boolean
        Public Property ContinuousPaper As Boolean
        Public ReadOnly Property Margins As New MarginsU
        Public Property PaperSize As SizeU
    End Class

    Public Interface IReportDocument
    End Interface

    ''' <summary>
    ''' A report: page header and footer, detail sections (Items), groups over DataSource rows.
    ''' </summary>
    Public Class Report
        Inherits ReportItemBase
        Implements IReportDocument, IDisposable

        Public Property DocumentName As String
        Public Property DataSource As Object
        Public ReadOnly Property PageSettings As New PageSettings
        Public ReadOnly Property Groups As New List(Of Group)
        Public ReadOnly Property Sortings As New List(Of Sorting)

        Public Sub Dispose() Implements IDisposable.Dispose
            Items.Clear()
            Groups.Clear()
        End Sub
    End Class

    Public MustInherit Class ReportSource
    End Class

    Public Class InstanceReportSource
        Inherits ReportSource
        Public Property ReportDocument As IReportDocument
    End Class

    Public Class ObjectDataSource
        Public Property DataSource As Object
    End Class

#Region "Graph"

    Public Enum AxisPositionMode
        OnTicks
        BetweenTicks
    End Enum

    ''' <summary>Same members and values as RalnoRo.Reporting.Constants.GraphItemPosition.</summary>
    Public Enum GraphItemPosition
        TopLeft
        BottomCenter
        RightCenter
    End Enum

    ''' <summary>None and Stacked match RalnoRo.Reporting.Constants.GraphSeriesArrangeMode.</summary>
    Public Enum GraphSeriesArrangeMode
        None
        Stacked
        Stacked100
    End Enum

    Public Enum GraphAxisTitlePlacement
        Near
        Far
    End Enum

    ''' <summary>
    ''' Auto is the only member here, while Telerik's BarDataPointLabelAlignment also places labels
    ''' inside or outside the bar ends.
    ''' </summary>
    Public Enum BarDataPointLabelAlignment
        Auto
    End Enum

    ''' <summary>
    ''' Right is the only member here, while Telerik's LineDataPointLabelAlignment also offers Top,
    ''' Bottom, Left and Center.
    ''' </summary>
    Public Enum LineDataPointLabelAlignment
        Right
    End Enum

    ''' <summary>A chart drawn plainly: bars, lines, areas or a pie of its data source's rows.</summary>
    Public Class Graph
        Inherits ReportItemBase
        Public Property DataSource As Object
        Public Property ColorPalette As ColorPalette
        Public ReadOnly Property CoordinateSystems As New List(Of GraphCoordinateSystem)
        Public ReadOnly Property Series As New List(Of GraphSeries2D)
        Public ReadOnly Property SeriesGroups As New List(Of GraphGroup)
        Public ReadOnly Property CategoryGroups As New List(Of GraphGroup)
        Public ReadOnly Property Legend As New GraphLegend
        Public ReadOnly Property Titles As New List(Of GraphTitle)
        Public ReadOnly Property PlotAreaStyle As New Style
    End Class

    Public Class GraphLegend
        Public Property Position As GraphItemPosition
    End Class

    Public Class GraphTitle
        Public Property Text As String
        Public Property IsInsidePlotArea As Boolean
        Public Property Position As GraphItemPosition
        Public ReadOnly Property Style As New Style
    End Class

    Public Class GraphGroup
        Inherits GroupBase
    End Class

    Public MustInherit Class GraphScale
    End Class

    Public Class CategoryScale
        Inherits GraphScale
        Public Property PositionMode As AxisPositionMode
        Public Property SpacingSlotCount As Double
    End Class

    Public Class NumericalScale
        Inherits GraphScale
        Public Property Minimum As Double?
        Public Property Maximum As Double?
        Public Property MajorStep As Double
        Public Property MinorStep As Double
        Public Property LabelStep As Double
    End Class

    Public Class DateTimeScale
        Inherits GraphScale
        Public Property Minimum As DateTime?
        Public Property Maximum As DateTime?
        Public Property BaseUnit As Integer
        Public Property MajorUnit As Integer
        Public Property MinorUnit As Integer
        Public Property LabelUnit As Integer
        Public Property MajorStep As Double
        Public Property MinorStep As Double
        Public Property LabelStep As Double
        Public Property PositionMode As AxisPositionMode
        Public Property SpacingSlotCount As Double
    End Class

    Public Class GraphAxis
        Public Property Name As String
        Public Property Scale As GraphScale
        Public ReadOnly Property Style As New Style
        Public ReadOnly Property MajorGridLineStyle As New Style
        Public ReadOnly Property MinorGridLineStyle As New Style
        Public ReadOnly Property TitleStyle As New Style
        Public Property Title As String
        Public Property TitlePlacement As GraphAxisTitlePlacement
        Public Property LabelFormat As String
        Public Property LabelAngle As Double
        ''' <summary>Kept as the caller's placement value (next to the axis or inside).</summary>
        Public Property LabelPlacement As Integer
    End Class

    Public MustInherit Class GraphCoordinateSystem
        Public Property Name As String
        Public ReadOnly Property Bindings As New List(Of Binding)
    End Class

    Public Class CartesianCoordinateSystem
        Inherits GraphCoordinateSystem
        Public Property XAxis As GraphAxis
        Public Property YAxis As GraphAxis
    End Class

    Public Class PolarCoordinateSystem
        Inherits GraphCoordinateSystem
        Public Property AngularAxis As GraphAxis
        Public Property RadialAxis As GraphAxis
    End Class

    Public Class GraphLegendItem
        Public Property Value As String
        Public ReadOnly Property Style As New Style
    End Class

    Public MustInherit Class GraphSeries2D
        Public Property ArrangeMode As GraphSeriesArrangeMode
        Public Property CategoryGroup As GraphGroup
        Public Property SeriesGroup As GraphGroup
        Public Property CoordinateSystem As GraphCoordinateSystem
        Public ReadOnly Property LegendItem As New GraphLegendItem
        ''' <summary>Expressions or field names of the point's category (X) and value (Y).</summary>
        Public Property X As String
        Public Property Y As String
        Public Property ColorPalette As ColorPalette
        Public ReadOnly Property DataPointStyle As New Style
        Public Property DataPointLabel As String
        Public ReadOnly Property DataPointLabelStyle As New Style
        Public ReadOnly Property DataPointLabelConditionalFormatting As New ConditionalFormatting
    End Class

    Public Class BarSeries
        Inherits GraphSeries2D
        Public Property DataPointLabelAlignment As BarDataPointLabelAlignment
        Public ReadOnly Property DataPointLabelConnectorStyle As New Style
    End Class

    Public Class LineSeries
        Inherits GraphSeries2D
        Public Property DataPointLabelAlignment As LineDataPointLabelAlignment
        Public ReadOnly Property LineStyle As New Style
    End Class

    Public Class AreaSeries
        Inherits GraphSeries2D
    End Class

#End Region

End Namespace
