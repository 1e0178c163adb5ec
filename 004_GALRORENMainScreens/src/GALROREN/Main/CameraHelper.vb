' Launches an external packaged camera or video recorder app through the Windows shell, waits for
' it to close, then collects the file it left in that package's local Temp folder. CameraCapture
' picks the app, package and extension by capture type and hands them to RunApp. RunApp deletes
' any old capture file, starts the app, waits five seconds, then polls the process list once a
' second until no process name contains the app name. A file found afterwards is renamed with a
' timestamp. CameraCapture then turns RunApp's result into a success, a cancellation or an error.
Imports GALROREN.Main.Screens
Imports System.IO
Imports System.Threading
Namespace Global.GALROREN.Main
Public Class CameraHelper

    Public Shared Function CameraCapture(captureType As CaptureType) As CameraCaptureResult
        Dim photoAppName As String
        Dim photoPackageName As String
        Dim fileExtension As String

        ' Hardcoded references to the RalnoRo apps
        If captureType = CaptureType.Photo Then
            photoAppName = "LaunchCamera"
            photoPackageName = "RalnoRo.LaunchCamera_q1kbe5swv7s72"
            fileExtension = ".jpg"
        Else
            photoAppName = "LaunchVideoRecorder"
            photoPackageName = "RalnoRo.LaunchVideoRecorder_q1kbe5swv7s72"
            fileExtension = ".mp4"
        End If

        ' RunApp returns one of three results: an ErrorMessage if an exception occurred, an empty
        ' result if no file appeared, or a FilePath with its extension.
        Dim photo As CameraCaptureResult = RunApp(photoAppName, photoPackageName, fileExtension)
        If Not photo.Success Then
            Return photo
        ElseIf photo.FilePath Is Nothing Then
            ' A successful result with no path means the app closed without leaving a file. This
            ' result keeps ErrorMessage as Nothing, so Success is still true alongside
            ' IsCancelled.
            Return New CameraCaptureResult With {
                .IsCancelled = True
            }
        ElseIf Not File.Exists(photo.FilePath) Then
            ' A result that has a path only counts as successful if that file still exists when
            ' checked here.
            Return New CameraCaptureResult With {
                .ErrorMessage = $"{"An error occurred while"} taking the {captureType.ToString()}: The expected file path '{photo.FilePath}' does not exist"
            }
        End If

        Return photo
    End Function

    Private Shared Function RunApp(appName As String, packageName As String, fileExtension As String) As CameraCaptureResult
        Try

            ' find the temp dir to delete any previous image/video if it exists
            Dim tempDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                             "Packages", packageName, "AC", "Temp", $"{"CS_Capture"}{fileExtension}")

            ' Removing the previous capture first means the existence check after the app closes
            ' only sees a file written during this run.
            If File.Exists(tempDir) Then
                File.Delete(tempDir)
            End If

            ' open the camera or video recorder Windows app via URI
            Using prcCamera As New Process()
            Dim st As New ProcessStartInfo

            st.UseShellExecute = True
            ' The shell:appsFolder form with the package family name and "!App" lets shell
            ' execution start the packaged app by its entry point.
            st.FileName = "shell:appsFolder\" & packageName & "!App"

            prcCamera.StartInfo = st
            prcCamera.Start()
            End Using

            'allow the app some time to start
            System.Threading.Thread.Sleep(5000)
            ' The five-second wait gives the app time to appear in the process list, since the
            ' loop stops as soon as no matching name is found.
            Dim runningApp As Boolean = True
            Dim capturedFilePath As String
            While runningApp
                Dim processArray() As Process = Process.GetProcesses()
                Dim camIsRunning As Boolean = False

                For Each proc As Process In processArray
                    Dim procName As String
                    Try
                        procName = proc.ProcessName
                    Catch ex As InvalidOperationException
                        ' the process ended after it was listed
                        Continue For
                    End Try
                    ' This is a substring match, so any process whose name contains appName keeps
                    ' the loop waiting.
                    If procName.Contains(appName) Then
                        camIsRunning = True
                        Exit For
                    End If
                Next

                If camIsRunning Then
                    System.Threading.Thread.Sleep(1000)
                Else
                    ' image or video captured, app is closed
                    runningApp = False
                End If
            End While

            If File.Exists(tempDir) Then
                'rename file to a more specific name
                capturedFilePath = tempDir.Replace("CS_Capture", DateTime.Now.ToString("yyyy-MM-dd-HH-mm-ss"))
                ' Only the "CS_Capture" part of the path changes. For example, CS_Capture.jpg
                ' becomes the current local time in yyyy-MM-dd-HH-mm-ss form followed by .jpg, in
                ' the same folder.
                File.Move(tempDir, capturedFilePath)
                Application.DoEvents()

                Return New CameraCaptureResult With {
                    .FilePath = capturedFilePath,
                    .FileExtension = fileExtension
                }
            Else
                ' cancel button was hit and the file wasn't captured
                Return New CameraCaptureResult()

            End If

        Catch ex As Exception
            ' Failures in deleting, launching, polling or moving all end here as an error result
            ' that names the package.
            Return New CameraCaptureResult With {
               .ErrorMessage = ($"{"An error occurred while"} opening the package ") + packageName + ": " + ex.Message
            }
        End Try
    End Function

    Public Enum CaptureType
        Photo
        Video
    End Enum

    Public Structure CameraCaptureResult
        Public Property FilePath As String

        Public Property FileExtension As String
        Public Property ErrorMessage As String

        Public Property IsCancelled As Boolean

        ''' <summary>
        ''' Returns a boxed Boolean that is true whenever ErrorMessage is Nothing, which includes
        ''' both cancelled and empty results.
        ''' </summary>
        Public ReadOnly Property Success As Object
            Get
                Return ErrorMessage Is Nothing
            End Get
        End Property

    End Structure
End Class
End Namespace
