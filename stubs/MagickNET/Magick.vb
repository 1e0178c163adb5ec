' Stand-in for the Magick.NET package (ImageMagick): the package's native library can't be loaded in the program's
' process under Mono (its own GLib clashes with the one libgdiplus has loaded). It holds what ImageHelper calls: read
' the first frame of an image file or stream, resize, extend to a size around the centre, and write it out, done with
' System.Drawing; a document (PDF) is not read and ends in ImageHelper's error message.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace ImageMagick

  Public Enum Gravity
    Center
  End Enum

  Public Enum MagickFormat
    Png
    Jpeg
  End Enum

  ''' <summary>The resolution a document is read at; images are read at their own, documents are not read.</summary>
  Public Class Density
    Public Sub New(x As Double)
    End Sub
  End Class

  Public Class MagickReadSettings
    Public Property Density As Density
    Public Property FrameIndex As Integer?
    Public Property FrameCount As Integer?
  End Class

  Public Class MagickImage
    Implements IDisposable

    Private _bitmap As Bitmap

    Friend Sub New(source As Image, frameIndex As Integer)
      If frameIndex > 0 Then source.SelectActiveFrame(FrameDimension.Page, frameIndex)
      _bitmap = New Bitmap(source)
    End Sub

    Public ReadOnly Property Width As UInteger
      Get
        Return CUInt(_bitmap.Width)
      End Get
    End Property

    Public ReadOnly Property Height As UInteger
      Get
        Return CUInt(_bitmap.Height)
      End Get
    End Property

    Public Property Format As MagickFormat = MagickFormat.Png

    ''' <summary>Scales the image to the width and height given.</summary>
    Public Sub Resize(width As UInteger, height As UInteger)
      Redraw(CInt(width), CInt(height), New Rectangle(0, 0, CInt(width), CInt(height)))
    End Sub

    ''' <summary>Makes the canvas the size given, the image kept unscaled at its centre on a white background.</summary>
    Public Sub Extent(width As UInteger, height As UInteger, gravity As Gravity)
      Redraw(CInt(width), CInt(height), New Rectangle((CInt(width) - _bitmap.Width) \ 2, (CInt(height) - _bitmap.Height) \ 2, _bitmap.Width, _bitmap.Height))
    End Sub

    Public Function ToByteArray() As Byte()
      Using output As New MemoryStream()
        _bitmap.Save(output, If(Format = MagickFormat.Jpeg, ImageFormat.Jpeg, ImageFormat.Png))
        Return output.ToArray()
      End Using
    End Function

    Private Sub Redraw(width As Integer, height As Integer, target As Rectangle)
      Dim canvas As New Bitmap(Math.Max(width, 1), Math.Max(height, 1))
      Using g = Graphics.FromImage(canvas)
        g.Clear(Color.White)
        g.DrawImage(_bitmap, target)
      End Using
      _bitmap.Dispose()
      _bitmap = canvas
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      _bitmap.Dispose()
    End Sub
  End Class

  Public Class MagickImageCollection
    Implements IDisposable

    Private ReadOnly _images As New List(Of MagickImage)

    Default Public ReadOnly Property Item(index As Integer) As MagickImage
      Get
        Return _images(index)
      End Get
    End Property

    Public Sub Read(fileName As String, settings As MagickReadSettings)
      Using source = Image.FromFile(fileName)
        _images.Add(New MagickImage(source, If(settings?.FrameIndex, 0)))
      End Using
    End Sub

    Public Sub Read(stream As Stream, settings As MagickReadSettings)
      Using source = Image.FromStream(stream)
        _images.Add(New MagickImage(source, If(settings?.FrameIndex, 0)))
      End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      _images.ForEach(Sub(i) i.Dispose())
    End Sub
  End Class

End Namespace
