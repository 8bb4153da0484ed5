' Renders assembly drawings into images and into a landscape PDF. The element helpers build
' dimension graphics (a labelled horizontal dimension with arrows, side lines and end lines, or a
' bare arrow pair spanning a length) on ImageDraw canvases, then save each canvas to a stream and
' reload it as a System.Drawing image. GetDrawingImage merges a list of elements: it orders them
' by depth, adds their sizes, aligns them on a shared center line and applies padding and trim.
' GenerateDrawingPDF_Assembly builds the page template first, because the template's blank area
' sets where the tag-number images and the assembly drawing go. It then writes each rendered page
' onto its own 11 x 8.5 inch PdfSharp page.
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Neodynamic.WebControls.ImageDraw
Imports Shenker.Library
Imports Shenker.Library.Utilities
Imports System.Configuration
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Web.Hosting
Imports Telerik.Windows.Zip
Imports Telerik.Windows.Zip.Extensions
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Services
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.Enums
Imports Shenker.Library.Auditing
Imports LANDAVEL.Apps.Common.Core.Engineering.Specification

Namespace Core.Engineering
Partial Public NotInheritable Class DrawingHelper
#Region " Element Level Drawings "

#Region " Dimensions "
   ''' <summary>
   ''' Builds a dimension image whose width is always length. An optional label is centred at the
   ''' top, with dimension lines on each side of it or one full-length line. Arrows go at the ends
   ''' that have end lines or when alwaysShowArrows is set. Vertical end lines hang down from the
   ''' dimension line. The canvas height starts as the label height, or as the first arrow's height
   ''' when there is no label, and then grows to fit the end lines.
   ''' </summary>
   Private Shared Function GetImage_Dimension_Horizontal(scaleFactor As Double, length As Integer,
                                                            alwaysShowArrows As Boolean, leftEndlineLength As Integer, rightEndlineLength As Integer,
                                                            dimensionLineOffset As Double,
                                                            dimensionLabelFileName As String) As Image

      Dim nidDrawing As ImageDraw = GetImageDraw()
      Dim canvasHeight As Integer = 0
      Dim canvasWidth As Integer = length
      Dim leftlineHeight As Integer = 0
      Dim labelWidth As Integer = 0
      Dim elements As List(Of DrawingImageElement) = New List(Of DrawingImageElement)
      Dim dienLabel As DrawingImageElement = Nothing
      Dim labelHeight As Integer = 0
      Dim dimensionLineY As Integer = 0

      'Get Dimension label
      If Not String.IsNullOrEmpty(dimensionLabelFileName) Then
         ' The element name is "Dim_" plus the label file name; its position is set right after.
         dienLabel = GetDrawingElement_Label(nidDrawing, "Dim_" & dimensionLabelFileName, scaleFactor, LineOrientation.Horizontal,
                                             dimensionLabelFileName, 0, 0)

         If Not dienLabel Is Nothing Then
            labelWidth = dienLabel.Width
            canvasHeight = dienLabel.Height
            ' Centring example: length 300 and label width 100 give X = 100. The dimension line
            ' starts at half the label height.
            dienLabel.X = (length - labelWidth) / 2
            dienLabel.Y = 0
            elements.Add(dienLabel)

            ' Assigning a Double quotient to an Integer rounds to the nearest value, with halves
            ' going to the even number.
            dimensionLineY = canvasHeight / 2
            labelHeight = dienLabel.Height
         End If
      End If

      'find largest endline length
      Dim dienEndline_Left,
      dienEndline_Right As DrawingImageElement
      Dim streamNID As MemoryStream

      'Always show arrows if specified
      If leftEndlineLength > 0 Or alwaysShowArrows Then
         Dim dienLeftArrow As DrawingImageElement = GetDrawingElement_Arrow(nidDrawing, "arrow_left", scaleFactor, ArrowOrientation.Left)
         dienLeftArrow.X = 0
         ' With a label, the arrow's middle lines up with the canvas middle. For example, canvas
         ' 40 and arrow 10 give Y = 20 - 5 = 15. Without a label, canvasHeight is still 0, so Y =
         ' 0 and the arrow's height becomes the canvas height.
         dienLeftArrow.Y = Math.Round(canvasHeight / 2) - (If(canvasHeight > 0, Math.Round(dienLeftArrow.Height / 2), 0))
         elements.Add(dienLeftArrow)

         ' Only the first arrow placed sets the height, and only when no label set it already.
         If canvasHeight = 0 Then
            canvasHeight = dienLeftArrow.Height
         End If
      End If

      If rightEndlineLength > 0 Or alwaysShowArrows Then
         Dim dienRightArrow As DrawingImageElement = GetDrawingElement_Arrow(nidDrawing, "arrow_left", scaleFactor, ArrowOrientation.Right)
         ' The right edge of this arrow meets the right edge of the canvas at length.
         dienRightArrow.X = length - dienRightArrow.Width
         dienRightArrow.Y = Math.Round(canvasHeight / 2) - (If(canvasHeight > 0, Math.Round(dienRightArrow.Height / 2), 0))
         elements.Add(dienRightArrow)

         If canvasHeight = 0 Then
            canvasHeight = dienRightArrow.Height
         End If
      End If

      If Not dienLabel Is Nothing Then
         ' At scale 1 this is 37.5, stored as 38 by round-half-to-even.
         Dim defaultPadding As Integer = 37.5 * scaleFactor
         ' Each side line fills half of what is left after the label and both paddings. For
         ' example, length 300 and label 100 at scale 1 give (300 - 176) / 2 = 62. If the label
         ' and paddings fill the whole length, this is 0 or less and no side lines are drawn.
         Dim leftRightSpace As Integer = (length - (labelWidth + (2 * defaultPadding))) / 2
         If leftRightSpace > 0 Then
            Dim dienLeftDimLine As DrawingImageElement = GetDrawingElement_Line(nidDrawing, "dimension_line_left", scaleFactor, LineOrientation.Horizontal, leftRightSpace)
            leftlineHeight = dienLeftDimLine.Height
            dienLeftDimLine.X = 0
            ' The line is centred vertically on the canvas. dimensionLineY then records its top,
            ' which is where the end lines start.
            dienLeftDimLine.Y = (canvasHeight - leftlineHeight) / 2
            elements.Add(dienLeftDimLine)
            dimensionLineY = dienLeftDimLine.Y

            ' The right line reuses the left line's actual width, so both sides match and mirror
            ' each other around the label.
            Dim dienRightDimLine As DrawingImageElement = GetDrawingElement_Line(nidDrawing, "dimension_line_right", scaleFactor, LineOrientation.Horizontal, dienLeftDimLine.Width)
            dienRightDimLine.X = length - dienLeftDimLine.Width
            dienRightDimLine.Y = dienLeftDimLine.Y
            elements.Add(dienRightDimLine)
         End If
      Else
         'no dimension label
         Dim dienDimensionLine As DrawingImageElement = GetDrawingElement_Line(nidDrawing, "dimension_line", scaleFactor, LineOrientation.Horizontal, length)
         ' Without a label there is one line across the full length. canvasHeight here is an arrow
         ' height, or 0 when no arrows were drawn.
         leftlineHeight = dienDimensionLine.Height
         dienDimensionLine.X = 0
         dienDimensionLine.Y = (canvasHeight - leftlineHeight) / 2
         elements.Add(dienDimensionLine)
         dimensionLineY = dienDimensionLine.Y
      End If

      dienEndline_Left = Nothing
      ' End lines run down from the dimension line for their given length.
      If leftEndlineLength > 0 Then
         dienEndline_Left = GetDrawingElement_Line(nidDrawing, "endline_left", scaleFactor, LineOrientation.Vertical, leftEndlineLength)
         dienEndline_Left.X = 0
         dienEndline_Left.Y = dimensionLineY
      End If

      dienEndline_Right = Nothing
      If rightEndlineLength > 0 Then
         dienEndline_Right = GetDrawingElement_Line(nidDrawing, "endline_right", scaleFactor, LineOrientation.Vertical, rightEndlineLength)
         ' This keeps the right end line flush with the canvas's right edge.
         dienEndline_Right.X = length - dienEndline_Right.Width
         dienEndline_Right.Y = dimensionLineY
      End If

      If (leftEndlineLength > 0 Or rightEndlineLength > 0) Then
         'Extend the length to include the end lines

         Dim maxEndlineHeight As Integer =
             If(leftEndlineLength > rightEndlineLength, leftEndlineLength, rightEndlineLength)

         'If Dimension line is at the bottom of the endlines, then 
         'extend the canvass to include the dimension line.
         canvasHeight += maxEndlineHeight

         'if endline length is more than dimension line position from 
         'top of dimension, then the endline is longer than the image,
         'so subtract the endline from total image length
         If (maxEndlineHeight > (dimensionLineY + leftlineHeight)) And (maxEndlineHeight > labelHeight) Then
            canvasHeight -= (dimensionLineY + leftlineHeight)
         End If

         ' A positive offset shortens the canvas and lifts both end lines by the same amount. The
         ' Integer canvas height takes the rounded result.
         If dimensionLineOffset > 0 Then
            'If offset specified, subtract the offset from 
            'total image length
            canvasHeight -= dimensionLineOffset

            'move the Y position of both of the endlines up if the dimension line offset specified
            If Not dienEndline_Left Is Nothing Then dienEndline_Left.Y -= dimensionLineOffset
            If Not dienEndline_Right Is Nothing Then dienEndline_Right.Y -= dimensionLineOffset
         End If
      End If

      ' The width is always the requested length, whatever the label or arrow sizes.
      nidDrawing.Canvas.Height = canvasHeight
      nidDrawing.Canvas.Width = canvasWidth
      streamNID = New MemoryStream
      nidDrawing.Save(streamNID)
      ' The stream is not disposed here, because GDI+ needs the source stream for the life of an
      ' Image loaded from it.
      Return Image.FromStream(streamNID)
   End Function

   ''' <summary>
   ''' Wraps the outer-dimension image in an element at the origin.
   ''' </summary>
   Private Shared Function GetDrawingElement_Dimension_Outer(ByRef nidDrawing As ImageDraw,
                                                            name As String,
                                                            scaleFactor As Double,
                                                            orientation As Orientations,
                                                            length As Integer) As DrawingImageElement

      Return CreateImageElement(nidDrawing, name, GetImage_Dimension_Outer(scaleFactor, orientation, length), 0, 0)

   End Function
   ''' <summary>
   ''' Same as the overload above, but places the element at x, y.
   ''' </summary>
   Private Shared Function GetDrawingElement_Dimension_Outer(ByRef nidDrawing As ImageDraw,
                                                            name As String,
                                                            scaleFactor As Double,
                                                            orientation As Orientations,
                                                            length As Integer,
                                                            x As Integer,
                                                             y As Integer) As DrawingImageElement

      Return CreateImageElement(nidDrawing, name, GetImage_Dimension_Outer(scaleFactor, orientation, length), x, y)
   End Function

   ''' <summary>
   ''' Builds two arrows separated by a gap of length. Horizontal example: arrows 10 wide and length
   ''' 50 put the right arrow at X 60 on a canvas 70 wide. Any orientation other than the two
   ''' handled leaves the canvas at 0 x 0.
   ''' </summary>
   Private Shared Function GetImage_Dimension_Outer(scaleFactor As Double,
                                                          orientation As Orientations,
                                                          length As Integer) As Image

      Dim nidDrawing As ImageDraw = GetImageDraw()
      Dim canvasHeight As Integer = 0
      Dim canvasWidth As Integer = 0
      Dim streamNID As MemoryStream


      If orientation = Orientations.Horizontal Then
         'Horizontal dimension 
         Dim dienLeftArrow As DrawingImageElement = GetDrawingElement_Arrow(nidDrawing, "arrow_left", scaleFactor, ArrowOrientation.Left)
         Dim dienRightArrow As DrawingImageElement = GetDrawingElement_Arrow(nidDrawing, "arrow_right", scaleFactor, ArrowOrientation.Right)
         ' The right arrow sits length past the left one; when length equals the arrow width, it
         ' moves 1 pixel left.
         dienRightArrow.X += dienLeftArrow.Width + length + If(length = dienRightArrow.Width, -1, 0)

         canvasHeight = dienRightArrow.Height
         canvasWidth += dienRightArrow.Width + dienLeftArrow.Width + length

      ElseIf orientation = Orientations.Vertical Then
         'Vertical dimension
         Dim dienTopArrow As DrawingImageElement = GetDrawingElement_Arrow(nidDrawing, "arrow_top", scaleFactor, ArrowOrientation.Down)
         Dim dienBottomArrow As DrawingImageElement = GetDrawingElement_Arrow(nidDrawing, "arrow_bottom", scaleFactor, ArrowOrientation.Up)
         ' Vertical example: arrows 10 high and length 50 move the bottom arrow to Y 60, and the
         ' canvas becomes 70 high. The top arrow stays at Y 0.
         dienBottomArrow.Y += length + dienBottomArrow.Height

         canvasHeight += dienTopArrow.Height + dienBottomArrow.Height + length
         canvasWidth = dienTopArrow.Width
      End If

      nidDrawing.Canvas.Height = canvasHeight
      nidDrawing.Canvas.Width = canvasWidth
      streamNID = New MemoryStream
      nidDrawing.Save(streamNID)
      Return Image.FromStream(streamNID)
   End Function

   ''' <summary>
   ''' Passes new Padding values for both padding and trim to the full overload.
   ''' </summary>
   Private Shared Function GetDrawingImage(ByRef nidDrawing As ImageDraw,
                                           elements As List(Of DrawingImageElement),
                                           ByRef canvasHeight As Integer,
                                           ByRef canvasWidth As Integer,
                                           ByRef centerLineY As Integer,
                                            tempImageFilename As String) As Image

      Return GetDrawingImage(nidDrawing, elements, canvasHeight, canvasWidth, centerLineY, New Padding, New Padding, tempImageFilename)
   End Function
   ''' <summary>
   ''' Passes a new Padding for trim only.
   ''' </summary>
   Private Shared Function GetDrawingImage(ByRef nidDrawing As ImageDraw,
                                           elements As List(Of DrawingImageElement),
                                           ByRef canvasHeight As Integer,
                                           ByRef canvasWidth As Integer,
                                           ByRef centerLineY As Integer,
                                           padding As Padding,
                                           tempImageFilename As String) As Image

      Return GetDrawingImage(nidDrawing, elements, canvasHeight, canvasWidth, centerLineY, padding, New Padding, tempImageFilename)

   End Function
   ''' <summary>
   ''' Merges the elements into one image. canvasHeight and canvasWidth are in/out: the height
   ''' becomes the tallest element or the incoming value, whichever is larger. The width adds every
   ''' element's width that is not excluded, on top of the incoming value, so elements are treated
   ''' as laid side by side. centerLineY is returned as the shared vertical alignment line. An empty
   ''' list returns Nothing and leaves the ByRef values unchanged.
   ''' </summary>
   Private Shared Function GetDrawingImage(ByRef nidDrawing As ImageDraw,
                                           elements As List(Of DrawingImageElement),
                                           ByRef canvasHeight As Integer,
                                           ByRef canvasWidth As Integer,
                                           ByRef centerLineY As Integer,
                                           padding As Padding,
                                           trim As Padding,
                                           tempImageFilename As String) As Image

      Dim streamNID As MemoryStream
      Dim image_element As Image = Nothing


      If elements.Count > 0 Then
         ' The tick count only serves as the file name for the debug copy below.
         If String.IsNullOrEmpty(tempImageFilename) Then tempImageFilename = Now.Ticks

         'sort by depth to draw in appropriate order
         elements.Sort(Function(x, y) x.Depth.CompareTo(y.Depth))

         'draw the object using the elements
         centerLineY = 0
         ' Null entries are skipped in both passes and add nothing to the size.
         For Each element As DrawingImageElement In elements
            If Not element Is Nothing Then
               canvasHeight = If(element.Height > canvasHeight, element.Height, canvasHeight)
               canvasWidth += If(element.ExcludeFromOverallWidth, 0, element.Width)

               ' VerticalCenterLine equal to Integer.MaxValue means the element has no center
               ' line. Whenever an element does not raise the current value, it falls back to half
               ' the current canvas height. For example, centers 20 and then 15 with canvas height
               ' 50 end at 25.
               If element.VerticalCenterLine <> Integer.MaxValue And element.VerticalCenterLine > centerLineY Then
                  centerLineY = element.VerticalCenterLine
               Else
                  centerLineY = canvasHeight / 2
               End If

               ' Padding moves elements down or right, and the trim difference moves them the
               ' other way. For example, padding top 10 with trim top 4 and bottom 2 adds 8 to Y.
               element.Y += (padding.Top - (trim.Top - trim.Bottom))
               element.X += (padding.Left - (trim.Left - trim.Right))

               nidDrawing.Elements.Add(element)
            End If
         Next

         'After all have been added, move elements around the center line
         For Each element As DrawingImageElement In elements
            If Not element Is Nothing Then
               ' Second pass, once the final center line is known: an element whose center line is
               ' above it moves down by the difference. For example, shared 30 and element 20 add
               ' 10 to Y. Elements without a center line (MaxValue) never move.
               element.Y += If(centerLineY > element.VerticalCenterLine, centerLineY - element.VerticalCenterLine, 0)
            End If
         Next

         '***Make sure this is done after all the calculations are done in getting the canvas & element placement
         'Add padding set in the input
         canvasHeight += padding.Top + padding.Bottom - (trim.Top + trim.Bottom)
         ' Padding is added and trim removed only after all placement, so the element sums above
         ' stay unpadded.
         canvasWidth += padding.Left + padding.Right - (trim.Left + trim.Right)
         ' The center line moves with the top padding and top trim, in the same way the elements
         ' did.
         centerLineY += padding.Top - padding.Bottom - (trim.Top - trim.Bottom)

         nidDrawing.Canvas.Height = canvasHeight
         nidDrawing.Canvas.Width = canvasWidth
         streamNID = New MemoryStream
         ' In debug mode, a copy is also written under the app-relative DataTempStoragePath
         ' setting.
         If Mode_Debug Then nidDrawing.Save(HostingEnvironment.MapPath("~" & ConfigurationManager.AppSettings("DataTempStoragePath") & tempImageFilename & ".png"))
         nidDrawing.Save(streamNID)
         image_element = Image.FromStream(streamNID)
      End If

      ' Returns Nothing when the list was empty.
      Return image_element
   End Function
#End Region

#End Region

#Region " Assembly Level Drawings "
#Region " Full Assembly "

   ''' <summary>
   ''' Builds the PDF: one page per tag-number image, or a single page when there are no tags. The
   ''' template is rendered once and reused on every page. The assembly drawing goes only on page 1.
   ''' When saveToTemp is set, the document is also written to the temp storage path before it is
   ''' returned.
   ''' </summary>
   Public Shared Function GenerateDrawingPDF_Assembly(ByVal dwg As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.AssemblyDrawing, saveToTemp As Boolean, ByRef result As ActionResult, user As Shenker.Library.GenericObject) As PdfDocument
      Dim asm As Assembly = dwg.Assembly
      Dim tnDict As Dictionary(Of String, List(Of String)) = asm.TagNumbers

      'Create PDF to hold the drawings
      Dim pdf As New PdfDocument()
      ' The title and subject carry the assembly Id; the author is the name of the user passed in.
      pdf.Info.Title = "LANDAVEL Drawing (" & dwg.Assembly.Id & ")"
      pdf.Info.Author = user.Name
      pdf.Info.Subject = "LANDAVEL Drawing (" & dwg.Assembly.Id & ")"

      ' PDF user space has 72 points per inch, so 72 x 11 = 792 by 72 x 8.5 = 612 points covers
      ' the whole page.
      Dim dpi As Integer = 72
      Dim scaleFactor As Double = 1


      Dim pdfName As String = "jmsdwg_" & dwg.Assembly.Id
      ' Matches the template's 6-pixel border padding at scale 1.
      Dim pageBorderPadding As Double = Math.Round(scaleFactor * 6)

      'Get page template
      Dim templateBlankArea As Rectangle
      ' The template is rendered at scale 1 and then scaled. The blank area is scaled by the same
      ' factor below, so it stays in the scaled template's coordinates.
      Dim pageTemplateImg As Image = GetImage_Assembly_PageTemplate(1, dwg, templateBlankArea)
      pageTemplateImg = ImageHelper.GetScaledImage(pageTemplateImg, scaleFactor, ImageFormat.Png)

      Dim scaledBlankArea As Rectangle = templateBlankArea
      If Not scaleFactor = 1 Then scaledBlankArea = Rectangle.FromLTRB(scaleFactor * templateBlankArea.Left,
                                                                                         scaleFactor * templateBlankArea.Top,
                                                                                         scaleFactor * templateBlankArea.Right,
                                                                                         scaleFactor * templateBlankArea.Bottom)

      'get tag number images
      Dim pageCount As Integer = 1
      ' The list only decides whether tag-number images are generated at all.
      Dim tagsList As List(Of String) = asm.TagNumbersList(True)

      Dim listTNImgs As List(Of Image) = New List(Of Image)
      Dim tnImgsHeight As Integer = 0
      If tagsList.Count > 0 Then

         ' The renderer returns one image per page and passes their height back through
         ' tnImgsHeight. An empty list gives zero pages.
         listTNImgs = GetImage_Assembly_TagNumbers(1, asm, templateBlankArea, tnImgsHeight)
         pageCount = listTNImgs.Count
         ' The tag height is scaled to match the scaled page.
         tnImgsHeight = Math.Round(scaleFactor * tnImgsHeight)
      End If

      For i As Integer = 1 To pageCount

         'Main image for the page
         Dim nidDrawing As ImageDraw = GetImageDraw(Color.Transparent)
         ' Each page starts from the template on a transparent canvas of the same size.
         Dim pageImg As DrawingImageElement = CreateImageElement(nidDrawing,
                                                                 "pageImg_" & i,
                                                                 pageTemplateImg)
         nidDrawing.Canvas.Height = pageImg.Height
         nidDrawing.Canvas.Width = pageImg.Width

         'If tag number exists on this page
         If listTNImgs.Count >= i Then
            'Add tag number to drawing
            Dim tnImg As Image = listTNImgs(i - 1)
            tnImg = ImageHelper.GetScaledImage(tnImg, scaleFactor, ImageFormat.Png)
            ' The tag image is aligned to the blank area's top-left, shifted up and left by the
            ' border padding so it sits on the border.
            Dim tnimgElement As DrawingImageElement = CreateImageElement(nidDrawing, "pageTNImg_" & i, tnImg)

            'Move item to align to blank area
            tnimgElement.X = scaledBlankArea.Left - pageBorderPadding
            tnimgElement.Y = scaledBlankArea.Top - pageBorderPadding
         End If

         ' Later pages carry only the template and their tag-number image.
         If i = 1 Then
            'Only on the first page, add the drawing 
            Dim drawingSpace As Rectangle

            'If tag numbers are on this page, drawing child space will be smaller
            If listTNImgs.Count > 0 Then
               ' On page 1, the tag images take a strip tnImgsHeight wide at the left. The drawing
               ' starts after that strip and the border padding.
               drawingSpace = Rectangle.FromLTRB(scaledBlankArea.Left + tnImgsHeight + pageBorderPadding,
                                                 scaledBlankArea.Top,
                                                 scaledBlankArea.Right,
                                                 scaledBlankArea.Bottom)
            Else
               drawingSpace = scaledBlankArea
            End If

            ' The assembly image is rendered for the space left and placed at that space's
            ' top-left corner.
            Dim drawingImg As Image = GetImage_Assembly(scaleFactor, dwg, drawingSpace)
            Dim drawingImgElement As DrawingImageElement = CreateImageElement(nidDrawing, "assembly_" & asm.Id, drawingImg)

            drawingImgElement.X = drawingSpace.Left
            drawingImgElement.Y = drawingSpace.Top
         End If

         Dim nidStream = New MemoryStream
         ' In debug mode, each page is also saved as a PNG named with the assembly Id and page
         ' number.
         If Mode_Debug Then nidDrawing.Save(HostingEnvironment.MapPath($"~{ConfigurationManager.AppSettings("DataTempStoragePath")}test_assembly_{dwg.Assembly.Id}_pg_{i}.png"))
         nidDrawing.Save(nidStream)

         'final drawing consists of template, inset image and table image(optional)
         Dim imgComplete As Image = Image.FromStream(nidStream)
         ' PdfSharp gets its own copy of the page bytes in a new stream.
         Dim drawing As XImage = XImage.FromStream(New MemoryStream(nidStream.ToArray()))

         'convert image to final PDF with border and scale
         Dim page As PdfPage = pdf.AddPage()
         ' The orientation is set before the size, and the size is then given as 11 x 8.5 inches.
         page.Orientation = PageOrientation.Landscape
         page.Width = XUnit.FromInch(11)
         page.Height = XUnit.FromInch(8.5)

         Dim gfx As XGraphics = XGraphics.FromPdfPage(page)
         ' The page image is stretched to 792 x 612 points, filling the page whatever its pixel
         ' size.
         gfx.DrawImage(drawing, 0, 0, Math.Round(dpi * page.Width.Inch), Math.Round(dpi * page.Height.Inch))

         'dispose
         nidDrawing.Dispose()
         ' The stream is closed only after XImage has read from its own copy.
         nidStream.Close()
      Next

      'Save
      If saveToTemp Then pdf.Save(HostingEnvironment.MapPath("~" & ConfigurationManager.AppSettings("DataTempStoragePath") & pdfName & ".pdf"))

      ' The caller gets the open document and decides whether to save it or stream it.
      Return pdf
   End Function

#Region " Template "
   ''' <summary>
   ''' Gets the assembly layout page template
   ''' </summary>
   ''' <param name="templateBlankArea">The blank space area for filling in drawing</param>
   Public Shared Function GetImage_Assembly_PageTemplate(scaleFactor As Double, dwg As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.AssemblyDrawing, ByRef templateBlankArea As Rectangle) As Image
      ' Builds the page template. A border box sits pageMargin inside each edge, and the standard
      ' inset sits in its bottom-right corner. The component insets for the assembly type stack up
      ' from the bottom-left. templateBlankArea runs from insetPadding on the left, top and right
      ' down to the highest inset top.
      Dim nidDrawing As ImageDraw = GetImageDraw()
      Dim canvasHeight As Integer = DRAWING_STANDARD_HEIGHT * scaleFactor
      Dim canvasWidth As Integer = DRAWING_STANDARD_WIDTH * scaleFactor

      nidDrawing.Canvas.Height = canvasHeight
      nidDrawing.Canvas.Width = canvasWidth

      ' The Integer border padding is also used to overlap stacked insets below.
      Dim pageBorderPadding As Integer = 6 * scaleFactor

      Dim pageMargin As Double = Math.Round(scaleFactor * 75)

      'Border
      Dim borderBox As RectangleShapeElement = CreateBoxElement(nidDrawing,
                                                                "Border",
                                                                Color.Black,
                                                                pageBorderPadding,
                                                                String.Empty,
                                                                DRAWING_TEXT_FONTNAME, 18, ContentAlignment.TopCenter,
                                                                canvasHeight - (2 * pageMargin), canvasWidth - (2 * pageMargin),
                                                                pageMargin, pageMargin)

      ' At scale 1 this is 75 + 6 = 81, the margin plus the border padding, so the blank area
      ' starts just inside the border.
      Dim insetPadding As Integer = 81 * scaleFactor
      'Inset in bottom right corner
      Dim insetImg As DrawingImageElement = GetDrawingElement_Assembly_Inset(nidDrawing, scaleFactor, dwg)
      ' The inset's right and bottom edges meet the border box's right and bottom edges.
      insetImg.X = borderBox.X + borderBox.Width - insetImg.Width
      insetImg.Y = borderBox.Y + borderBox.Height - insetImg.Height

      'Determine where the top of the image drawing space ends
      Dim insetTopY As Integer = 0
      ' This is the width available left of the standard inset, and the component insets use it as
      ' their limit. For example, canvas 1000 and inset 200 give 1000 - 150 - 200 + 6 = 656.
      Dim templateMaxXPos As Integer = canvasWidth - (2 * pageMargin) - insetImg.Width + pageBorderPadding
      ' Each case reads items by fixed position: for two-item types, the housing (thermowell or
      ' tube) is at index 0 and the sensor at index 1.
      Select Case dwg.Assembly.AssemblyType
         Case Assembly.AssemblyTypes.WELL_SENSOR
            Dim thermowell As Thermowell = dwg.Assembly.Items(0)
            Dim sensor As ISensor = dwg.Assembly.Items(1)

            'sensor inset
            Dim sensorImg As DrawingImageElement = CreateImageElement(nidDrawing, "SensorInset",
                                                            GetImage_Sensor_Inset(scaleFactor, templateMaxXPos, sensor, dwg.Assembly.DisplaySettings))
            sensorImg.X = borderBox.X
            ' The sensor inset rests on the bottom margin line. The thermowell above it overlaps
            ' by pageBorderPadding so the two share a border line.
            sensorImg.Y = canvasHeight - (sensorImg.Height + pageMargin)
            Dim thermowellImg As DrawingImageElement = CreateImageElement(nidDrawing, "ThermowellInset",
                                                            GetImage_Thermowell_Inset(scaleFactor, templateMaxXPos, thermowell, dwg.Assembly.DisplaySettings))
            thermowellImg.X = sensorImg.X
            thermowellImg.Y = sensorImg.Y - thermowellImg.Height + pageBorderPadding
            ' The top of the highest component inset limits the blank area.
            insetTopY = thermowellImg.Y

         Case Assembly.AssemblyTypes.WELL
            'thermowell inset
            Dim thermowell As Thermowell = dwg.Assembly.Items(0)
            Dim thermowellImg As DrawingImageElement = CreateImageElement(nidDrawing, "ThermowellInset",
                                                            GetImage_Thermowell_Inset(scaleFactor, templateMaxXPos, thermowell, dwg.Assembly.DisplaySettings))
            thermowellImg.X = borderBox.X
            ' A thermowell on its own rests directly on the bottom margin line.
            thermowellImg.Y = canvasHeight - (thermowellImg.Height + pageMargin)
            insetTopY = thermowellImg.Y
         Case Assembly.AssemblyTypes.TUBE_SENSOR
            Dim protectiontube As ProtectionTube = dwg.Assembly.Items(0)
            Dim sensor As ISensor = dwg.Assembly.Items(1)

            'sensor inset
            Dim sensorImg As DrawingImageElement = CreateImageElement(nidDrawing, "SensorInset",
                                                            GetImage_Sensor_Inset(scaleFactor, templateMaxXPos, sensor, dwg.Assembly.DisplaySettings))
            sensorImg.X = borderBox.X
            sensorImg.Y = canvasHeight - (sensorImg.Height + pageMargin)
            Dim pipeImg As DrawingImageElement = CreateImageElement(nidDrawing, "ProtectionTubeInset",
                                                           GetImage_ProtectionTube_Inset(scaleFactor, templateMaxXPos, protectiontube, dwg.Assembly.DisplaySettings))
            pipeImg.X = sensorImg.X
            ' The tube inset is stacked over the sensor inset with the same overlap as the
            ' thermowell case.
            pipeImg.Y = sensorImg.Y - pipeImg.Height + pageBorderPadding
            insetTopY = pipeImg.Y

         Case Assembly.AssemblyTypes.TUBE
            'protection tube inset
            Dim pipeImg As DrawingImageElement = CreateImageElement(nidDrawing, "ProtectionTubeInset",
                                                            GetImage_ProtectionTube_Inset(scaleFactor, templateMaxXPos, dwg.Assembly.Items(0), dwg.Assembly.DisplaySettings))
            pipeImg.X = borderBox.X
            ' A tube on its own rests on the bottom margin line.
            pipeImg.Y = canvasHeight - (pipeImg.Height + pageMargin)
            insetTopY = pipeImg.Y

         Case Assembly.AssemblyTypes.SENSOR
            'sensor inset
            Dim sensorImg As DrawingImageElement = CreateImageElement(nidDrawing, "SensorInset",
                                                            GetImage_Sensor_Inset(scaleFactor, templateMaxXPos, dwg.Assembly.Items(0), dwg.Assembly.DisplaySettings))
            sensorImg.X = borderBox.X
            ' A sensor on its own rests on the bottom margin line.
            sensorImg.Y = canvasHeight - (sensorImg.Height + pageMargin)
            insetTopY = sensorImg.Y
      End Select

      ' The blank area ends at whichever is higher, the component insets or the standard inset. An
      ' assembly type with no case leaves insetTopY at 0, so the minimum is 0.
      insetTopY = MathUtil.Min(insetTopY, insetImg.Y)



      ' The blank area spans the inside of the border horizontally and reaches down only to the
      ' insets.
      templateBlankArea = Rectangle.FromLTRB(insetPadding,
                                                 insetPadding,
                                                 canvasWidth - insetPadding,
                                                 insetTopY)

      ' The caller receives the blank area through the ByRef parameter along with the image.
      Dim streamNID As MemoryStream = New MemoryStream
      nidDrawing.Save(streamNID)
      Return Image.FromStream(streamNID)
   End Function
#End Region


#End Region

#End Region

End Class
End Namespace
