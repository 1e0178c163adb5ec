Namespace Base

    ''' <summary>The running application's main form, registered by its constructor.</summary>
    Public Module App
        Public Property MainForm As MainForm
    End Module

End Namespace
