' Stand-in for Neodynamic.WebControls.ImageDraw (commercial renderer, not available): draws each
' element with System.Drawing. Only the members the project calls are here. Save makes a
' Canvas.Width x Canvas.Height 32bppArgb bitmap, clears it to Canvas.Fill.BackgroundColor and draws
' the elements in the order they were added.

Namespace Neodynamic.WebControls.ImageDraw

    Public Enum ImageDrawFormat
        PNG
        JPEG
        GIF
        BMP
    End Enum

    Public Enum RenderingMethod
        GDI
        GDIPlus
    End Enum

    Public Enum ImageSource
        Image
        File
        LoadedImage
    End Enum

    Public Enum LineOrientation
        Horizontal
        Vertical
    End Enum

    ''' <summary>A solid fill: BackgroundColor is the colour painted.</summary>
    Public Class Fill
        Public Property ForegroundColor As Color = Color.Transparent
        Public Property BackgroundColor As Color

        Public Sub New()
            Me.New(Color.White)
        End Sub

        Public Sub New(backgroundColor As Color)
            Me.BackgroundColor = backgroundColor
        End Sub
    End Class

    ''' <summary>Mutable font description; Size is in points (96 dpi output).</summary>
    Public Class ElementFont
        Public Const DefaultName As String = "Arial"
        Public Const DefaultSize As Single = 10.0F

        Public Property Name As String = DefaultName
        Public Property Size As Single = DefaultSize
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property Underline As Boolean

        Friend Function CreateFont() As Font
            Dim style As FontStyle = FontStyle.Regular
            If Bold Then style = style Or FontStyle.Bold
            If Italic Then style = style Or FontStyle.Italic
            If Underline Then style = style Or FontStyle.Underline
            Dim points As Single = If(Size > 0, Size, DefaultSize)
            Dim family As String = If(String.IsNullOrEmpty(Name), DefaultName, Name)
            Try
                Return New Font(family, points, style, GraphicsUnit.Point)
            Catch ex As ArgumentException
                Return New Font(FontFamily.GenericSansSerif, points, style, GraphicsUnit.Point)
            End Try
        End Function
    End Class

    ''' <summary>Plain spacing holder (left, top, right, bottom).</summary>
    Public Class Padding
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Right As Integer
        Public Property Bottom As Integer

        Public Sub New()
        End Sub

        Public Sub New(left As Integer, top As Integer, right As Integer, bottom As Integer)
            Me.Left = left : Me.Top = top : Me.Right = right : Me.Bottom = bottom
        End Sub
    End Class

    Public Class Canvas
        Public Property AutoSize As Boolean = True
        Public Property Fill As New Fill(Color.White)
        Public Property Width As Integer
        Public Property Height As Integer
    End Class

    ''' <summary>Elements in drawing order.</summary>
    Public Class ElementCollection
        Inherits Collection(Of ElementBase)
    End Class

    ''' <summary>The renderer control. Only Save is used; in-page rendering is not implemented.</summary>
    Public Class ImageDraw
        Inherits System.Web.UI.WebControls.WebControl

        Private ReadOnly _canvas As New Canvas()
        Private ReadOnly _elements As New ElementCollection()
        ' Images this control loaded from files, keyed by full path; released by Dispose.
        Private ReadOnly _loadedImages As New Dictionary(Of String, Image)(StringComparer.OrdinalIgnoreCase)

        Public Property ImageFormat As ImageDrawFormat = ImageDrawFormat.PNG
        Public Property Monochrome As Boolean
        Public Property RenderingMethod As RenderingMethod = RenderingMethod.GDI
        Public Property HttpHandlerName As String = "ImageGenerator.axd"

        Public ReadOnly Property Canvas As Canvas
            Get
                Return _canvas
            End Get
        End Property

        Public ReadOnly Property Elements As ElementCollection
            Get
                Return _elements
            End Get
        End Property

        ''' <summary>Writes the image (PNG unless ImageFormat says otherwise) and rewinds a seekable
        ''' stream to where writing began, so Image.FromStream can read it straight away.</summary>
        Public Overloads Sub Save(stream As Stream)
            Save(stream, ToGdiFormat(ImageFormat))
        End Sub

        Public Overloads Sub Save(stream As Stream, format As System.Drawing.Imaging.ImageFormat)
            If stream Is Nothing Then Throw New ArgumentNullException(NameOf(stream))
            Dim start As Long = If(stream.CanSeek, stream.Position, 0)
            Using bmp As Bitmap = RenderBitmap()
                bmp.Save(stream, If(format, System.Drawing.Imaging.ImageFormat.Png))
            End Using
            stream.Flush()
            If stream.CanSeek Then stream.Position = start
        End Sub

        Public Overloads Sub Save(path As String)
            Using fs As New FileStream(path, FileMode.Create, FileAccess.Write)
                Save(fs)
            End Using
        End Sub

        ''' <summary>Draws the canvas and every element, in collection order, onto a new bitmap.</summary>
        Private Function RenderBitmap() As Bitmap
            Dim w As Integer = _canvas.Width, h As Integer = _canvas.Height
            If _canvas.AutoSize Then
                For Each e In _elements
                    w = Math.Max(w, e.X + e.Width)
                    h = Math.Max(h, e.Y + e.Height)
                Next
            End If
            Dim bmp As New Bitmap(Math.Max(1, w), Math.Max(1, h), PixelFormat.Format32bppArgb)
            bmp.SetResolution(96, 96)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(_canvas.Fill.BackgroundColor)
                For Each e In _elements
                    e.Draw(g, Me)
                Next
            End Using
            Return bmp
        End Function

        ''' <summary>Loads a file image once per path: "~/" paths go through HostingEnvironment.MapPath
        ''' when hosted, otherwise they are taken from the application base directory.</summary>
        Friend Function LoadImage(path As String) As Image
            Dim full As String = ResolvePath(path)
            Dim img As Image = Nothing
            If _loadedImages.TryGetValue(full, img) Then Return img
            If Not File.Exists(full) Then Throw New FileNotFoundException("Image file not found: " & path, full)
            ' Copy into a bitmap so the file is not kept locked.
            Using fromFile As Image = Image.FromFile(full)
                img = New Bitmap(fromFile)
            End Using
            _loadedImages(full) = img
            Return img
        End Function

        Private Shared Function ResolvePath(path As String) As String
            If path.StartsWith("~") Then
                If System.Web.Hosting.HostingEnvironment.IsHosted Then
                    Return System.Web.Hosting.HostingEnvironment.MapPath(path)
                End If
                Return System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, path.TrimStart("~"c, "/"c, "\"c))
            End If
            Return System.IO.Path.GetFullPath(path)
        End Function

        Private Shared Function ToGdiFormat(f As ImageDrawFormat) As System.Drawing.Imaging.ImageFormat
            Select Case f
                Case ImageDrawFormat.JPEG : Return System.Drawing.Imaging.ImageFormat.Jpeg
                Case ImageDrawFormat.GIF : Return System.Drawing.Imaging.ImageFormat.Gif
                Case ImageDrawFormat.BMP : Return System.Drawing.Imaging.ImageFormat.Bmp
                Case Else : Return System.Drawing.Imaging.ImageFormat.Png
            End Select
        End Function

        ''' <summary>Releases the images this control loaded from files (not caller-supplied images).</summary>
        Public Overrides Sub Dispose()
            For Each img In _loadedImages.Values
                img.Dispose()
            Next
            _loadedImages.Clear()
            MyBase.Dispose()
        End Sub
    End Class

End Namespace
