' Turns an image file or stream into JPEG bytes, optionally scaled to a given width, height or
' both, using ImageMagick. CreateImage checks its inputs, reads only the first frame, resizes it
' and encodes it as JPEG. On any failure it returns Nothing and leaves a reason in ErrorMessage,
' which each call first clears, so the property describes only the latest call.
Imports GALROREN.Common.DAL
Imports ImageMagick

Namespace Global.GALROREN.Common.Helpers

    Public Class ImageHelper
#Region "Constructors"

        Public Sub New()

            ' do nothing
        End Sub


#End Region

#Region "Methods"
        ''' <summary>
        ''' Written through its backing field _ErrorMessage; Nothing after a successful call.
        ''' </summary>
        Public ReadOnly Property ErrorMessage As String

        Public Function CreateImage(Optional sourceFilePath As String = Nothing,
                                    Optional inputFileStream As IO.Stream = Nothing,
                                    Optional inputFileStreamName As String = Nothing,
                                    Optional height? As Integer = Nothing,
                                    Optional width? As Integer = Nothing) As Byte()

            ' NOTE: inputFileStreamName is only required if you are using inputFileStream 

            Dim result() As Byte = Nothing
            _ErrorMessage = Nothing

            If String.IsNullOrEmpty(sourceFilePath) AndAlso
                inputFileStream Is Nothing Then
                _ErrorMessage = "Image has not been provided"
                Return result
            End If

            ' Only Nothing is rejected here, so an empty stream name passes this check.
            If inputFileStream IsNot Nothing AndAlso inputFileStreamName Is Nothing Then
                _ErrorMessage = "Image Name has not been provided"
                Return result
            End If

            Try


                ' https://www.codeproject.com/Tips/1178855/Using-ImageMagick-in-NET
                Using images As New MagickImageCollection
                    ' A source path takes precedence, so a stream passed alongside a path is
                    ' ignored.
                    If Not String.IsNullOrEmpty(sourceFilePath) Then
                        ' FrameIndex 0 with FrameCount 1 reads just the first frame or page, and
                        ' the 72 density sets the resolution used when rasterising vector input.
                        images.Read(sourceFilePath, New MagickReadSettings With {
                                .Density = New Density(72),
                                .FrameIndex = 0,
                                .FrameCount = 1
                            })

                    Else
                        images.Read(inputFileStream, New MagickReadSettings With {
                                .Density = New Density(72),
                                .FrameIndex = 0,
                                .FrameCount = 1
                            })
                    End If

                    ' Scales by the larger ratio so the image fits inside the box, then Extent
                    ' pads it to exactly width by height, centred. For example, 800x600 into
                    ' 200x200 gives ratios 4 and 3, a resize to 200x150, then padding to 200x200.
                    If height.HasValue AndAlso width.HasValue Then
                        Dim widthRatio = Decimal.Divide(Convert.ToDecimal(images.Item(0).Width),
                                                    Convert.ToDecimal(width))
                        Dim heightRatio = Decimal.Divide(Convert.ToDecimal(images.Item(0).Height),
                                                     Convert.ToDecimal(height))

                        If widthRatio > heightRatio Then
                            images.Item(0).Resize(CUInt(width), CUInt(Decimal.Divide(images.Item(0).Height, widthRatio)))

                        Else
                            images.Item(0).Resize(CUInt(Decimal.Divide(images.Item(0).Width, heightRatio)), CUInt(height))

                        End If

                        images.Item(0).Extent(width, height, Gravity.Center)

                    ElseIf width.HasValue Then
                        ' Height follows the same ratio, so 800x600 with width 400 gives ratio 2
                        ' and height 300; a zero width throws DivideByZeroException, which the
                        ' Catch turns into ErrorMessage.
                        Dim widthRatio = Decimal.Divide(Convert.ToDecimal(images.Item(0).Width),
                                                    Convert.ToDecimal(width))

                        images.Item(0).Resize(CUInt(width), CUInt(Decimal.Divide(images.Item(0).Height, widthRatio)))

                    ElseIf height.HasValue Then
                        Dim heightRatio = Decimal.Divide(Convert.ToDecimal(images.Item(0).Height),
                                                     Convert.ToDecimal(height))

                        images.Item(0).Resize(CUInt(Decimal.Divide(images.Item(0).Width, heightRatio)), CUInt(height))

                    End If

                    ' The output is JPEG whatever the input format was.
                    images.Item(0).Format = MagickFormat.Jpeg
                    result = images.Item(0).ToByteArray()


                End Using

                Return result

            Catch ex As Exception
                ' ImageMagick relies on GhostScript to read PostScript and PDF, so this failure
                ' prefix is reported as a missing installation.
                If ex.Message.StartsWith("FailedToExecuteCommand") Then
                    _ErrorMessage = "GhostScript is not installed"

                Else
                    _ErrorMessage = ex.Message

                End If

                Return Nothing

            End Try


        End Function

#End Region

    End Class

End Namespace
