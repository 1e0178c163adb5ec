' Font choices, with GARAMOND as the only member.
Namespace Constants
    Public Enum FontType
        GARAMOND

    End Enum

End Namespace
