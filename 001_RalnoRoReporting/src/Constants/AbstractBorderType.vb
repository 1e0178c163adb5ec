' Flag values choosing which border groups to draw; OuterAndHorizontal combines two.
Namespace Constants

    <Flags()> Public Enum AbstractBorderType
        None = 1
        Outer = 2
        HorizontalLines = 4
        VerticalLines = 8
        All = 16
        OuterAndHorizontal = Outer Or HorizontalLines
    End Enum

End Namespace
