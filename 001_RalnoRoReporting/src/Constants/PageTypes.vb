' Named page presets: A4 in both orientations, a 62 mm continuous roll, and shipping labels in
' both orientations. Each preset is a Models.PageType built once by an object initializer. It
' pairs a PaperKind with a margin, paper dimensions and a width reduction. The continuous presets
' also set IsContinuousPaper and explicit print dimensions, which the A4 presets leave at their
' defaults.
Imports System.Drawing.Printing

Namespace Constants
''' <summary>
''' Each ReadOnly auto-property is initialized once, so every caller gets the same PageType
''' instance; changing its settable properties changes the preset for every later user.
''' </summary>
Public Class PageTypes
#Region "Pages"
    ''' <summary>A4 (portrait). Overall dimensions: 827 x 1169, 8.27" X 11.69", 210 mm X 297mm </summary>
    Public Shared ReadOnly Property A4_Portrait As Models.PageType = New Models.PageType With {
                .IsLandscape = False,
                .Margin = 40,
                .PaperKind = PaperKind.A4,
                .PaperWidth = 827,
                .PaperHeight = 1169,
                .WidthReduction = 37
            }

    ''' <summary>
    ''' Landscape keeps the portrait A4 width and height, differing only in IsLandscape and a
    ''' WidthReduction of 49 rather than 37.
    ''' </summary>
    Public Shared ReadOnly Property A4_Landscape As Models.PageType = New Models.PageType With {
                .IsLandscape = True,
                .Margin = 40,
                .PaperKind = PaperKind.A4,
                .PaperWidth = 827,
                .PaperHeight = 1169,
                .WidthReduction = 49
            }

    ''' <summary>Continous Paper, 62mm wide.</summary>
    Public Shared ReadOnly Property Continuous_62mm As Models.PageType = New Models.PageType With {
                .IsLandscape = False,
                .IsContinuousPaper = True,
                .Margin = 10,
                .PaperKind = PaperKind.Custom,
                .PaperWidth = 234,
                .PaperHeight = 100,
                .PrintWidth = 175,
                .PrintHeight = 300,
                .WidthReduction = 10
            }

    ''' <summary>
    ''' PaperKind.Custom means the size comes from PaperWidth and PaperHeight rather than a standard
    ''' sheet.
    ''' </summary>
    Public Shared ReadOnly Property ShippingLabel_Portrait As Models.PageType = New Models.PageType With {
                .IsLandscape = False,
                .IsContinuousPaper = True,
                .Margin = 10,
                .PaperKind = PaperKind.Custom,
                .PaperWidth = 404,
                .PaperHeight = 100,
                .PrintWidth = 300,
                .PrintHeight = 400,
                .WidthReduction = 0
            }

    ''' <summary>
    ''' Same 300 by 400 print size as the portrait label, but with a margin of 30 and different
    ''' paper dimensions.
    ''' </summary>
    Public Shared ReadOnly Property ShippingLabel_Landscape As Models.PageType = New Models.PageType With {
                .IsLandscape = True,
                .IsContinuousPaper = True,
                .Margin = 30,
                .PaperKind = PaperKind.Custom,
                .PaperWidth = 364,
                .PaperHeight = 568,
                .PrintWidth = 300,
                .PrintHeight = 400,
                .WidthReduction = 0
            }
#End Region
End Class
End Namespace
