' Builds the pieces of engineering drawings on Neodynamic ImageDraw canvases: a configured canvas,
' image elements loaded from PNG templates under the site's image folders, text, bordered boxes,
' lines, arrows, labels and horizontal dimension markers. Most overloads fill in defaults
' (position 0,0, scale 1.0, PNG, no drawing) and pass them on to one full overload per element
' kind. Template paths are app-relative and resolved through HostingEnvironment.MapPath, so the
' code must run inside a hosted ASP.NET application. Builders that take a drawing add their
' element to it, and the image builders also accept Nothing and just return the element.
Option Strict Off

Imports System.Configuration
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports System.Drawing.Imaging
Imports DC = System.Drawing.Color
Imports DP = System.Drawing.Point
Imports DS = System.Drawing.Size
Imports System.Web.UI.WebControls
Imports Neodynamic.WebControls.ImageDraw
Imports Shenker.Library.Utilities

Namespace Core.Engineering
Partial Public NotInheritable Class DrawingHelper
    ''' <summary>
    ''' App-relative roots for template images; every template path below is built by appending to
    ''' these and is resolved with HostingEnvironment.MapPath before loading.
    ''' </summary>
    Private Const FILEPATH_IMAGES As String = "~/common/images/"
    Private Const FILEPATH_TEMPLATES As String = "~/common/images/templates_new/"
    Private Const FILEPATH_TEMPLATES_HEADS As String = FILEPATH_TEMPLATES & "heads/"
    Private Const FILEPATH_TEMPLATES_FITTINGS As String = FILEPATH_TEMPLATES & "fittings/"

    ''' <summary>
    ''' Drawing resolution; the 2550-pixel height below is 8.5 inches at this value.
    ''' </summary>
    Private Const DRAWING_DPI As Integer = 300

    Private Const DRAWING_STANDARD_HEIGHT As Double = 2550.0 '11x8.5 (inch) * 300 (dpi) = 2550 (pixels)
    ''' <summary>
    ''' 11 inches at 300 dpi, the long side of the same landscape sheet as the height above.
    ''' </summary>
    Private Const DRAWING_STANDARD_WIDTH As Integer = 3300
    ''' <summary>
    ''' The thicknesses, paddings and lengths below are pixel sizes at scale 1.0; callers such as
    ''' CreateStandardBoxElement multiply them by scaleFactor before use.
    ''' </summary>
    Private Const DRAWING_BORDER_THICKNESS_1 As Double = 3.0
    Private Const DRAWING_BORDER_THICKNESS_2 As Double = 6.0
    Private Const DRAWING_BORDER_MARGIN As Double = 75.0
    Private Const DRAWING_BOX_PADDING As Double = 9.0
    Private Const DRAWING_BOX_BORDER_THICKNESS As Double = 6.0
    Private Const DRAWING_LINE_THICKNESS_0 As Double = 4.0
    Private Const DRAWING_LINE_THICKNESS_1 As Double = 3.0
    Private Const DRAWING_LINE_THICKNESS_2 As Double = 6.0
    Private Const DRAWING_TEXT_FONTNAME As String = "Arial"
    Private Const DRAWING_TEXT_FONTSIZE_1 As Double = 37.5
    Private Const DRAWING_TEXT_FONTSIZE_2 As Double = 33.000033000033
    Private Const DRAWING_TEXT_FONTSIZE_3 As Double = 30.0
    Private Const DRAWING_TEXT_FONTSIZE_4 As Double = 27.000027000027
    Private Const DRAWING_TEXT_FONTSIZE_5 As Double = 24.0
    Private Const DRAWING_TEXT_FONTSIZE_6 As Double = 20.0
    Private Const DRAWING_TEXT_FONTSIZE_7 As Double = 16.666666666666664
    Private Const DRAWING_TEXT_FONTSIZE_8 As Double = 15.0
    Private Const DRAWING_DIMENSION_ENDLINE_LENGTH As Double = 187.5
    Private Const DRAWING_DIMENSION_ENDLINE_DISTANCE As Double = 37.5
    Private Const DRAWING_DIMENSION_LABEL_PADDING As Double = 37.5
    Private Const DRAWING_ELEMENT_VPADDING As Double = 75.0
    Private Const DRAWING_ELEMENT_HPADDING As Double = 75.0
    Private Const DRAWING_ELEMENT_OVERLAP_STANDARD As Integer = 0
    Private Const DRAWING_HEAD_HPADDING As Double = 225.0
    Private Const DRAWING_WELL_HPADDING As Double = 450.0
    Private Const DRAWING_WELL_TIPTHICKNESS As Double = 75.0
    Private Const DRAWING_TUBE_HPADDING As Double = 150.0
    Private Const DRAWING_LEADWIRE_SPREAD As Double = 112.5
    Private Const DRAWING_LUGWIDTH As Double = 90.0
    Private Const DRAWING_LEADWIRE_THICKNESS As Double = 20.0
    Private Const DRAWING_LEADWIRE_PVC_COILCHORD_THICKNESS As Double = 50.0
    Private Const DRAWING_LABEL_HEIGHT As Double = 54.99999999999999


    ''' <summary>
    ''' Re-read from appSettings on each access, so a config change takes effect without caching
    ''' here.
    ''' </summary>
    Private Shared ReadOnly Property Mode_Debug As Boolean
        Get
            Return TextUtil.ParseBool(ConfigurationManager.AppSettings("Drawing_DebugMode"))
        End Get
    End Property

    ''' <summary>
    ''' Decides whether GetImageDraw() gives new canvases a random background color instead of a
    ''' transparent one.
    ''' </summary>
    Private Shared ReadOnly Property Mode_BgColor As Boolean
        Get
            Return TextUtil.ParseBool(ConfigurationManager.AppSettings("Drawing_BgColorMode"))
        End Get
    End Property

    Public Sub New()
    End Sub

    #Region "PRIVATE - Helper Functions"
    ''' <summary>
    ''' Picks one of six guide colors through MathUtil.GetRandomNext, so two calls can return
    ''' different colors.
    ''' </summary>
    Private Shared Function GetRandomGuideColor() As Color
        Dim colorList As New List(Of Color)

        colorList.Add(Drawing.Color.Red)
        colorList.Add(Drawing.Color.Blue)
        colorList.Add(Drawing.Color.Green)
        colorList.Add(Drawing.Color.Purple)
        colorList.Add(Drawing.Color.Orange)
        colorList.Add(Drawing.Color.Brown)

        ' The index range passed is 0 to Count - 1; which indexes can come back depends on how
        ' MathUtil.GetRandomNext treats its upper bound.
        Dim intIndex As Integer = MathUtil.GetRandomNext(0, colorList.Count - 1)

        Return colorList(intIndex)
    End Function

    ''' <summary>
    ''' Same random pick as GetRandomGuideColor, from a list of background colors; used only when a
    ''' random-background canvas is asked for.
    ''' </summary>
    Private Shared Function GetRandomBackgroundColor() As Color
        Dim colorList As New List(Of Color)

        colorList.Add(Drawing.Color.Cyan)
        colorList.Add(Drawing.Color.LightCyan)
        colorList.Add(Drawing.Color.LightCoral)
        colorList.Add(Drawing.Color.LightBlue)
        colorList.Add(Drawing.Color.Gray)
        colorList.Add(Drawing.Color.LightGray)
        colorList.Add(Drawing.Color.LightGreen)
        colorList.Add(Drawing.Color.Pink)
        colorList.Add(Drawing.Color.LightPink)
        colorList.Add(Drawing.Color.Yellow)
        colorList.Add(Drawing.Color.LightYellow)

        Dim intIndex As Integer = MathUtil.GetRandomNext(0, colorList.Count - 1)

        Return colorList(intIndex)
    End Function

    ''' <summary>
    ''' The three short overloads default to scale 1.0 and PNG, so GetImage(path) loads the file and
    ''' passes it through the scaler unchanged in size.
    ''' </summary>
    Private Shared Overloads Function GetImage(filePath As String) As Drawing.Image
        Return GetImage(filePath, 1.0, ImageFormat.Png)
    End Function

    Private Shared Overloads Function GetImage(filePath As String, scaleFactor As Double) As Drawing.Image
        Return GetImage(filePath, scaleFactor, ImageFormat.Png)
    End Function

    Private Shared Overloads Function GetImage(filePath As String, imageFormat As ImageFormat) As Drawing.Image
        Return GetImage(filePath, 1.0, imageFormat)
    End Function

    ''' <summary>
    ''' Image.FromFile throws for a missing or unreadable file, which is why callers check
    ''' File.Exists first when they want their own error message.
    ''' </summary>
    Private Shared Overloads Function GetImage(filePath As String, scaleFactor As Double, imageFormat As ImageFormat) As Drawing.Image
        Dim img As Drawing.Image = Drawing.Image.FromFile(HostingEnvironment.MapPath(filePath))

        If img IsNot Nothing Then
            ' The loaded image is replaced by the scaled result from ImageHelper, so callers
            ' always work on that returned image.
            img = ImageHelper.GetScaledImage(img, scaleFactor, imageFormat)
        End If

        Return img
    End Function

    #Region "PRIVATE - ImageDraw"
    ''' <summary>
    ''' With no argument the background comes from the Drawing_BgColorMode setting: random color
    ''' when on, transparent when off.
    ''' </summary>
    Public Shared Overloads Function GetImageDraw() As ImageDraw
        Return GetImageDraw(Mode_BgColor)
    End Function

    Public Shared Overloads Function GetImageDraw(withRandomBackgroundColor As Boolean) As ImageDraw
        Return GetImageDraw(If(withRandomBackgroundColor, GetRandomBackgroundColor(), DC.Transparent))
    End Function

    ''' <summary>
    ''' Every canvas is a borderless, full-color PNG rendered with GDI and served through the
    ''' ImageGenerator.axd handler; the caller passes the background color.
    ''' </summary>
    Public Shared Overloads Function GetImageDraw(backGroundColor As Color) As ImageDraw
        Dim nidDrawing As New ImageDraw()

        nidDrawing.BorderWidth = Unit.Pixel(0)
        nidDrawing.ImageFormat = ImageDrawFormat.PNG
        nidDrawing.Monochrome = False
        nidDrawing.RenderingMethod = RenderingMethod.GDI
        nidDrawing.HttpHandlerName = "ImageGenerator.axd"

        ' AutoSize is turned off here, so the canvas size is whatever the caller sets rather than
        ' something computed in this method.
        nidDrawing.Canvas.AutoSize = False
        nidDrawing.Canvas.Fill.ForegroundColor = Color.Transparent
        nidDrawing.Canvas.Fill.BackgroundColor = backGroundColor

        Return nidDrawing
    End Function
    #End Region

    #Region "PRIVATE - Generic Images"

    ''' <summary>
    ''' Overloads without a drawing pass Nothing, so the element is built but not added to any
    ''' canvas.
    ''' </summary>
    Public Shared Overloads Function CreateImageElementFromFile(name As String, fileSrc As String) As DrawingImageElement
        Return CreateImageElementFromFile(name, fileSrc, 0, 0)
    End Function

    Public Shared Overloads Function CreateImageElementFromFile(name As String, fileSrc As String, x As Integer, y As Integer) As DrawingImageElement
        Dim nidDrawing As ImageDraw = Nothing
        Return CreateImageElementFromFile(nidDrawing, name, fileSrc, x, y)
    End Function

    Public Shared Overloads Function CreateImageElementFromFile(ByRef nidDrawing As ImageDraw, name As String, fileSrc As String) As DrawingImageElement
        Return CreateImageElementFromFile(nidDrawing, name, fileSrc, 0, 0)
    End Function

    Public Shared Overloads Function CreateImageElementFromFile(ByRef nidDrawing As ImageDraw, name As String, fileSrc As String, x As Integer, y As Integer) As DrawingImageElement
        ' The existence check runs before GetImage so a missing template fails with a message
        ' naming the app-relative path instead of a FromFile error.
        If (System.IO.File.Exists(HostingEnvironment.MapPath(fileSrc))) Then
            Dim elementImage As DrawingImageElement = CreateImageElement(nidDrawing, name, GetImage(fileSrc), x, y)

            ' Keeps the app-relative path on the element so the template it came from can be seen
            ' later.
            elementImage.SourceFile = fileSrc

            Return elementImage
        Else
            Throw New Exception("Missing image file: " & fileSrc)
        End If
    End Function

    Public Shared Overloads Function CreateImageElement(name As String, img As Drawing.Image) As DrawingImageElement
        Return CreateImageElement(name, img, 0, 0)
    End Function

    Public Shared Overloads Function CreateImageElement(name As String, img As Drawing.Image, x As Integer, y As Integer) As DrawingImageElement
        Dim nidDrawing As ImageDraw = Nothing
        Return CreateImageElement(nidDrawing, name, img, x, y)
    End Function

    Public Shared Overloads Function CreateImageElement(ByRef nidDrawing As ImageDraw, name As String, img As Drawing.Image) As DrawingImageElement
        Return CreateImageElement(nidDrawing, name, img, 0, 0)
    End Function

    ''' <summary>
    ''' Width and height come from the image's own pixel size; callers that need another size, such
    ''' as GetDrawingElement_Line, overwrite them afterwards.
    ''' </summary>
    Public Shared Overloads Function CreateImageElement(ByRef nidDrawing As ImageDraw, name As String, img As Drawing.Image, x As Integer, y As Integer) As DrawingImageElement
        Dim elementImage As New DrawingImageElement

        ' When img is Nothing the returned element is blank (no name, source or size) and is not
        ' added to the drawing, so callers get an object back rather than Nothing.
        If img IsNot Nothing Then
            elementImage.Name = name
            elementImage.Source = ImageSource.Image
            elementImage.SourceImage = img
            elementImage.UseSourceDpi = True
            elementImage.PreserveMetaData = True

            elementImage.Height = img.Height
            elementImage.Width = img.Width

            elementImage.X = x
            elementImage.Y = y

            ' Adding is optional: Nothing here means the caller places the element itself.
            If nidDrawing IsNot Nothing Then nidDrawing.Elements.Add(elementImage)
        End If

        Return elementImage
    End Function


    #End Region

    #Region "PRIVATE - Generic Text"
    Public Shared Overloads Function CreateTextElement(ByRef nidDrawing As ImageDraw, name As String, text As String, fontName As String, fontSize As Single, textAlignment As ContentAlignment, height As Integer, width As Integer) As TextElement
        Return CreateTextElement(nidDrawing, name, text, fontName, fontSize, textAlignment, height, width, 0, 0)
    End Function

    ''' <summary>
    ''' Unlike the image builders, this adds to nidDrawing with no Nothing check, so a drawing must
    ''' be passed.
    ''' </summary>
    Public Shared Overloads Function CreateTextElement(ByRef nidDrawing As ImageDraw, name As String, text As String, fontName As String, fontSize As Single, textAlignment As ContentAlignment, height As Integer, width As Integer, x As Integer, y As Integer) As TextElement
        Dim elementText As New TextElement()

        elementText.Name = name
        ' AutoSize is off, so the text box keeps exactly the given width and height.
        elementText.AutoSize = False
        elementText.Font.Name = fontName
        elementText.Font.Size = fontSize
        elementText.TextAlignment = textAlignment

        elementText.Width = width
        elementText.Height = height
        elementText.X = x
        elementText.Y = y
        elementText.Text = text

        'Add to drawing
        nidDrawing.Elements.Add(elementText)

        Return elementText
    End Function

    ''' <summary>
    ''' Uses the drawing's standard Arial font; the scaleFactor argument is not used in the body, so
    ''' font size and box size must already be scaled by the caller.
    ''' </summary>
    Public Shared Overloads Function CreateStandardTextElement(ByRef nidDrawing As ImageDraw, scaleFactor As Double, name As String, text As String, fontSize As Single, textAlignment As ContentAlignment, height As Integer, width As Integer) As TextElement
        Return CreateTextElement(nidDrawing, name, text, DRAWING_TEXT_FONTNAME, fontSize, textAlignment, height, width)
    End Function

    Public Shared Overloads Function CreateBoxElement(ByRef nidDrawing As ImageDraw, name As String, borderColor As Color, borderWidth As Integer, text As String, fontName As String, fontSize As Single, textAlignment As ContentAlignment, height As Integer, width As Integer) As RectangleShapeElement
        Return CreateBoxElement(nidDrawing, name, borderColor, borderWidth, text, fontName, fontSize, textAlignment, height, width, 0, 0)
    End Function

    ''' <summary>
    ''' Passes zero for both text paddings, so text starts at the box's top-left inner edge.
    ''' </summary>
    Public Shared Overloads Function CreateBoxElement(ByRef nidDrawing As ImageDraw, name As String, borderColor As Color, borderWidth As Integer, text As String, fontName As String, fontSize As Single, textAlignment As ContentAlignment, height As Integer, width As Integer, x As Integer, y As Integer) As RectangleShapeElement
        Return CreateBoxElement(nidDrawing, name, borderColor, borderWidth, text, fontName, fontSize, textAlignment, height, width, 0, 0, x, y)
    End Function


    ''' <summary>
    ''' Like CreateTextElement, this adds to nidDrawing unconditionally, so a drawing is required.
    ''' </summary>
    Public Shared Overloads Function CreateBoxElement(ByRef nidDrawing As ImageDraw, name As String, borderColor As Color, borderWidth As Integer, text As String, fontName As String, fontSize As Single, textAlignment As ContentAlignment, height As Integer, width As Integer, paddingTop As Integer, paddingLeft As Integer, x As Integer, y As Integer) As RectangleShapeElement
        Dim elementBox As New RectangleShapeElement()

        'Modify the properties 
        elementBox.Name = name
        elementBox.StrokeWidth = borderWidth
        elementBox.StrokeFill.BackgroundColor = borderColor
        elementBox.Font.Name = fontName
        ' A font size of zero or less leaves the element's default font size in place instead of
        ' setting an invalid size.
        If fontSize > 0 Then elementBox.Font.Size = fontSize
        elementBox.TextAlignment = textAlignment
        elementBox.Width = width
        elementBox.Height = height
        elementBox.X = x
        elementBox.Y = y
        elementBox.Text = text
        elementBox.TextPadding.Top = paddingTop
        elementBox.TextPadding.Left = paddingLeft

        'Add to drawing
        nidDrawing.Elements.Add(elementBox)

        Return elementBox
    End Function


    ''' <summary>
    ''' Black border 6 * scaleFactor thick and top and left text padding 9 * scaleFactor, placed at
    ''' 0,0. With Option Strict Off these Doubles narrow implicitly to Integer with
    ''' round-half-to-even, e.g. scale 0.5 gives border 3 and padding 4.5, which becomes 4.
    ''' </summary>
    Public Shared Overloads Function CreateStandardBoxElement(ByRef nidDrawing As ImageDraw, scaleFactor As Double, name As String, text As String, fontSize As Integer, height As Integer, width As Integer) As RectangleShapeElement
        Return CreateBoxElement(nidDrawing, name, DC.Black, scaleFactor * DRAWING_BOX_BORDER_THICKNESS, text, DRAWING_TEXT_FONTNAME, fontSize, ContentAlignment.TopLeft, height, width, scaleFactor * DRAWING_BOX_PADDING, scaleFactor * DRAWING_BOX_PADDING, 0, 0)
    End Function

    #End Region

    #Region "PRIVATE - Generic Lines"
    Public Shared Overloads Function CreateLineElement(ByRef nidDrawing As ImageDraw, name As String, orientation As LineOrientation, lineColor As Color, strokeWidth As Integer, length As Integer) As LineShapeElement
        Return CreateLineElement(nidDrawing, name, orientation, lineColor, strokeWidth, length, 0, 0)
    End Function

    ''' <summary>
    ''' The line's box is sized from its orientation: the length runs along the line and the stroke
    ''' width across it, e.g. horizontal with length 500 and stroke 3 gives a 500 by 3 element.
    ''' </summary>
    Public Shared Overloads Function CreateLineElement(ByRef nidDrawing As ImageDraw, name As String, orientation As LineOrientation, lineColor As Color, strokeWidth As Integer, length As Integer, x As Integer, y As Integer) As LineShapeElement
        Dim elementLine As New LineShapeElement()

        'Modify the properties 
        elementLine.Name = name
        elementLine.Orientation = orientation
        elementLine.StrokeWidth = strokeWidth
        elementLine.StrokeFill.BackgroundColor = lineColor
        elementLine.Width = If(orientation = LineOrientation.Horizontal, length, strokeWidth)
        elementLine.Height = If(orientation = LineOrientation.Vertical, length, strokeWidth)
        elementLine.X = x
        elementLine.Y = y
        ' Antialiasing is switched off, so the stroke is drawn with hard pixel edges.
        elementLine.StrokeAntialias = False

        'Add to drawing
        nidDrawing.Elements.Add(elementLine)

        Return elementLine
    End Function

    ''' <summary>
    ''' Standard lines are black and use the box border thickness, so they match the borders from
    ''' CreateStandardBoxElement at the same scale.
    ''' </summary>
    Public Shared Overloads Function CreateStandardLineElement(ByRef nidDrawing As ImageDraw, scaleFactor As Double, name As String, orientation As LineOrientation, length As Integer) As LineShapeElement
        Return CreateLineElement(nidDrawing, name, orientation, DC.Black, scaleFactor * DRAWING_BOX_BORDER_THICKNESS, length)
    End Function
    #End Region

    #Region "PRIVATE - Drawing Elements"

    ''' <summary>
    ''' Draws a line from a PNG template instead of a vector shape; the short overloads default to
    ''' position 0,0 and to no drawing.
    ''' </summary>
    Private Shared Overloads Function GetDrawingElement_Line(name As String, scaleFactor As Double, orientation As LineOrientation, length As Integer) As DrawingImageElement
        Dim nidDrawing As ImageDraw = Nothing
        Return GetDrawingElement_Line(nidDrawing, name, scaleFactor, orientation, length, 0, 0)
    End Function

    Private Shared Overloads Function GetDrawingElement_Line(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, orientation As LineOrientation, length As Integer) As DrawingImageElement
        Return GetDrawingElement_Line(nidDrawing, name, scaleFactor, orientation, length, 0, 0)
    End Function

    Private Shared Overloads Function GetDrawingElement_Line(name As String, scaleFactor As Double, orientation As LineOrientation, length As Integer, x As Integer, y As Integer) As DrawingImageElement
        Dim nidDrawing As ImageDraw = Nothing
        Return GetDrawingElement_Line(nidDrawing, name, scaleFactor, orientation, length, x, y)
    End Function

    Private Shared Overloads Function GetDrawingElement_Line(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, orientation As LineOrientation, length As Integer, x As Integer, y As Integer) As DrawingImageElement
        Dim basePath As String = FILEPATH_TEMPLATES & "misc/"
        Dim filePath As String = basePath & "line_horizontal.png"

        Dim elementLine As DrawingImageElement = CreateImageElementFromFile(nidDrawing, name, filePath, x, y)
        ' The single horizontal template is turned 90 degrees clockwise for vertical lines; the
        ' element's width and height were set from the unrotated image, so they are reset just
        ' below.
        If orientation = LineOrientation.Vertical Then elementLine.SourceImage.RotateFlip(RotateFlipType.Rotate90FlipNone)

        ' The length is used as given along the line, while thickness is the template's own size
        ' across the line times scaleFactor. E.g. a rotated template 4 wide with scale 0.5 and
        ' length 600 gives width Math.Round(2.0) = 2 and height 600; Math.Round rounds halves to
        ' even, so 2.5 becomes 2.
        elementLine.Height = If(orientation = LineOrientation.Vertical, length, Math.Round(scaleFactor * elementLine.SourceImage.Height))
        elementLine.Width = If(orientation = LineOrientation.Vertical, Math.Round(scaleFactor * elementLine.SourceImage.Width), length)

        Return elementLine
    End Function

    Private Shared Overloads Function GetDrawingElement_Arrow(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, orientation As ArrowOrientation) As DrawingImageElement
        Return GetDrawingElement_Arrow(nidDrawing, name, scaleFactor, orientation, 0, 0)
    End Function

    ''' <summary>
    ''' Starts from one left-pointing arrow template and derives the other directions by mirroring
    ''' or rotation.
    ''' </summary>
    Private Shared Overloads Function GetDrawingElement_Arrow(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, orientation As ArrowOrientation, x As Integer, y As Integer) As DrawingImageElement
        Dim basePath As String = FILEPATH_TEMPLATES & "misc/"
        Dim filePath As String = basePath & "arrow_left.png"

        Dim img As Drawing.Image = GetImage(filePath)

        If orientation <> ArrowOrientation.Left Then
            ' Right mirrors the image across the vertical axis, Up rotates it 90 degrees clockwise
            ' and Down 270 degrees; any other value leaves it unchanged.
            img.RotateFlip(If(orientation = ArrowOrientation.Right, RotateFlipType.RotateNoneFlipX,
                           If(orientation = ArrowOrientation.Up, RotateFlipType.Rotate90FlipNone,
                           If(orientation = ArrowOrientation.Down, RotateFlipType.Rotate270FlipNone, RotateFlipType.RotateNoneFlipNone))))
        End If

        ' Scaling comes after rotation, so the scale factor applies to the final orientation. The
        ' image was already passed through the scaler at 1.0 by GetImage, and this second call
        ' applies the real factor.
        img = ImageHelper.GetScaledImage(img, scaleFactor, ImageFormat.Png)

        Dim elementLine As DrawingImageElement = CreateImageElement(nidDrawing, name, img, x, y)

        Return elementLine
    End Function

    Private Shared Overloads Function GetDrawingElement_Label(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, orientation As LineOrientation, labelName As String) As DrawingImageElement
        Return GetDrawingElement_Label(nidDrawing, name, scaleFactor, orientation, labelName, 0, 0)
    End Function

    ''' <summary>
    ''' Labels are pre-rendered text images named after labelName under the text template folder,
    ''' not live text elements.
    ''' </summary>
    Private Shared Overloads Function GetDrawingElement_Label(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, orientation As LineOrientation, labelName As String, x As Integer, y As Integer) As DrawingImageElement
        ' An empty or Nothing labelName is not an error: the method returns Nothing and adds
        ' nothing, so callers must allow for a missing element.
        If Not String.IsNullOrEmpty(labelName) Then
            Dim basePath As String = FILEPATH_TEMPLATES & "text/"
            Dim filePath As String = basePath & labelName & ".png"

            If System.IO.File.Exists(HostingEnvironment.MapPath(filePath)) Then
                Dim img As Drawing.Image = GetImage(filePath)

                If orientation = LineOrientation.Vertical Then
                    ' Vertical labels are turned 90 degrees clockwise before scaling, the same way
                    ' vertical lines and upward arrows are.
                    img.RotateFlip(RotateFlipType.Rotate90FlipNone)
                End If

                img = ImageHelper.GetScaledImage(img, scaleFactor, ImageFormat.Png)

                Dim elementText As DrawingImageElement = CreateImageElement(nidDrawing, name, img, x, y)
                Return elementText
            Else
                ' A label name with no matching file throws instead of quietly leaving the label
                ' out, unlike an empty name.
                Throw New Exception("Missing Label image file: " & filePath)
            End If

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Every horizontal dimension overload ends in one of the two full overloads that wrap the
    ''' image from GetImage_Dimension_Horizontal in an element. Overloads with one endline length
    ''' use it for both ends, and those without alwaysShowArrows pass False.
    ''' </summary>
    Private Shared Overloads Function GetDrawingElement_Dimension_Horizontal(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, length As Integer, dimensionEndlineLength As Integer, dimensionLineOffset As Integer, dimensionLabelFileName As String) As DrawingImageElement
        Return GetDrawingElement_Dimension_Horizontal(nidDrawing, name, scaleFactor, length, dimensionEndlineLength, dimensionLineOffset, dimensionLabelFileName, 0, 0)
    End Function

    ''' <summary>
    ''' Passes 0,0 as position; the one endline length is passed twice, for the left and the right
    ''' end.
    ''' </summary>
    Private Shared Overloads Function GetDrawingElement_Dimension_Horizontal(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, length As Integer, alwaysShowArrows As Boolean, dimensionEndlineLength As Integer, dimensionLineOffset As Integer, dimensionLabelFileName As String) As DrawingImageElement
        Return GetDrawingElement_Dimension_Horizontal(nidDrawing, name, scaleFactor, length, alwaysShowArrows, dimensionEndlineLength, dimensionEndlineLength, dimensionLineOffset, dimensionLabelFileName, 0, 0)
    End Function

    ''' <summary>
    ''' Separate left and right endline lengths allow the two ends of the dimension to differ;
    ''' alwaysShowArrows is fixed to False.
    ''' </summary>
    Private Shared Overloads Function GetDrawingElement_Dimension_Horizontal(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, length As Integer, leftEndlineLength As Integer, rightEndLineLength As Integer, dimensionLineOffset As Integer, dimensionLabelFileName As String) As DrawingImageElement
        Return GetDrawingElement_Dimension_Horizontal(nidDrawing, name, scaleFactor, length, False, leftEndlineLength, rightEndLineLength, dimensionLineOffset, dimensionLabelFileName, 0, 0)
    End Function

    ''' <summary>
    ''' Calls GetImage_Dimension_Horizontal directly with alwaysShowArrows False, matching the full
    ''' overload below with that flag set.
    ''' </summary>
    Private Shared Overloads Function GetDrawingElement_Dimension_Horizontal(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, length As Integer, leftEndlineLength As Integer, rightEndLineLength As Integer, dimensionLineOffset As Integer, dimensionLabelFileName As String, x As Integer, y As Integer) As DrawingImageElement
        Return CreateImageElement(nidDrawing, name, GetImage_Dimension_Horizontal(scaleFactor, length, False, leftEndlineLength, rightEndLineLength, dimensionLineOffset, dimensionLabelFileName), x, y)
    End Function

    ''' <summary>
    ''' Same as the first overload but with a position; passes alwaysShowArrows False and the
    ''' endline length for both ends.
    ''' </summary>
    Private Shared Overloads Function GetDrawingElement_Dimension_Horizontal(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, length As Integer, dimensionEndlineLength As Integer, dimensionLineOffset As Integer, dimensionLabelFileName As String, x As Integer, y As Integer) As DrawingImageElement
        Return GetDrawingElement_Dimension_Horizontal(nidDrawing, name, scaleFactor, length, False, dimensionEndlineLength, dimensionEndlineLength, dimensionLineOffset, dimensionLabelFileName, x, y)
    End Function

    Private Shared Overloads Function GetDrawingElement_Dimension_Horizontal(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, length As Integer, alwaysShowArrows As Boolean, leftEndlineLength As Integer, rightEndLineLength As Integer, dimensionLineOffset As Integer, dimensionLabelFileName As String) As DrawingImageElement
        Return GetDrawingElement_Dimension_Horizontal(nidDrawing, name, scaleFactor, length, alwaysShowArrows, leftEndlineLength, rightEndLineLength, dimensionLineOffset, dimensionLabelFileName, 0, 0)
    End Function

    ''' <summary>
    ''' Builds the dimension image and wraps it with CreateImageElement, so the element takes that
    ''' image's pixel size and is added to nidDrawing only when one is given.
    ''' </summary>
    Private Shared Overloads Function GetDrawingElement_Dimension_Horizontal(ByRef nidDrawing As ImageDraw, name As String, scaleFactor As Double, length As Integer, alwaysShowArrows As Boolean, leftEndlineLength As Integer, rightEndLineLength As Integer, dimensionLineOffset As Integer, dimensionLabelFileName As String, x As Integer, y As Integer) As DrawingImageElement
        Return CreateImageElement(nidDrawing, name, GetImage_Dimension_Horizontal(scaleFactor, length, alwaysShowArrows, leftEndlineLength, rightEndLineLength, dimensionLineOffset, dimensionLabelFileName), x, y)
    End Function
    #End Region

    #End Region
End Class
End Namespace
