' Shows an image in an inner Windows picture box, which can be fed raw bytes, a Bitmap copy or a
' file path. Bytes and Bitmaps both pass through ShowOwnedImage, which swaps the displayed image
' and disposes the one this control created before. The byte path also keeps its MemoryStream open
' until the next byte image replaces it, because GDI+ needs a bitmap's source stream open for the
' bitmap's lifetime. Both setters raise ImageChanged unless WFSV.IsSuppressEvents is True, and
' each turns a load failure into a logged error and a message box. Access levels only switch
' visibility.
Imports Telerik.WinControls
Imports System.IO
Imports Telerik.WinControls.UI
Imports System.Drawing
Imports System.Drawing.Imaging
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base

Namespace Controls.PictureBoxes
    Public Class PictureBox
        Inherits BaseControl

#Region "Events"

        Public Event ImageChanged(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "Private Variables"

        ''' <summary>
        ''' The stream behind the current byte-loaded bitmap; it is closed only after a newer byte
        ''' image has replaced that bitmap.
        ''' </summary>
        Private _memoryStream As MemoryStream
        ''' <summary>
        ''' The image this control created and must dispose; images passed to SetImage(Image) are
        ''' not recorded here.
        ''' </summary>
        Private _ownedImage As System.Drawing.Image

#End Region

#Region "Properties"

        ''' <summary>
        ''' No Telerik control sits inside this control, so Nothing is returned.
        ''' </summary>
        Friend Overrides ReadOnly Property TelerikControl As RadControl
            Get
                Return Nothing
            End Get
        End Property

        Public WriteOnly Property Bitmap As Bitmap
            Set(ByVal value As Bitmap)
                Try

                    If value Is Nothing Then

                        ShowOwnedImage(Nothing)

                    Else

                        ' Shows a copy, so the caller keeps its own bitmap and disposing the copy
                        ' later leaves the caller's bitmap intact.
                        ShowOwnedImage(New Bitmap(value))

                    End If

                    If WFSV.IsSuppressEvents = False Then
                        RaiseEvent ImageChanged(Me, Nothing)
                    End If

                Catch ex As Exception
                    Dim ErrorMessage As String = String.Format("{0} loading image data. The image may be in an incompatible format.", "An error occurred while")
                    App.MainForm.LogHandledWindowsException("Initialise PictureBox Bitmap", ErrorMessage, Me.Name, ex)
                    MessageBoxHelper.ShowOK(ErrorMessage, False)
                End Try
            End Set
        End Property

        Public Property Image As Byte()
            Set(value As Byte())
                ' The bytes are stored before decoding, so the getter returns them even when
                ' decoding fails and the display is left unchanged.
                _Image = value
                Try
                    If _Image Is Nothing Then
                        ShowOwnedImage(Nothing)
                        ' Set the backcolor, otherwise the picture box is transparent and shows the previous image
                        WindowsPictureBox.BackColor = Drawing.ColorTranslator.FromHtml("#ecececec")
                    Else
                        Dim NewStream As New MemoryStream(_Image)
                        ' Bytes that are not a readable image make the Bitmap constructor throw;
                        ' the Catch below reports it and the previous image stays shown.
                        Dim NewBitmap As New Bitmap(NewStream)
                        WindowsPictureBox.BackColor = Nothing
                        ShowOwnedImage(NewBitmap)
                        ' Order matters: ShowOwnedImage has already disposed the old bitmap, so
                        ' its stream can now be closed without the bitmap still depending on it.
                        If _memoryStream IsNot Nothing Then
                            _memoryStream.Close()
                        End If
                        _memoryStream = NewStream
                    End If
                    If WFSV.IsSuppressEvents = False Then
                        RaiseEvent ImageChanged(Me, Nothing)
                    End If
                Catch ex As Exception
                    Dim ErrorMessage As String = String.Format("{0} loading image data. The image may be in an incompatible format.", "An error occurred while")
                    App.MainForm.LogHandledWindowsException("Initialise PictureBox Data", ErrorMessage, Me.Name, ex)
                    MessageBoxHelper.ShowOK(ErrorMessage, False)
                End Try
            End Set
            Get
                Return _Image
            End Get
        End Property
        Private _Image As Byte()

        Public Property SizeMode As System.Windows.Forms.PictureBoxSizeMode
            Set(ByVal value As System.Windows.Forms.PictureBoxSizeMode)
                WindowsPictureBox.SizeMode = value

                ' This change was to resize the PictureBoxes when opening a new form view (previous change somehow changed the height and width)
                If Not value = PictureBoxSizeMode.Zoom AndAlso Me.Parent IsNot Nothing Then
                    ' For any mode but Zoom, the inner box is sized to the parent rather than to
                    ' the image.
                    WindowsPictureBox.Height = Me.Parent.Height
                    WindowsPictureBox.Width = Me.Parent.Width
                End If
            End Set
            Get
                Return WindowsPictureBox.SizeMode
            End Get
        End Property

        Public Property PictureSize As Drawing.Size
            Set(ByVal value As Drawing.Size)
                WindowsPictureBox.Size = value
            End Set
            Get
                Return WindowsPictureBox.Size
            End Get
        End Property

        Public ReadOnly Property ImageWidth As Integer
            Get
                If WindowsPictureBox.Image IsNot Nothing Then
                    ' PhysicalDimension is a SizeF, in pixels for bitmaps, and is narrowed to
                    ' Integer by rounding; without an image the result is 0.
                    Return WindowsPictureBox.Image.PhysicalDimension.Width
                Else
                    Return 0
                End If
            End Get
        End Property

        Public ReadOnly Property ImageHeight As Integer
            Get
                If WindowsPictureBox.Image IsNot Nothing Then
                    Return WindowsPictureBox.Image.PhysicalDimension.Height
                Else
                    Return 0
                End If
            End Get
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return WindowsPictureBox.BackColor
            End Get
            Set(ByVal value As Color)
                WindowsPictureBox.BackColor = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return WindowsPictureBox.ForeColor
            End Get
            Set(ByVal value As Color)
                WindowsPictureBox.ForeColor = value
            End Set
        End Property

#End Region

#Region "Public Methods"

        Sub New()
            MyBase.New
            ' This call is required by the Windows Forms Designer.
            Me.InitializeComponent(True)
            ' Optional by default and filling its parent; the control is also kept out of the tab
            ' order.
            Me.IsRequired = False
            Me.Dock = DockStyle.Fill
            ' Add any initialization after the InitializeComponent() call.
            Me.TabStop = False
        End Sub

        ''' <summary>
        ''' Shows the given image directly: _ownedImage, the Image bytes and the stream are left as
        ''' they were, and ImageChanged is not raised.
        ''' </summary>
        Public Sub SetImage(ByVal image As Image)
            WindowsPictureBox.Image = image
            If Not Me.SizeMode = PictureBoxSizeMode.Zoom AndAlso Me.Parent IsNot Nothing Then
                WindowsPictureBox.Height = Me.Parent.Height
                WindowsPictureBox.Width = Me.Parent.Width
            End If
        End Sub

        ''' <summary>
        ''' Reads the whole file into bytes and goes through the Image setter, so decoding, stream
        ''' retention and ImageChanged all behave as for raw bytes.
        ''' </summary>
        Public Sub SetImage(ByVal fileFullName As String)
            Dim BinaryReader As New BinaryReader(System.IO.File.OpenRead(fileFullName))
            Me.Image = BinaryReader.ReadBytes(BinaryReader.BaseStream.Length)
            BinaryReader.Close()
        End Sub

        Public Sub HideBorder()
            WindowsPictureBox.BorderStyle = BorderStyle.None
        End Sub

        Public Overrides Sub ApplyFullAccess()
            WindowsPictureBox.Visible = True
        End Sub

        ''' <summary>
        ''' Read-only shows the image just as full access does; only AccessDenied hides it.
        ''' </summary>
        Public Overrides Sub ApplyReadOnly()
            WindowsPictureBox.Visible = True
        End Sub

        Public Overrides Sub ApplyAccessDenied()
            WindowsPictureBox.Visible = False
        End Sub

        ''' <summary>
        ''' The new image is assigned before the old one is disposed, so the picture box never holds
        ''' a disposed image. Passing Nothing simply clears the display and releases the previous
        ''' owned image.
        ''' </summary>
        Private Sub ShowOwnedImage(ByVal newImage As System.Drawing.Image)
            Dim OldImage As System.Drawing.Image = _ownedImage
            WindowsPictureBox.Image = newImage
            _ownedImage = newImage
            If OldImage IsNot Nothing Then
                OldImage.Dispose()
            End If
        End Sub

#End Region

    End Class

End Namespace
