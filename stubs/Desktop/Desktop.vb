' Stand-in for the Windows desktop programs that the program starts (not to be had here):
' - explorer.exe "<file or folder>" (MainFormHelpers.ViewFile/ViewFolder): records what it was
'   asked to open, one line per request, in $GALROREN_OPENED_LOG (default <temp>/galroren-opened.log);
' - the packaged capture apps shell:appsFolder\<package>!App (CameraHelper.CameraCapture): a camera
'   is a device, so it leaves a blank placeholder capture, or the file named by $GALROREN_CAPTURE_FILE,
'   as %LOCALAPPDATA%\Packages\<package>\AC\Temp\CS_Capture.jpg (.mp4 for the video recorder) and exits.
' Its first argument is the name it was started under (the launchers in bin/.../path/, Desktop.vbproj).
Imports System.Drawing
Imports System.IO

Module Desktop

    Function Main(args As String()) As Integer
        Dim name = args(0)
        If name.EndsWith("!App", StringComparison.OrdinalIgnoreCase) Then
            Capture(name.Substring(0, name.Length - "!App".Length))
        Else
            Dim log = If(Environment.GetEnvironmentVariable("GALROREN_OPENED_LOG"), Path.Combine(Path.GetTempPath(), "galroren-opened.log"))
            File.AppendAllText(log, String.Join(" ", args.Skip(1)).Trim(""""c) & vbLf)
        End If
        Return 0
    End Function

    Private Sub Capture(package As String)
        Dim isVideo = package.Contains("VideoRecorder")
        Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Packages", package, "AC", "Temp")
        Directory.CreateDirectory(folder)
        Dim target = Path.Combine(folder, "CS_Capture" & If(isVideo, ".mp4", ".jpg"))
        Dim chosen = Environment.GetEnvironmentVariable("GALROREN_CAPTURE_FILE")
        If Not String.IsNullOrEmpty(chosen) Then
            File.Copy(chosen, target, True)
        ElseIf isVideo Then
            ' An MP4 file type box and nothing else: a video of no frames.
            File.WriteAllBytes(target, {0, 0, 0, 16, AscW("f"c), AscW("t"c), AscW("y"c), AscW("p"c), AscW("i"c), AscW("s"c), AscW("o"c), AscW("m"c), 0, 0, 2, 0})
        Else
            Using blank As New Bitmap(640, 480), g = Graphics.FromImage(blank)
                g.Clear(Color.White)
                blank.Save(target, Imaging.ImageFormat.Jpeg)
            End Using
        End If
    End Sub

End Module
