Namespace ClientAsset_Summary.List
    ''' <summary>
    ''' Messages this screen shows the user. Written for ClientAsset_Summary.List (Configuration.Initialise);
    ''' the text is the one every other screen gives on denied access.
    ''' </summary>
    Module ScreenMessage
        Public Const NO_SCREEN_ACCESS As String = "You do not have permission to access to this screen"
    End Module
End Namespace
