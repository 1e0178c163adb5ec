Namespace Constants

    ''' <summary>What the user did that makes a screen refresh its control permissions.</summary>
    Public Enum UserInteractionType
        None
        Load
        Refresh
        ValueChanged
        ControlLeave
        Edit
        Grid
        Cancel
    End Enum

End Namespace
