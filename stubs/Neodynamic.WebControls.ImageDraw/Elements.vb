' Stand-in for Neodynamic.WebControls.ImageDraw (commercial renderer, not available): the canvas
' elements (image, text, rectangle, line), each drawn with System.Drawing in its X/Y/Width/Height box.

Namespace Neodynamic.WebControls.ImageDraw

    ''' <summary>Common base of every canvas element: a name and a pixel box.</summary>
    Public MustInherit Class ElementBase
        Public Property Name As String = String.Empty
        Public Property X As Integer
        Public Property Y As Integer
        Public Property Width As Integer
        Public Property Height As Integer

        Friend MustOverride Sub Draw(g As Graphics, owner As ImageDraw)

        Friend ReadOnly Property Bounds As Rectangle
            Get
                Return New Rectangle(X, Y, Width, Height)
            End Get
        End Property

        ' Text in black, laid out in a box by ContentAlignment; wraps only when multiline.
        Friend Shared Sub DrawText(g As Graphics, text As String, font As ElementFont, alignment As ContentAlignment,
                                   box As Rectangle, multiline As Boolean)
            If String.IsNullOrEmpty(text) OrElse box.Width <= 0 OrElse box.Height <= 0 Then Return
            Using f As Font = font.CreateFont(), sf As New StringFormat()
                Select Case alignment
                    Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                        sf.Alignment = StringAlignment.Near
                    Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                        sf.Alignment = StringAlignment.Center
                    Case Else
                        sf.Alignment = StringAlignment.Far
                End Select
                Select Case alignment
                    Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                        sf.LineAlignment = StringAlignment.Near
                    Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                        sf.LineAlignment = StringAlignment.Center
                    Case Else
                        sf.LineAlignment = StringAlignment.Far
                End Select
                sf.Trimming = StringTrimming.None
                If Not multiline Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap
                g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
                If font.Underline AndAlso Not multiline Then
                    ' libgdiplus drops the underline when a StringFormat is given, so one-line
                    ' underlined text is placed by hand and clipped to its box.
                    Dim size As SizeF = g.MeasureString(text, f)
                    Dim px As Single = box.X + CInt(sf.Alignment) * (box.Width - size.Width) / 2
                    Dim py As Single = box.Y + CInt(sf.LineAlignment) * (box.Height - size.Height) / 2
                    Dim oldClip As Region = g.Clip
                    g.SetClip(box)
                    g.DrawString(text, f, Brushes.Black, px, py)
                    g.Clip = oldClip
                Else
                    g.DrawString(text, f, Brushes.Black, New RectangleF(box.X, box.Y, box.Width, box.Height), sf)
                End If
            End Using
        End Sub
    End Class

    ''' <summary>A picture stretched to its box (natural size when Width or Height is not set).</summary>
    Public Class ImageElement
        Inherits ElementBase

        Public Property Source As ImageSource = ImageSource.Image
        Public Property SourceImage As Image
        Public Property SourceFile As String
        Public Property UseSourceDpi As Boolean
        Public Property PreserveMetaData As Boolean

        Friend Overrides Sub Draw(g As Graphics, owner As ImageDraw)
            Dim img As Image = SourceImage
            If (Source = ImageSource.File OrElse img Is Nothing) AndAlso Not String.IsNullOrEmpty(SourceFile) Then
                img = owner.LoadImage(SourceFile)
            End If
            If img Is Nothing Then Return
            Dim w As Integer = If(Width > 0, Width, img.Width)
            Dim h As Integer = If(Height > 0, Height, img.Height)
            ' Nearest-neighbour on pixel centres: a 1-px column widened stays crisp, with no faded
            ' edges (an ImageAttributes wrap mode would make libgdiplus blend instead).
            Dim oldInterp = g.InterpolationMode, oldOffset = g.PixelOffsetMode
            g.InterpolationMode = InterpolationMode.NearestNeighbor
            g.PixelOffsetMode = PixelOffsetMode.Half
            g.DrawImage(img, New Rectangle(X, Y, w, h))
            g.InterpolationMode = oldInterp
            g.PixelOffsetMode = oldOffset
        End Sub
    End Class

    ''' <summary>Black text in a fixed box.</summary>
    Public Class TextElement
        Inherits ElementBase

        Public Property AutoSize As Boolean = True
        Public Property Font As New ElementFont()
        Public Property TextAlignment As ContentAlignment = ContentAlignment.TopLeft
        Public Property Text As String = String.Empty
        Public Property Multiline As Boolean

        Friend Overrides Sub Draw(g As Graphics, owner As ImageDraw)
            DrawText(g, Text, Font, TextAlignment, Bounds, Multiline)
        End Sub
    End Class

    ''' <summary>Base of the shapes: stroke and fill.</summary>
    Public MustInherit Class ShapeElement
        Inherits ElementBase

        Public Property StrokeWidth As Integer = 1
        Public Property StrokeFill As New Fill(Color.Black)
        Public Property Fill As New Fill(Color.White)
        Public Property StrokeAntialias As Boolean

        Protected Shared Sub FillBox(g As Graphics, color As Color, r As Rectangle)
            If color.A = 0 OrElse r.Width <= 0 OrElse r.Height <= 0 Then Return
            Using b As New SolidBrush(color)
                g.FillRectangle(b, r)
            End Using
        End Sub
    End Class

    ''' <summary>A filled box whose border lies inside its bounds, with optional padded text.</summary>
    Public Class RectangleShapeElement
        Inherits ShapeElement

        Public Property Font As New ElementFont()
        Public Property TextAlignment As ContentAlignment = ContentAlignment.MiddleCenter
        Public Property Text As String = String.Empty
        Public Property TextPadding As New Padding()

        Friend Overrides Sub Draw(g As Graphics, owner As ImageDraw)
            g.SmoothingMode = SmoothingMode.None
            Dim r As Rectangle = Bounds
            Dim s As Integer = Math.Max(0, Math.Min(StrokeWidth, Math.Min(r.Width, r.Height) \ 2))
            FillBox(g, Fill.BackgroundColor, r)
            If s > 0 Then
                Dim c As Color = StrokeFill.BackgroundColor
                FillBox(g, c, New Rectangle(r.X, r.Y, r.Width, s))
                FillBox(g, c, New Rectangle(r.X, r.Bottom - s, r.Width, s))
                FillBox(g, c, New Rectangle(r.X, r.Y + s, s, r.Height - 2 * s))
                FillBox(g, c, New Rectangle(r.Right - s, r.Y + s, s, r.Height - 2 * s))
            End If
            Dim p As Padding = If(TextPadding, New Padding())
            Dim box As New Rectangle(r.X + s + p.Left, r.Y + s + p.Top,
                                     r.Width - 2 * s - p.Left - p.Right, r.Height - 2 * s - p.Top - p.Bottom)
            DrawText(g, Text, Font, TextAlignment, box, True)
        End Sub
    End Class

    ''' <summary>A solid bar filling its box; the cross size falls back to StrokeWidth when unset.</summary>
    Public Class LineShapeElement
        Inherits ShapeElement

        Public Property Orientation As LineOrientation = LineOrientation.Horizontal

        Friend Overrides Sub Draw(g As Graphics, owner As ImageDraw)
            Dim w As Integer = Width, h As Integer = Height
            If Orientation = LineOrientation.Horizontal AndAlso h <= 0 Then h = StrokeWidth
            If Orientation = LineOrientation.Vertical AndAlso w <= 0 Then w = StrokeWidth
            g.SmoothingMode = If(StrokeAntialias, SmoothingMode.AntiAlias, SmoothingMode.None)
            FillBox(g, StrokeFill.BackgroundColor, New Rectangle(X, Y, w, h))
        End Sub
    End Class

End Namespace
