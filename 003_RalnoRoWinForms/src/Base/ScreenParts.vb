Namespace Base

    ''' <summary>
    ''' Base of a screen's CustomMethods class (the screen-specific steps its BusinessLogic calls);
    ''' the derived class keeps its own Configuration.
    ''' </summary>
    Public MustInherit Class CustomMethods
        Protected Sub New()
        End Sub

        ''' <summary>Called by the screen's Configuration as it initialises; a screen with nothing to set up keeps this.</summary>
        Public Overridable Sub Initialise()
        End Sub
    End Class

    ''' <summary>Base of a screen's BusinessLogic class; the derived class keeps its own Configuration.</summary>
    Public MustInherit Class BusinessLogic
        Protected Sub New()
        End Sub
    End Class

End Namespace
