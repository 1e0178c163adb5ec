' Stand-in for the NetBarcode package, which NuGet does not serve here. It draws the Code 128
' barcodes the label reports print (Barcode(text, type, showLabel[, width, height]).GetImage),
' encoded and rendered by ZXing.Net.
Imports System.Drawing

Namespace NetBarcode

  Public Enum Type
    Code128
    Code128B
  End Enum

  Public Class Barcode

    Private ReadOnly _text As String
    Private ReadOnly _showLabel As Boolean
    Private ReadOnly _width As Integer
    Private ReadOnly _height As Integer

    ''' <summary>
    ''' A barcode of the text; Code128 and Code128B both encode with Code 128 (ZXing picks the code
    ''' set). With showLabel the text is printed under the bars.
    ''' </summary>
    Public Sub New(text As String, type As Type, showLabel As Boolean, Optional width As Integer = 300, Optional height As Integer = 150)
      _text = text
      _showLabel = showLabel
      _width = width
      _height = height
    End Sub

    Public Function GetImage() As Image
      Dim writer As New ZXing.BarcodeWriter With {
        .Format = ZXing.BarcodeFormat.CODE_128,
        .Options = New ZXing.Common.EncodingOptions With {.Width = _width, .Height = _height, .Margin = 10, .PureBarcode = Not _showLabel}
      }
      Return writer.Write(_text)
    End Function

  End Class

End Namespace
