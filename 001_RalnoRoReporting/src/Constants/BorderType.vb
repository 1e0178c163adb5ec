' Flag values naming which sides of an item get a border.
Namespace Constants

    <Flags()> Public Enum BorderType
        None = 1
        Left = 2
        Right = 4
        Bottom = 8
        Top = 16
        All = 32
    End Enum

End Namespace
