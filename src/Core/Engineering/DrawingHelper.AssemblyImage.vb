' Renders assembly drawings to raster images. One path draws a single thermowell, protection tube
' or sensor, or a sensor positioned over its well or tube. Another splits the assembly's tag
' numbers into paged tables, and a third wraps the inset image as a drawing element. Each renderer
' gets a fresh ImageDraw from GetImageDraw, adds elements, saves the canvas to a MemoryStream and
' returns Image.FromStream of it. Component images come from GetImage_Thermowell,
' GetImage_ProtectionTube and GetImage_Sensor, whose filled element lists supply the offsets used
' to align the sensor and the well or tube. A picture that is too large for the canvas margins is
' shrunk by one common ratio, and that ratio then also scales those offsets.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports Neodynamic.WebControls.ImageDraw
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells
Imports System.Drawing.Printing
Imports System.Runtime.CompilerServices
Imports Shenker.Library.Utilities

Namespace Core.Engineering
Partial Public NotInheritable Class DrawingHelper

#Region "Assembly Drawings"

    ''' <summary>
    ''' Sizes the canvas to canvasRectangle and renders the component(s) chosen by AssemblyType. It
    ''' shrinks them to fit inside margins and centres or aligns them. For an AssemblyType not
    ''' listed in the Select Case, this function adds no element before the canvas is saved.
    ''' </summary>
    Public Shared Function GetImage_Assembly(scaleFactor As Double,
                                               dwg As AssemblyDrawing,
                                               canvasRectangle As Rectangle) As Image
        Dim nidDrawing As ImageDraw = DrawingHelper.GetImageDraw
        Dim assembly As Assemblies.Assembly = dwg.Assembly

        '### setup
        nidDrawing.Canvas.Height = canvasRectangle.Height
        nidDrawing.Canvas.Width = canvasRectangle.Width
        ' Margins scale with scaleFactor: at 1.0 they are 75 high and 150 wide on each side. For
        ' example, a 1000x800 canvas allows 700x650 for the image.
        Dim yInit As Integer = CInt(scaleFactor * 75)
        Dim xInit As Integer = CInt(scaleFactor * (75 * 2))

        Dim nMaxImageWidth As Integer = 0
        Dim nMaxImageHeight As Integer = 0
        Dim nMaxImageWidth_Allowed As Integer = canvasRectangle.Width - (2 * xInit)
        Dim nMaxImageHeight_Allowed As Integer = canvasRectangle.Height - (2 * yInit)

        ' The ratio starts at 1 and is only applied when it falls below 1, so images are shrunk to
        ' fit but never enlarged.
        Dim imageScaleFactor As Double = 1.0
        Dim imageScaleFactorW As Double = 1.0
        Dim imageScaleFactorH As Double = 1.0

        Dim ds As DisplaySettings = assembly.DisplaySettings
        ' Set on the display settings object that is handed to every component renderer below.
        ds.IsPDFForm = False
        Dim img As Image
        Dim element As DrawingImageElement

        Select Case assembly.AssemblyType
            Case Assemblies.Assembly.AssemblyTypes.WELL
                Dim tw As Assemblies.Thermowells.Thermowell = assembly.GetItemByTypeClassName(GetType(Assemblies.Thermowells.Thermowell).ToString)

                img = GetImage_Thermowell(scaleFactor, tw, ds, True, New List(Of DrawingImageElement))

                nMaxImageWidth = img.Width
                nMaxImageHeight = img.Height
                ' Example with 700x650 allowed: a 1400x500 image gives a width ratio of 0.5. The
                ' height fits, so the image is scaled to 700x250. When both sides exceed, the
                ' smaller of the two rounded ratios wins.
                If nMaxImageWidth > nMaxImageWidth_Allowed Then
                    imageScaleFactorW = Math.Round(nMaxImageWidth_Allowed / nMaxImageWidth, 4)
                    imageScaleFactor = imageScaleFactorW
                End If
                If nMaxImageHeight > nMaxImageHeight_Allowed Then
                    imageScaleFactorH = Math.Round(nMaxImageHeight_Allowed / nMaxImageHeight, 4)
                    If imageScaleFactorH < imageScaleFactor Then imageScaleFactor = imageScaleFactorH
                End If
                If imageScaleFactor < 1 Then
                    ' scaleFactor is replaced by the fit ratio, not multiplied by it. In the
                    ' combined cases below, this matters because later offsets are multiplied by
                    ' scaleFactor.
                    scaleFactor = imageScaleFactor
                    img = ImageHelper.GetScaledImage(img, scaleFactor, ImageFormat.Png)
                End If

                element = DrawingHelper.CreateImageElement(nidDrawing, "Thermowell", img)
                ' Centres the element. A 700-wide image on a 1000-wide canvas gets X = 150, and Y
                ' is found the same way.
                element.X = CInt((canvasRectangle.Width - element.Width) / 2)
                element.Y = CInt((canvasRectangle.Height - element.Height) / 2)

            Case Assemblies.Assembly.AssemblyTypes.TUBE
                Dim t As Assemblies.Thermowells.ProtectionTube = assembly.GetItemByTypeClassName(GetType(Assemblies.Thermowells.ProtectionTube).ToString)

                img = GetImage_ProtectionTube(scaleFactor, t, ds, True, New List(Of DrawingImageElement))

                nMaxImageWidth = img.Width
                nMaxImageHeight = img.Height
                If nMaxImageWidth > nMaxImageWidth_Allowed Then
                    imageScaleFactorW = Math.Round(nMaxImageWidth_Allowed / nMaxImageWidth, 4)
                    imageScaleFactor = imageScaleFactorW
                End If
                If nMaxImageHeight > nMaxImageHeight_Allowed Then
                    imageScaleFactorH = Math.Round(nMaxImageHeight_Allowed / nMaxImageHeight, 4)
                    If imageScaleFactorH < imageScaleFactor Then imageScaleFactor = imageScaleFactorH
                End If
                If imageScaleFactor < 1 Then
                    scaleFactor = imageScaleFactor
                    img = ImageHelper.GetScaledImage(img, scaleFactor, ImageFormat.Png)
                End If

                element = DrawingHelper.CreateImageElement(nidDrawing, "ProtectionTube", img)
                element.X = CInt((canvasRectangle.Width - element.Width) / 2)
                element.Y = CInt((canvasRectangle.Height - element.Height) / 2)

            Case Assemblies.Assembly.AssemblyTypes.SENSOR
                Dim snr As Sensors.StandardSensor = assembly.GetItemByTypeClassName(GetType(Sensors.StandardSensor).ToString)

                Dim termVertCenterline As Integer = 0
                ' No stem offset applies to a bare sensor. The centerline returned through
                ' termVertCenterline is not used in this case.
                img = GetImage_Sensor(scaleFactor, snr, ds, True, 0, New List(Of DrawingImageElement), termVertCenterline)

                nMaxImageWidth = img.Width
                nMaxImageHeight = img.Height
                If nMaxImageWidth > nMaxImageWidth_Allowed Then
                    imageScaleFactorW = Math.Round(nMaxImageWidth_Allowed / nMaxImageWidth, 4)
                    imageScaleFactor = imageScaleFactorW
                End If
                If nMaxImageHeight > nMaxImageHeight_Allowed Then
                    imageScaleFactorH = Math.Round(nMaxImageHeight_Allowed / nMaxImageHeight, 4)
                    If imageScaleFactorH < imageScaleFactor Then imageScaleFactor = imageScaleFactorH
                End If
                If imageScaleFactor < 1 Then
                    scaleFactor = imageScaleFactor
                    img = ImageHelper.GetScaledImage(img, scaleFactor, ImageFormat.Png)
                End If

                element = DrawingHelper.CreateImageElement(nidDrawing, "Sensor", img)
                element.X = CInt((canvasRectangle.Width - element.Width) / 2)
                element.Y = CInt((canvasRectangle.Height - element.Height) / 2)

            Case Assemblies.Assembly.AssemblyTypes.WELL_SENSOR
                Dim tw As Assemblies.Thermowells.Thermowell = assembly.GetItemByTypeClassName(GetType(Assemblies.Thermowells.Thermowell).ToString)
                Dim snr As Sensors.StandardSensor = assembly.GetItemByTypeClassName(GetType(Sensors.StandardSensor).ToString)

                Dim twElements As List(Of DrawingImageElement) = New List(Of DrawingImageElement)
                Dim twImage As Image = GetImage_Thermowell(scaleFactor, tw, ds, True, twElements)
                Dim twElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(twElements, "Thermowell", False)

                ' The well element's width, less 975, is scaled and passed to the sensor renderer.
                ' The sensor drawing therefore depends on the rendered well and must be produced
                ' after it.
                Dim nStemOffset As Integer = CInt(scaleFactor * (twElement.Width - 975))
                ' yInst is half the top margin. CInt(37.5) rounds to even, giving 38 at scale 1.
                ' This is the vertical gap between the sensor's stem centerline and the top of the
                ' well.
                Dim yInst As Integer = CInt(yInit / 2)
                Dim snrVertCenterline As Integer = 0
                Dim snrElements As List(Of DrawingImageElement) = New List(Of DrawingImageElement)
                Dim snrImage As Image = GetImage_Sensor(scaleFactor, snr, ds, True, nStemOffset, snrElements, snrVertCenterline)

                '#### now we need to determine canvas size requirements
                nMaxImageWidth = snrImage.Width
                nMaxImageHeight = snrImage.Height
                ' In the combined cases, the allowed width also reserves one dimension endline,
                ' and the allowed height is only two thirds of the canvas less both margins. For
                ' example, an 1200-high canvas at scale 1 allows 800 - 150 = 650.
                nMaxImageWidth_Allowed = CInt(canvasRectangle.Width - ((2 * xInit) + (scaleFactor * DRAWING_DIMENSION_ENDLINE_LENGTH * 1)))
                nMaxImageHeight_Allowed = CInt(((canvasRectangle.Height * (2 / 3))) - (2.0 * yInit))
                '' includes room for add'l spacing (x,y) and endlines

                If twImage.Width > nMaxImageWidth Then nMaxImageWidth = twImage.Width + (2 * xInit)
                ' When the well image is larger than the sensor image, its size plus both margins
                ' is compared instead. The sensor's own size is compared without margins.
                If twImage.Height > nMaxImageHeight Then nMaxImageHeight = twImage.Height + (2 * yInit)

                If nMaxImageWidth > nMaxImageWidth_Allowed Then
                    imageScaleFactorW = Math.Round(nMaxImageWidth_Allowed / nMaxImageWidth, 4)
                    imageScaleFactor = imageScaleFactorW
                End If
                If nMaxImageHeight > nMaxImageHeight_Allowed Then
                    imageScaleFactorH = Math.Round(nMaxImageHeight_Allowed / nMaxImageHeight, 4)
                    If imageScaleFactorH < imageScaleFactor Then imageScaleFactor = imageScaleFactorH
                End If

                ' Both images are rescaled by the same ratio so their relative geometry, and the
                ' offsets derived below, stay consistent.
                If imageScaleFactor < 1 Then
                    scaleFactor = imageScaleFactor
                    snrImage = ImageHelper.GetScaledImage(snrImage, scaleFactor, ImageFormat.Png)
                    twImage = ImageHelper.GetScaledImage(twImage, scaleFactor, ImageFormat.Png)
                End If

                Dim twImageElement As DrawingImageElement = CreateImageElement(nidDrawing, "Thermowell", twImage)
                Dim snrImageElement As DrawingImageElement = CreateImageElement(nidDrawing, "Sensor", snrImage)
                ' Carries the sensor renderer's centerline output onto the new image element.
                snrImageElement.VerticalCenterLine = snrVertCenterline

                ' Find returns Nothing when the sensor renderer produced no element of that name.
                ' Each offset derived from that element then stays 0.
                Dim al As DrawingImageElement = snrElements.Find(Function(obj) obj.Name = "StemAssembly")
                Dim fl As DrawingImageElement = snrElements.Find(Function(obj) obj.Name = "FittingAssembly")
                '### Align:
                '### Sensor Connection(s)/Fitting (Left) with Terminal Thread (Right)
                '### Sensor Length (Top) / Well Length (Bottom)
                '### Well Bracket (Left) / Sensor Bracket (Right) connection

                Dim scaledTermHeight As Integer = 0
                If al IsNot Nothing Then scaledTermHeight = CInt(scaleFactor * al.Height)

                Dim scaledTermIXPos As Integer = 0
                If al IsNot Nothing Then
                    scaledTermIXPos = CInt(scaleFactor * al.X)
                End If

                Dim scaledTermAssyYPos As Integer = 0
                If al IsNot Nothing Then
                    ' Scaled row, inside the sensor image, of the stem assembly's centerline. The
                    ' well's top is placed yInst below this row.
                    scaledTermAssyYPos = CInt(scaleFactor * (al.Y + al.VerticalCenterLine))
                End If

                Dim fittingWidthPos As Integer = 0
                If fl IsNot Nothing Then
                    fittingWidthPos = CInt(scaleFactor * (fl.X + fl.Width))
                End If

                ' yExcess is the canvas height left over after stacking the sensor down to the
                ' stem centerline, the gap and the well. Half of it goes above, to centre the
                ' stack. Example with both Y values starting at 0: 800 - (200 + 300 + 38) = 262.
                ' The sensor Y becomes 131 and the well Y becomes 131 + 200 + 38 = 369.
                Dim yExcess As Integer = canvasRectangle.Height - (scaledTermAssyYPos + twImageElement.Height + yInst)
                snrImageElement.Y += CInt(yExcess / 2)
                ' Must follow the sensor's Y update, because the well position is read from it.
                twImageElement.Y += (CInt(snrImageElement.Y + scaledTermAssyYPos + yInst))

                snrImageElement.X = CInt((canvasRectangle.Width - snrImageElement.Width) / 2)

                ' The scaled offset is 375 plus the X of the well's own element inside its image.
                ' It is subtracted so that this element, not the image edge, lands on the sensor
                ' reference point. At scale 1 with an element X of 50, the offset is 425.
                Dim nTWOffset As Integer = CInt(scaleFactor * ((5 * 75) + twElement.X))
                ' With a single-threaded compression fitting on the sensor, the well aligns with the
                ' right edge of the sensor fitting, if one was found. Otherwise the well aligns with
                ' the stem assembly X. And does not short-circuit, so snr.AttachingDevice must exist
                ' in every case.
                If snr.AttachingDevice.IsCompressionDesign And snr.AttachingDevice.IsSingleThreaded And fittingWidthPos > 0 Then
                    ' Example: a sensor X of 100, a fitting right edge of 600 and an offset of 425
                    ' place the well at X = 275.
                    twImageElement.X = (snrImageElement.X + fittingWidthPos) - nTWOffset
                Else
                    twImageElement.X = (snrImageElement.X + scaledTermIXPos) - nTWOffset
                End If

            Case Assemblies.Assembly.AssemblyTypes.TUBE_SENSOR

                Dim pt As Assemblies.Thermowells.ProtectionTube = assembly.GetItemByTypeClassName(GetType(Assemblies.Thermowells.ProtectionTube).ToString)
                Dim snr As Sensors.StandardSensor = assembly.GetItemByTypeClassName(GetType(Sensors.StandardSensor).ToString)

                Dim twElements As List(Of DrawingImageElement) = New List(Of DrawingImageElement)
                Dim twImage As Image = GetImage_ProtectionTube(scaleFactor, pt, ds, True, twElements)
                Dim twElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(twElements, "ProtectionTube", False)

                ' Same idea as the thermowell stem offset. The tube width, less its endcap, thread
                ' overlap and horizontal padding, is measured at scale 1 and then multiplied by
                ' scaleFactor.
                Dim nStemOffset As Integer = CInt(scaleFactor * (twElement.Width - (GetProtectionTubeEndcapWidth(1, pt) + _
                                                                                    GetThreadOverlap(1, 0.5) + _
                                                                                    DRAWING_TUBE_HPADDING)))

                Dim yInst As Integer = CInt(yInit / 2)
                Dim snrVertCenterline As Integer = 0
                Dim snrElements As List(Of DrawingImageElement) = New List(Of DrawingImageElement)
                Dim snrImage As Image = GetImage_Sensor(scaleFactor, snr, ds, True, nStemOffset, snrElements, snrVertCenterline)

                '#### now we need to determine canvas size requirements
                nMaxImageWidth = snrImage.Width
                nMaxImageHeight = snrImage.Height
                ' Matches the thermowell-sensor limits: the width reserves one dimension endline,
                ' and the height is two thirds of the canvas less both margins.
                nMaxImageWidth_Allowed = CInt(canvasRectangle.Width - ((2 * xInit) + (scaleFactor * DRAWING_DIMENSION_ENDLINE_LENGTH)))
                nMaxImageHeight_Allowed = CInt(((canvasRectangle.Height * (2 / 3))) - (2.0 * yInit))
                '' includes room for add'l spacing (x,y) and endlines

                If twImage.Width > nMaxImageWidth Then nMaxImageWidth = twImage.Width + (2 * xInit)
                ' A larger tube image is compared with both margins added, as in the thermowell
                ' case.
                If twImage.Height > nMaxImageHeight Then nMaxImageHeight = twImage.Height + (2 * yInit)

                If nMaxImageWidth > nMaxImageWidth_Allowed Then
                    imageScaleFactorW = Math.Round(nMaxImageWidth_Allowed / nMaxImageWidth, 4)
                    imageScaleFactor = imageScaleFactorW
                End If
                If nMaxImageHeight > nMaxImageHeight_Allowed Then
                    imageScaleFactorH = Math.Round(nMaxImageHeight_Allowed / nMaxImageHeight, 4)
                    If imageScaleFactorH < imageScaleFactor Then imageScaleFactor = imageScaleFactorH
                End If

                If imageScaleFactor < 1 Then
                    scaleFactor = imageScaleFactor
                    snrImage = ImageHelper.GetScaledImage(snrImage, scaleFactor, ImageFormat.Png)
                    twImage = ImageHelper.GetScaledImage(twImage, scaleFactor, ImageFormat.Png)
                End If

                Dim twImageElement As DrawingImageElement = CreateImageElement(nidDrawing, "ProtectionTube", twImage)
                Dim snrImageElement As DrawingImageElement = CreateImageElement(nidDrawing, "Sensor", snrImage)
                snrImageElement.VerticalCenterLine = snrVertCenterline

                Dim al As DrawingImageElement = snrElements.Find(Function(obj) obj.Name = "StemAssembly")
                Dim fl As DrawingImageElement = snrElements.Find(Function(obj) obj.Name = "FittingAssembly")
                Dim hd As DrawingImageElement = snrElements.Find(Function(obj) obj.Name = "Head")
                '### Align:
                '### Sensor Connection(s)/Fitting (Left) with Terminal Thread (Right)
                '### Sensor Length (Top) / Tube Length (Bottom)
                '### Tube Bracket (Left) / Sensor Bracket (Right) connection
                Dim scaledTermHeight As Integer = 0
                If al IsNot Nothing Then scaledTermHeight = CInt(scaleFactor * al.Height)

                Dim scaledTermAssyYPos As Integer = 0
                If al IsNot Nothing Then
                    scaledTermAssyYPos = CInt(scaleFactor * (al.Y + al.VerticalCenterLine))
                End If

                Dim fittingWidthPos As Integer = 0
                ' Picks the sensor X that the tube lines up with. With a non-spring attaching
                ' device, it is the right edge of the fitting. With a head, it is the head's right
                ' edge less head padding. Otherwise it is the fitting's left edge. Because And
                ' evaluates both operands, AttachingDevice is read even when HasAttachingDevice is
                ' False.
                If snr.HasAttachingDevice And (Not snr.AttachingDevice.IsAdjustableSpring) Then
                    If fl IsNot Nothing Then
                        fittingWidthPos = CInt(scaleFactor * (fl.X + fl.Width))
                    End If
                ElseIf snr.ColdEndTermination.IsHead Then
                    If hd IsNot Nothing Then
                        ' Head padding is removed so the tube meets the drawn body of the head
                        ' rather than the padded edge of its element.
                        fittingWidthPos = CInt(scaleFactor * ((hd.X + hd.Width) - DRAWING_HEAD_HPADDING))
                    End If
                Else
                    If fl IsNot Nothing Then
                        ' Without a fixed fitting or a head, the fitting's left edge is used, or 0
                        ' if there is no fitting element.
                        fittingWidthPos = CInt(scaleFactor * fl.X)
                    End If
                End If
                ' Same centring as the thermowell case, but the gap between the sensor centerline
                ' and the tube is doubled to 2 * yInst.
                Dim yExcess As Integer = canvasRectangle.Height - (scaledTermAssyYPos + twImageElement.Height + (2 * yInst))
                snrImageElement.Y += CInt(yExcess / 2)
                twImageElement.Y += (CInt(snrImageElement.Y + scaledTermAssyYPos + (2 * yInst)))

                snrImageElement.X = CInt((canvasRectangle.Width - snrImageElement.Width) / 2)
                ' The tube's X is the sensor X plus the chosen reference, less the scaled tube
                ' padding, thread overlap and the X of the tube's inner element. The whole
                ' expression is rounded once by CInt.
                twImageElement.X = CInt(snrImageElement.X + fittingWidthPos - scaleFactor * (DRAWING_TUBE_HPADDING + GetThreadOverlap(1, 0.5) + twElement.X))
        End Select

        'Return the image
        Dim ms As New System.IO.MemoryStream
        ' The stream is left open, as Image.FromStream needs its source stream for the life of the
        ' returned image.
        nidDrawing.Save(ms)

        Return Image.FromStream(ms)
    End Function

    ''' <summary>
    ''' Lays out the assembly's tag numbers as one image per page. Each image has a grey header box
    ''' and a box of tag columns beneath it. The list is empty when there are no tags. In that case
    ''' columnWidth is left as the caller passed it. Otherwise columnWidth returns the width
    ''' actually used.
    ''' </summary>
    Public Shared Function GetImage_Assembly_TagNumbers(scaleFactor As Double, a As Assembly,
                                                        canvasRectangle As Rectangle,
                                                        ByRef columnWidth As Integer) As List(Of Image)
        Dim images As List(Of Image) = New List(Of Image)
        ' Entries beginning with {LBL} are drawn as bold, underlined labels rather than plain
        ' tags.
        Dim lTags As List(Of String) = a.TagNumbersList(True)
        If lTags.Count > 0 Then
            Dim headerFontSize As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_4)
            Dim bodyFontSize As Integer = CInt(scaleFactor * (DRAWING_TEXT_FONTSIZE_4 - 8))
            Dim internalHPadding As Integer = CInt(scaleFactor * 9)
            Dim internalVPadding As Integer = CInt(scaleFactor * 6)
            ' Example at scale 1, if bodyFontSize were 20: rowHeight = 30 + 18 = 48 and
            ' headerHeight = 60. A 1000-high canvas then gives nPerPage = Floor((1000 - 90) / 48)
            ' = 18.
            Dim rowHeight As Integer = CInt(1.5 * bodyFontSize) + (2 * internalHPadding)
            Dim headerHeight As Integer = CInt(1.25 * rowHeight)
            Dim nPerPage As Integer = Math.Floor((canvasRectangle.Height - (headerHeight + (2 * (internalHPadding + internalVPadding)))) / rowHeight)

            ' Example: width 1800 gives columns 300 wide and charWidth CInt(11.54) = 12. A column
            ' holds 26 characters; a longer tag widens it (a 30-character tag gives 360).
            columnWidth = CInt(canvasRectangle.Width / 6)
            Dim fixedColumnWidth As Integer = columnWidth
            Dim charWidth As Integer = CInt(columnWidth / 26)
            Dim maxTagNumberLength As Integer = a.TagNumberMaxChars(26)
            columnWidth = If(maxTagNumberLength * charWidth > columnWidth, maxTagNumberLength * charWidth, columnWidth)
            columnWidth = If(columnWidth > fixedColumnWidth, columnWidth, fixedColumnWidth)
            ' Number of columns that fit across one page. Width 1800 with 360-wide columns gives
            ' 5.
            Dim nPerRow As Integer = Math.Floor(canvasRectangle.Width / columnWidth)

            '### Break into pages: down, then right - since page size is continuously being adjusted
            Dim pages As New Dictionary(Of Integer, Dictionary(Of Integer, List(Of String)))
            Dim iPage As Integer = 1
            Dim iCol As Integer = 1
            Dim iRowCount As Integer = 1
            ' The row counter is checked before it is incremented, and it restarts at 1 for the
            ' next tag. Each column therefore holds nPerPage - 1 tags. With nPerPage = 18 and
            ' nPerRow = 6, page 1 takes 17 tags and each later page takes up to 102.
            For idx As Integer = 0 To lTags.Count - 1
                If Not pages.ContainsKey(iPage) Then
                    pages.Add(iPage, New Dictionary(Of Integer, List(Of String)))
                End If
                If Not pages(iPage).ContainsKey(iCol) Then
                    pages(iPage).Add(iCol, New List(Of String))
                End If

                pages(iPage)(iCol).Add(lTags(idx))

                ' Page 1 only ever gets one column. When that column fills, layout moves to a new
                ' page instead of the next column.
                If iPage = 1 Then '1st page only
                    If iRowCount + 1 > nPerPage Then
                        iPage += 1 ' start a new page for 1st page only (vertical space different due to Notes)
                        iCol = 1
                        iRowCount = 0
                    End If
                Else
                    If iRowCount + 1 > nPerPage Then
                        iCol += 1 ' next col
                        iRowCount = 0
                    End If
                    ' Checked after a column break, so filling the last column on a page starts
                    ' column 1 of the next page.
                    If iCol > nPerRow Then
                        iPage += 1
                        iCol = 1
                        iRowCount = 0
                    End If
                End If

                iRowCount += 1
            Next
            For Each page In pages
                Dim rows As Dictionary(Of Integer, List(Of String)) = page.Value

                Dim nid As Neodynamic.WebControls.ImageDraw.ImageDraw = DrawingHelper.GetImageDraw

                ' The header spans every column on this page plus both paddings. For example,
                ' three 300-wide columns at scale 1 give 915. The page count appears in the title
                ' only when there is more than one page.
                Dim headerBox As RectangleShapeElement = DrawingHelper.CreateStandardBoxElement(nid, scaleFactor,
                                                                                                "TN_HeaderBox_" & page.Key,
                                                                                                "Tag Numbers" & If(pages.Count > 1,
                                                                                                                   " (Pg " & page.Key & " of " & pages.Count & ")",
                                                                                                                   String.Empty),
                                                                                                headerFontSize,
                                                                                                headerHeight, columnWidth * rows.Count +
                                                                                                internalVPadding + internalHPadding)
                headerBox.Fill.BackgroundColor = Color.LightGray
                headerBox.TextAlignment = ContentAlignment.MiddleCenter

                ' Height comes from column 1, which is always the fullest because columns fill in
                ' order. For example, 17 rows of 48 plus 15 of padding gives 831.
                Dim tagBox As RectangleShapeElement = DrawingHelper.CreateStandardBoxElement(nid, scaleFactor, "TN_Box_" & page.Key, String.Empty,
                                                                                              bodyFontSize, rows(1).Count * rowHeight +
                                                                                              internalVPadding + internalHPadding, headerBox.Width)
                ' The tag box starts internalVPadding above the header's bottom, so the two boxes
                ' overlap slightly.
                tagBox.Y = headerBox.Height - internalVPadding

                For Each column In page.Value
                    ' j is the 1-based row within the current column. It restarts for each column
                    ' and also makes every element name unique.
                    Dim j As Integer = 1
                    For Each tag In column.Value
                        Dim textElement As Neodynamic.WebControls.ImageDraw.TextElement = DrawingHelper.CreateStandardTextElement(nid, scaleFactor,
                                                                                                                                   "TN_" & page.Key & "_" & column.Key & "_" & j, tag,
                                                                                                                                   bodyFontSize,
                                                                                                                                   ContentAlignment.MiddleLeft, rowHeight, columnWidth)
                        ' Rows stack from the tag box's top. Row j sits (j - 1) row heights down,
                        ' plus the padding.
                        textElement.Y = tagBox.Y + (rowHeight * (j - 1)) + internalHPadding

                        ' Column k starts (k - 1) column widths from the left padding. Every
                        ' column uses the same final columnWidth.
                        textElement.X = internalHPadding + ((column.Key - 1) * columnWidth)
                        If tag.StartsWith("{LBL}") Then
                            ' Label entries show the TextUtil.RightFrom result for the text after
                            ' the closing brace, with "s:" appended.
                            textElement.Text = TextUtil.RightFrom(tag, "}") & "s:"
                            textElement.Font.Bold = True
                            textElement.Font.Underline = True
                        End If
                        j += 1
                    Next
                Next
                ' The canvas is sized to the header plus the tag box, and is exactly as wide as
                ' the header.
                nid.Canvas.Height = headerBox.Height + tagBox.Height
                nid.Canvas.Width = headerBox.Width

                'Return the image  
                Dim ms As New System.IO.MemoryStream
                ' Each page goes to its own stream, which stays open behind the returned image.
                nid.Save(ms)

                images.Add(Image.FromStream(ms))
            Next
        End If

        Return images
    End Function

    ''' <summary>
    ''' Renders the inset through GetImage_Assembly_Inset and wraps it in an image element named
    ''' assembly_Inset, placed at 0,0 on the supplied drawing.
    ''' </summary>
    Public Shared Function GetDrawingElement_Assembly_Inset(ByRef nidDrawing As ImageDraw,
                                                              scaleFactor As Double,
                                                              dwg As AssemblyDrawing) As DrawingImageElement
        Dim img As Image = GetImage_Assembly_Inset(scaleFactor, dwg)
        Dim element As DrawingImageElement = CreateImageElement(nidDrawing, "assembly_Inset", img, 0, 0)

        Return element
    End Function


#End Region

End Class
End Namespace
