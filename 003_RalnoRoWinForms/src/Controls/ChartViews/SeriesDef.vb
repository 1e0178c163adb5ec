' Abstract base for chart series descriptions, holding a legend title, a DataTable of series data,
' a combine mode that starts at None and an optional traffic-light ID. Each property simply reads
' and writes its protected field, which subclasses can also use directly.
Namespace Controls.ChartViews

    Public MustInherit Class SeriesDef
        Protected _legendTitle As String
        Protected _dataSource As DataTable
        Protected _seriesCombineMode As ChartSeriesCombineMode = ChartSeriesCombineMode.None
        Protected _trafficLightID As Nullable(Of Integer)

        Public Property LegendTitle() As String
            Get
                Return _legendTitle
            End Get
            Set(ByVal value As String)
                _legendTitle = value
            End Set
        End Property

        Public Property DataSource() As DataTable
            Get
                Return _dataSource
            End Get
            Set(ByVal value As DataTable)
                _dataSource = value
            End Set
        End Property

        Public Property SeriesCombineMode() As ChartSeriesCombineMode
            Get
                Return _seriesCombineMode
            End Get
            Set(ByVal value As ChartSeriesCombineMode)
                _seriesCombineMode = value
            End Set
        End Property

        ''' <summary>
        ''' Nullable, so Nothing means no traffic-light ID is set.
        ''' </summary>
        Public Property TrafficLightID() As Nullable(Of Integer)
            Get
                Return _trafficLightID
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _trafficLightID = value
            End Set
        End Property
    End Class

End Namespace
