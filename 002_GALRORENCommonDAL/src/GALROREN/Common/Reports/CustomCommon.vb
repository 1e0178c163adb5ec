' Builds the page header settings shared by the reports. Each builder reads the configuration row
' from the data layer cache and stops with a CacheItemException unless the read succeeded and
' returned exactly one row. It then fills a HeaderProperties with a logo, the title and the
' address and contact text. The builders differ only in the logo image and its scale, which config
' field fills the left text, and whether the caller may set the subtitle and first-page-only flag.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Reports
    Module CustomCommon
        ''' <summary>
        ''' Called with only a title, this gives no subtitle and IsFirstPageOnly False.
        ''' </summary>
        Friend Function StandardHeader(ByVal titleText As String, Optional ByVal subTitleText As String = Nothing, Optional ByVal isFirstPageOnly As Boolean = False) As RalnoRo.Reporting.Models.HeaderProperties
            '*** Get the REPORTADDRESSTEXT and REPORTCONTACTTEXT for the left and right fields
            Dim config As DAL.Framework.CacheItem = Helpers.APSV.DataLayer.Config.Get
            ' The second exception argument tells the failure kind apart: False for a failed read,
            ' True for a wrong row count. Success is checked first, so the row count is only
            ' looked at on a successful read.
            If Not config.Success Then Throw New Structures.CacheItemException(config, False)
            ' Passing this check is what makes the Rows(0) reads below valid, since the row count
            ' must be exactly one.
            If Not config.IsSingleRow Then Throw New Structures.CacheItemException(config, True)

            Return New RalnoRo.Reporting.Models.HeaderProperties With {
                .Logo = Helpers.APSV.ReportImage,
                .LogoScaleFactor = 0.22D,
                .TitleText = titleText,
                .TitleFontSize = 14,
                .LeftText = config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.REPORTADDRESSTEXT),
                .LeftFontSize = 9,
                .LeftColumnWidth = 250,
                .RightText = config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.REPORTCONTACTTEXT),
                .RightFontSize = 9,
                .SubTitleText = subTitleText,
                .IsFirstPageOnly = isFirstPageOnly
            }
        End Function

        ''' <summary>
        ''' Takes only a title. The subtitle is always Nothing and the header is always limited to
        ''' the first page, whatever the report needs.
        ''' </summary>
        Friend Function DestructionCertificateHeader(ByVal titleText As String) As RalnoRo.Reporting.Models.HeaderProperties
            '*** Get the DESTRUCTIONCERTIFICATEADDRESSTEXT and REPORTCONTACTTEXT for the left and right fields
            Dim config As DAL.Framework.CacheItem = Helpers.APSV.DataLayer.Config.Get
            If Not config.Success Then Throw New Structures.CacheItemException(config, False)
            If Not config.IsSingleRow Then Throw New Structures.CacheItemException(config, True)

            Return New RalnoRo.Reporting.Models.HeaderProperties With {
                .Logo = Helpers.APSV.ReportImage3,
                .LogoScaleFactor = 0.08D,
                .TitleText = titleText,
                .TitleFontSize = 14,
                .LeftText = config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.DESTRUCTIONCERTIFICATEADDRESSTEXT),
                .LeftFontSize = 9,
                .LeftColumnWidth = 250,
                .RightText = config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.REPORTCONTACTTEXT),
                .RightFontSize = 9,
                .SubTitleText = Nothing,
                .IsFirstPageOnly = True
            }
        End Function

        ''' <summary>
        ''' Matches StandardHeader field for field, except it uses ReportImage2 at scale 0.148.
        ''' </summary>
        Friend Function InvoiceHeader(ByVal titleText As String, Optional ByVal subTitleText As String = Nothing, Optional ByVal isFirstPageOnly As Boolean = False) As RalnoRo.Reporting.Models.HeaderProperties
            '*** Get the REPORTADDRESSTEXT and REPORTCONTACTTEXT for the left and right fields
            Dim config As DAL.Framework.CacheItem = Helpers.APSV.DataLayer.Config.Get
            If Not config.Success Then Throw New Structures.CacheItemException(config, False)
            If Not config.IsSingleRow Then Throw New Structures.CacheItemException(config, True)

            Return New RalnoRo.Reporting.Models.HeaderProperties With {
                .Logo = Helpers.APSV.ReportImage2,
                .LogoScaleFactor = 0.148D,
                .TitleText = titleText,
                .TitleFontSize = 14,
                .LeftText = config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.REPORTADDRESSTEXT),
                .LeftFontSize = 9,
                .LeftColumnWidth = 250,
                .RightText = config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.REPORTCONTACTTEXT),
                .RightFontSize = 9,
                .SubTitleText = subTitleText,
                .IsFirstPageOnly = isFirstPageOnly
            }
        End Function
    End Module
End Namespace
