' Produces a certificate of destruction for one certificate record. The constructor loads the
' certificate row and the config row, and throws CacheItemException unless each read succeeds with
' exactly one row. It also works out the title, file name, WEEE and unsigned flags, and the
' decoded signature bitmap. GenerateReport then builds a fresh A4 portrait report bound to the
' certificate DataTable and adds the header and footer and sections A to D. The order of its calls
' is the order on the page, and field-bound items in every ListSection read columns from that same
' table.
Imports GALROREN.Common.DAL
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Reports

Namespace Global.GALROREN.Common.Reports.DestructionCertificate.Custom

    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Set only in GenerateReport. Every private section method writes into it, so they only
        ''' work after GenerateReport has created it.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _reportTitle As String
        Private ReadOnly _destructionCertificateID As Integer
        Private ReadOnly _destructionCertificateCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _configCacheItem As DAL.Framework.CacheItem
        Private ReadOnly _documentControlText As String
        Private ReadOnly _isUnsigned As Boolean
        Private ReadOnly _isWEEE As Boolean
        ''' <summary>
        ''' Stays Nothing for unsigned certificates; it is read only under the same _isUnsigned
        ''' check.
        ''' </summary>
        Private ReadOnly _signatureImage As System.Drawing.Bitmap
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName


        Public Sub New(ByVal destructionCertificateID As Integer)
            Me._destructionCertificateID = destructionCertificateID
            Me._destructionCertificateCacheItem = DataLayer.DestructionCertificate.Get(Me._destructionCertificateID)
            If Not Me._destructionCertificateCacheItem.Success Then Throw New Structures.CacheItemException(Me._destructionCertificateCacheItem, False)
            ' From here on Rows(0) is the one certificate row, which this check guarantees exists.
            If Not Me._destructionCertificateCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(Me._destructionCertificateCacheItem, True)

            ' The config row is kept for the Section C address. The header builder reads config
            ' again on its own.
            Me._configCacheItem = DataLayer.Config.Get
            If Not Me._configCacheItem.Success Then Throw New Structures.CacheItemException(Me._configCacheItem, False)
            If Not Me._configCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(Me._configCacheItem, True)

            Me._isWEEE = Me._destructionCertificateCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DestructionCertificate.Fields.ISWEEE)

            Me._documentControlText = Me._destructionCertificateCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.DestructionCertificate.Fields.DOCUMENTCONTROLTEXT)
            Me._isUnsigned = Me._destructionCertificateCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DestructionCertificate.Fields.ISUNSIGNED)
            ' Example: with ISWEEE true the title is "WEEE Certificate of Destruction"; with false
            ' it is "Certificate of Destruction".
            Me._reportTitle = If(Me._isWEEE, "WEEE ", "") & "Certificate of Destruction"
            ' Example: prefix "ABC123" with WEEE true gives "ABC123 - WEEE Certificate of
            ' Destruction". A null prefix interpolates as empty text, giving " - Certificate of
            ' Destruction".
            Me.DocumentFileName = $"{Me._destructionCertificateCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.DestructionCertificate.Fields.CERTIFICATEFILENAMEPREFIX)} - {Me._reportTitle}"

            If Not Me._isUnsigned Then
                ' Signature bytes are decoded only for signed certificates. Image.FromStream needs
                ' its stream open for the image's lifetime, so the image is copied into a new
                ' Bitmap. That lets both the stream and the decoded image be disposed here.
                Using signatureImageStream As IO.MemoryStream = New IO.MemoryStream(Me._destructionCertificateCacheItem.Data.Rows(0).Field(Of Byte())(DAL.Silos.DestructionCertificate.Fields.SIGNATUREIMAGE))
                    Using decodedImage As Drawing.Image = Drawing.Image.FromStream(signatureImageStream)
                        Me._signatureImage = New System.Drawing.Bitmap(decodedImage)
                    End Using
                End Using
            End If
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' A new report is created on every call, so calling again does not add sections to
            ' earlier output.
            Me._report = New RalnoRoReport(PageTypes.A4_Portrait, Me._destructionCertificateCacheItem.Data)

            Me.HeaderFooterSection()
            Me.CertificateNumberSection()
            Me.ClientInformationSection()
            Me.DetailsOfLoadSection()
            Me.DestructionInformationSection()
            Me.SecureDestructionDetailsSection()

            Return Me._report
        End Function

        Private Sub HeaderFooterSection()
            Me._report.AddHeaderSection(CustomCommon.DestructionCertificateHeader(Me._reportTitle))

            Me._report.AddFooterSection(Common.GenericFooter(Nothing))
        End Sub

        Private Sub CertificateNumberSection()
            Dim certificateNumber As RalnoRo.Reporting.Sections.ListSection = New RalnoRo.Reporting.Sections.ListSection(Me._report.PageType, Me._destructionCertificateCacheItem.Data)

            ' The red DRAFT banner is added before the certificate number, so it appears above it
            ' and only on unsigned certificates.
            If Me._isUnsigned Then
                Me._report.AddTextSection("DRAFT",
                                          alignment:=AlignmentH.MiddleCenter,
                                          fontSize:=36,
                                          fontColour:=Drawing.Color.Red,
                                          spacerType:=SpacerType.Full)
            End If

            certificateNumber.NewColumn(200, Nothing, 0, 30).AddItem("Certificate Number:", DAL.Silos.DestructionCertificate.Fields.CERTIFICATENOTEXT)

            Me._report.AddSection(certificateNumber)
        End Sub

        Private Sub ClientInformationSection()
            Dim clientInformation As RalnoRo.Reporting.Sections.ListSection = New RalnoRo.Reporting.Sections.ListSection(Me._report.PageType, Me._destructionCertificateCacheItem.Data)

            clientInformation.AddHeader("Section A - Client Information")

            With clientInformation.NewColumn(200, Nothing, 0, 30)
                .AddItem("Consignment Client:", DAL.Silos.DestructionCertificate.Fields.CONSIGNMENTCLIENTNAME)
                .AddItem("Address:", DAL.Silos.DestructionCertificate.Fields.CONSIGNMENTCLIENTFULLADDRESS)
                .AddItem("Phone:", DAL.Silos.DestructionCertificate.Fields.CONSIGNMENTCLIENTMAINPHONENO)
            End With

            Me._report.AddSection(clientInformation)
        End Sub

        Private Sub DetailsOfLoadSection()
            Dim destructionDetails As RalnoRo.Reporting.Sections.ListSection = New RalnoRo.Reporting.Sections.ListSection(Me._report.PageType, Me._destructionCertificateCacheItem.Data)

            destructionDetails.AddHeader("Section B - Details of Load")

            With destructionDetails.NewColumn(200, Nothing, 0, 30)
                .AddItem("Product Type:", DAL.Silos.DestructionCertificate.Fields.ASSETTYPENAME)
                .AddItem("EWC Code:", DAL.Silos.DestructionCertificate.Fields.EWCCODE)
                .AddItem("Quantity:", DAL.Silos.DestructionCertificate.Fields.ASSETQTY)
                .AddItem("Weight (kg):", DAL.Silos.DestructionCertificate.Fields.WEIGHTTEXT)
                ' Static-text items print fixed wording whatever the certificate row holds.
                .AddItem("Boxes viewed prior to destruction?:", staticText:="Yes")
                .AddItem("Client Rep Name:", DAL.Silos.DestructionCertificate.Fields.WEEECONTACTNAME)
                .AddItem("Position Held:", DAL.Silos.DestructionCertificate.Fields.WEEECONTACTPOSITION)
                .AddItem("Delivery Date:", staticText:="See attached")
                .AddItem("Additional Information:", staticText:="Serial numbers as attached")
            End With

            Me._report.AddSection(destructionDetails)
        End Sub

        Private Sub DestructionInformationSection()
            Dim destructionDetails As RalnoRo.Reporting.Sections.ListSection = New RalnoRo.Reporting.Sections.ListSection(Me._report.PageType, Me._destructionCertificateCacheItem.Data)

            destructionDetails.AddHeader("Section C - Destruction Information")

            With destructionDetails.NewColumn(200, Nothing, 0, 30)
                .AddItem("Company Name:", staticText:="Example Waste Company Limited")
                ' The address comes from the config row loaded in the constructor. It is the same
                ' field the certificate header uses for its left text.
                .AddItem("Address:", staticText:=Me._configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.DESTRUCTIONCERTIFICATEADDRESSTEXT))
                ' The label follows the WEEE flag, e.g. "WEEE Permit Number:" for WEEE
                ' certificates and "Permit Number:" otherwise.
                .AddItem(If(Me._isWEEE, "WEEE ", "") & "Permit Number:", DAL.Silos.DestructionCertificate.Fields.PERMITNO)
            End With

            Me._report.AddSection(destructionDetails)
        End Sub

        Private Sub SecureDestructionDetailsSection()
            Dim secureDestruction As RalnoRo.Reporting.Sections.ListSection = New RalnoRo.Reporting.Sections.ListSection(Me._report.PageType, Me._destructionCertificateCacheItem.Data)
            secureDestruction.AddHeader("Section D - Secure Destruction Details")

            With secureDestruction.NewColumn(200, Nothing, 0, 30)
                .AddItem("Supervisor Name:", DAL.Silos.DestructionCertificate.Fields.SIGNEDBYUSERDISPLAYNAME)
                ' The format string renders the destroyed date as day/month/year.
                .AddItem("Secure Destruction Date:", DAL.Silos.DestructionCertificate.Fields.DESTROYEDDATE, format:="{0:dd/MM/yyyy}")
                ' This label has no field or static text; the space beside it is left for the
                ' signature image added after the section.
                .AddItem("Signature:")
            End With

            ' The short spacer keeps the signature image close below the Signature label.
            Me._report.AddSection(secureDestruction, SpacerType.Short)
            If Not Me._isUnsigned Then
                ' The image is added only when signed, because _signatureImage is Nothing for
                ' unsigned certificates.
                Me._report.AddImage(Me._signatureImage, Nothing, AlignmentH.MiddleLeft, 1, New Nullable(Of Integer)(200), Nothing, 200)
            End If

            ' The document control text is always the last item, after a small vertical gap,
            ' whether or not the certificate is signed.
            Me._report.AddVerticalSpacerSection(5)
            Me._report.AddTextSection(Me._documentControlText,
                                      alignment:=AlignmentH.MiddleLeft)
        End Sub

    End Class

End Namespace
