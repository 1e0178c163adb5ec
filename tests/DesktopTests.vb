' The desktop's programs through the program's own helpers: the capture app and the opener are the
' stand-ins of stubs/Desktop on the PATH (as start.sh sets it); the label printer is CUPS with its PDF
' printer (stubs/Desktop/printer.sh, run by .ci/run), which writes each job as a PDF in ~/PDF.
Imports System.IO
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Main
Imports Microsoft.Data.SqlClient
Imports Xunit

<Collection("database")>
Public Class DesktopTests
  Implements IClassFixture(Of HostsFixture)

  Private ReadOnly _db As DatabaseFixture
  Private ReadOnly _hosts As HostsFixture

  Public Sub New(db As DatabaseFixture, hosts As HostsFixture)
    _db = db
    _hosts = hosts
    Dim desktop = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/Desktop/bin/Debug/net48/path"))
    Assert.True(File.Exists(Path.Combine(desktop, "explorer.exe")), "build stubs/Desktop")
    If Not Environment.GetEnvironmentVariable("PATH").StartsWith(desktop) Then
      Environment.SetEnvironmentVariable("PATH", desktop & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    End If
  End Sub

  Private Function Scalar(sql As String, ParamArray values() As Object) As Object
    Using conn As New SqlConnection($"Data Source=127.0.0.1,{_db.Port};Initial Catalog={DatabaseFixture.Database};User ID={DatabaseFixture.UserName};Password={DatabaseFixture.Password};Encrypt=False"),
          cmd As New SqlCommand(sql, conn)
      conn.Open()
      For i = 0 To values.Length - 1
        cmd.Parameters.AddWithValue("@p" & i, values(i))
      Next
      Return cmd.ExecuteScalar()
    End Using
  End Function

  ''' <summary>
  ''' A check-in photo: CameraHelper starts the capture app and picks up its file, FileUploadHelper stores it
  ''' as a file reference (blob storage: azurite), and ViewItem downloads it and hands it to the opener.
  ''' </summary>
  <Fact>
  Public Sub Captured_photo_becomes_a_file_reference_that_opens()
    Scalar("UPDATE dbo.RemoteServer SET ServerName = @p0, UserName = @p1, LoginPassword = @p2 WHERE RemoteServerID = 5", _hosts.BlobUrl, HostsFixture.BlobAccount, HostsFixture.BlobKey)
    _db.NewDataLayer()
    Dim opened = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".log")
    Environment.SetEnvironmentVariable("GALROREN_OPENED_LOG", opened)

    Dim capture = CameraHelper.CameraCapture(CameraHelper.CaptureType.Photo)

    Assert.True(CBool(capture.Success), capture.ErrorMessage)
    Assert.False(capture.IsCancelled)
    Assert.Equal(".jpg", capture.FileExtension)
    Using photo = Drawing.Image.FromFile(capture.FilePath)
      Assert.True(photo.Width > 0)
    End Using
    Dim upload = FileUploadHelper.UploadFile(capture.FilePath, FileSubType.CheckInPhoto, Nothing, "Manual Asset Check In Photo")
    Assert.False(upload.IsCriticalError, upload.CriticalErrorMessage)
    Assert.Equal(".jpg", Scalar("SELECT FileExtension FROM dbo.FileRef WHERE FileRefID = @p0", upload.FileRefID.Value))

    MainFormHelpers.ViewItem(upload.FileRefID)

    For i = 1 To 100
      If File.Exists(opened) Then Exit For
      Threading.Thread.Sleep(100)
    Next
    Dim target = File.ReadAllText(opened).Trim()
    Assert.EndsWith("Manual Asset Check In Photo.jpg", target)
    Assert.Equal(File.ReadAllBytes(capture.FilePath), File.ReadAllBytes(target))
  End Sub

  ''' <summary>A stock cage label printed through PrintHelper comes out of the printer with the cage's name and client.</summary>
  <Fact>
  Public Sub Printed_stock_cage_label_holds_the_cage_name_and_client()
    _db.NewDataLayer()
    Dim client = "Label Client " & New Random().Next(100000, 999999).ToString()
    Dim clientID = CInt(Scalar("INSERT INTO dbo.Client (ClientName, IsActive) VALUES (@p0, true) RETURNING ClientID", client))
    Dim cageID = CInt(Scalar("INSERT INTO dbo.StockLocation (StockLocationTypeID, ConsignmentClientID, IsActive) VALUES (3, @p0, true) RETURNING StockLocationID", clientID))
    Dim outFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
    Dim before = If(Directory.Exists(outFolder), Directory.GetFiles(outFolder).ToList(), New List(Of String))

    RalnoRo.WinForms.PrintHelper.PrintReport(New GALROREN.Common.Reports.StockLocationLabel_StockCage.Custom.Report(cageID), New Drawing.Printing.PrinterSettings())

    Dim printed As String = Nothing
    For i = 1 To 300
      printed = If(Directory.Exists(outFolder), Directory.GetFiles(outFolder).Except(before).FirstOrDefault(), Nothing)
      If printed IsNot Nothing Then Exit For
      Threading.Thread.Sleep(100)
    Next
    Assert.True(printed IsNot Nothing, "the printer wrote no file in " & outFolder)
    Threading.Thread.Sleep(500)
    Dim gs = Process.Start(New ProcessStartInfo("gs", $"-q -dNOPAUSE -dBATCH -sDEVICE=txtwrite -sOutputFile=- ""{printed}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
    Dim text = gs.StandardOutput.ReadToEnd()
    gs.WaitForExit()
    Assert.Contains("C" & cageID, text)
    Assert.Contains(client, text)
    ' The barcode is an image on the page.
    Assert.Contains("/Image", File.ReadAllText(printed))
  End Sub

End Class
