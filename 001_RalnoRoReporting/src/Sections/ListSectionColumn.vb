' Describes one column of a caption/value list. The constructor fixes column-wide widths, padding,
' font size, data source and default border types. Each AddItem call turns a caption plus a bound
' field and/or static text into a ListDataItem whose presentation is fully resolved, filling unset
' arguments from the column defaults or black-on-white colours. The item list and layout values
' are Friend so other code in the assembly can read them.
Imports System.Data
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Models

Namespace Sections

    Public Class ListSectionColumn
        Friend _dataItems As New List(Of ListDataItem)
        Friend _captionWidth As Integer
        Friend _dataWidth As Integer?
        Friend _leftPadding As Integer
        Friend _rightPadding As Integer
        Friend _fontSize As Double?
        Friend _dataSource As DataTable
        Friend _topOffset As Integer
        Private ReadOnly _captionBorderType As BorderType?
        Private ReadOnly _borderType As BorderType?

        ''' <summary>
        ''' True when no AddItem call stored an item, for example when the data source has zero
        ''' rows.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return _dataItems.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' Callers must not pass Nothing explicitly for leftPadding or rightPadding, because .Value
        ''' is read unconditionally; fontSize, dataWidth and the border types may stay Nothing.
        ''' </summary>
        Public Sub New(captionWidth As Integer, Optional dataWidth As Integer? = Nothing, Optional leftPadding As Integer? = 0, Optional rightPadding As Integer? = 30, Optional fontSize As Double? = Nothing, Optional dataSource As DataTable = Nothing, Optional captionBorderType As BorderType? = Nothing, Optional borderType As BorderType? = Nothing)
            _captionWidth = captionWidth
            _dataWidth = dataWidth
            _leftPadding = leftPadding.Value
            _rightPadding = rightPadding.Value
            _fontSize = fontSize
            _dataSource = dataSource
            _captionBorderType = captionBorderType
            _borderType = borderType
        End Sub

        Public Sub AddItem(Optional caption As String = "", Optional field As String = Nothing, Optional staticText As String = Nothing, Optional fontSize As Double? = Nothing, Optional format As String = Nothing, Optional height As Integer? = Nothing, Optional rowSpan As Integer = 1, Optional captionAlignment As AlignmentH = AlignmentH.MiddleLeft, Optional dataAlignment As AlignmentH = AlignmentH.MiddleLeft, Optional isCaptionBold As Boolean = False, Optional isDataNotBold As Boolean = False, Optional isCaptionUnderline As Boolean = False, Optional isDataUnderline As Boolean = False, Optional backColour As Color? = Nothing, Optional fontColour As Color? = Nothing, Optional captionBackColour As Color? = Nothing, Optional captionFontColour As Color? = Nothing, Optional skipIfBlank As Boolean = False, Optional isYesNo As Boolean = False, Optional captionBorderType As BorderType? = Nothing, Optional borderType As BorderType? = Nothing)
            ' The column font size may itself be Nothing, so the item can still end up without a
            ' size.
            If (Not fontSize.HasValue) Then
                fontSize = _fontSize
            End If
            If (Not fontColour.HasValue) Then
                fontColour = Color.Black
            End If
            If (Not backColour.HasValue) Then
                backColour = Color.White
            End If
            If (Not captionFontColour.HasValue) Then
                captionFontColour = Color.Black
            End If
            If (Not captionBackColour.HasValue) Then
                captionBackColour = Color.White
            End If

            ' With neither a field nor static text, the item gets an empty static value so its
            ' value cell still exists; AddItem("Notes") yields a caption with a blank value.
            If field Is Nothing And staticText Is Nothing Then
                staticText = ""
            End If

            ' A per-item border type overrides the column default; the default applies only when
            ' the item passes Nothing.
            If Not captionBorderType.HasValue Then
                captionBorderType = _captionBorderType
            End If

            If Not borderType.HasValue Then
                borderType = _borderType
            End If

            Dim dataItem = New ListDataItem
            dataItem.Height = height
            dataItem.RowSpan = rowSpan
            dataItem.Caption = New TextItem
            dataItem.Caption.Text = caption

            ' The caption shares the data's font size, and vertical alignment is fixed to top for
            ' captions and values alike.
            dataItem.Caption.Presentation = New PresentationItem With {
                    .FontSize = fontSize,
                    .Bold = isCaptionBold,
                    .Underline = isCaptionUnderline,
                    .AlignmentH = captionAlignment,
                    .AlignmentV = AlignmentV.Top,
                    .BackColor = captionBackColour,
                    .FontColor = captionFontColour,
                    .BorderType = captionBorderType
                }

            ' With no data source, every item is kept. A data source with zero rows drops every
            ' item, caption included.
            If (_dataSource Is Nothing OrElse _dataSource.Rows.Count <> 0) Then

                If (field IsNot Nothing) Then
                    ' Applies only to a single-row source: if that row's value is empty or DBNull,
                    ' whose ToString is empty, the whole item, caption included, is discarded.
                    ' With two or more rows, no check is made.
                    If (skipIfBlank AndAlso _dataSource IsNot Nothing AndAlso _dataSource.Rows.Count = 1 AndAlso String.IsNullOrEmpty(_dataSource.Rows.Item(0)(field).ToString)) Then
                        Return 'So no field is added to the datatsource
                    End If
                    Dim dataField = New DataBoundItem
                    dataField.Field = field
                    dataField.Format = format
                    dataField.Presentation = New PresentationItem With {
                            .FontSize = fontSize,
                            .Bold = Not isDataNotBold,
                            .Underline = isDataUnderline,
                            .AlignmentH = dataAlignment,
                            .AlignmentV = AlignmentV.Top,
                            .BackColor = backColour,
                            .FontColor = fontColour,
                            .BorderType = borderType
                        }
                    If (isYesNo) Then
                        ' Records the field's type as Boolean when isYesNo is set; otherwise Type
                        ' is left unset.
                        dataField.Type = GetType(Boolean)
                    End If
                    dataItem.Data = dataField
                End If

                ' A field and static text can both be given, and the item then carries both
                ' values.
                If (staticText IsNot Nothing) Then
                    dataItem.StaticValue = New TextItem
                    dataItem.StaticValue.Text = staticText
                    dataItem.StaticValue.Presentation = New PresentationItem With {
                            .FontSize = fontSize,
                            .Bold = Not isDataNotBold,
                            .Underline = isDataUnderline,
                            .AlignmentH = dataAlignment,
                            .AlignmentV = AlignmentV.Top,
                            .BackColor = backColour,
                            .FontColor = fontColour,
                            .BorderType = borderType
                        }
                End If

                _dataItems.Add(dataItem)
            End If
        End Sub

    End Class

End Namespace
