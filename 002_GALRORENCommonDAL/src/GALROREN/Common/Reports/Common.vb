' Shared helpers for report builders: fixed font sizes, a column width and a logo scale, plus
' factories for page headers and footers and a loader for report images. GenericHeader fills a
' HeaderProperties from its arguments, always attaching ReportImage as the logo with a fixed 0.2
' scale. GenericFooter stamps the run time from SysDateTime. GetImage looks up a file reference,
' requires a single row, then downloads the stored file from blob storage into a memory stream.
Imports GALROREN.Common.DAL
Imports System.IO
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering

Namespace Global.GALROREN.Common.Reports
  Module Common

    Public Const TITLE_FONT_SIZE As Double = 13
    Public Const SUBTITLE_FONT_SIZE As Double = 10

    Public Const LOGO_SCALE_FACTOR As Decimal = 0.2D
    
    Public Const LEFT_FONT_SIZE As Double = 9
    Public Const LEFT_COLUMN_WIDTH As Integer = 200

    Public Const RIGHT_FONT_SIZE As Double = 9

    ''' <summary>
    ''' Every size and width parameter is nullable with a default constant, so leaving it out gives
    ''' the default, while passing Nothing explicitly sets that property to Nothing.
    ''' </summary>
    Friend Function GenericHeader(titleText As String,
                                  Optional titleFontSize As Double? = TITLE_FONT_SIZE,
                                  Optional subTitleText As String = Nothing,
                                  Optional subTitleFontSize As Double? = SUBTITLE_FONT_SIZE,
                                  Optional leftText As String = Nothing,
                                  Optional leftFontSize As Double? = LEFT_FONT_SIZE,
                                  Optional leftColumnWidth As Integer? = LEFT_COLUMN_WIDTH,
                                  Optional rightText As String = Nothing,
                                  Optional rightFontSize As Double? = RIGHT_FONT_SIZE,
                                  Optional hideSeparatorLine As Boolean = False,
                                  Optional isFirstPageOnly As Boolean = False) As HeaderProperties
      Return New HeaderProperties With {
                                         .Logo = ReportImage,
                                         .TitleText = titleText,
                                         .TitleFontSize = titleFontSize,
                                         .SubTitleText = subTitleText,
                                         .SubTitleFontSize = subTitleFontSize,
                                         .LeftText = leftText,
                                         .LeftFontSize = leftFontSize,
                                         .LeftColumnWidth = leftColumnWidth,
                                         .RightText = rightText,
                                         .RightFontSize = rightFontSize,
                                         .HideSeparatorLine = hideSeparatorLine,
                                         .LogoScaleFactor = LOGO_SCALE_FACTOR,
                                         .IsFirstPageOnly = isFirstPageOnly
                                       }
    End Function

    Friend Function GenericFooter(Optional footerText As String = Nothing) As FooterProperties
      ' RunDateTime is read when the footer is built, not when the report is rendered.
      Return New FooterProperties With {.RunDateTime = SysDateTime.Value, .FooterText = footerText}
    End Function

    Friend Function GetImage(fileRefID As Integer?) As MemoryStream
      Dim fileRefCacheItem As CacheItem =
            DataLayer.FileRef.Get(fileRefID)
      If Not fileRefCacheItem.Success Then
        Throw New CacheItemException(fileRefCacheItem)
      End If
      ' The storage name is read from Rows(0), so any result other than a single row is rejected
      ' here.
      If Not fileRefCacheItem.IsSingleRow Then
        Throw New CacheItemException(fileRefCacheItem, isSingleRowDataError:=True)
      End If
      Dim blobStorageHelper As BlobStorageHelper =
            New BlobStorageHelper(DAL.Constants.Enums.RemoteServer.BlobStorage)
      Dim downloadMemoryStreamResult = blobStorageHelper.DownloadMemoryStream(fileRefCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.FileRef.Fields.FILESTORAGENAME))
      ' Only a critical error throws; any other status falls through, and Item2 is returned as it
      ' is.
      If downloadMemoryStreamResult.Item1.IsCriticalError Then
        Throw New Exception(String.Format("{0} downloading a report image", "An error occurred while"))
      End If
      Return downloadMemoryStreamResult.Item2
    End Function

  End Module
End Namespace
