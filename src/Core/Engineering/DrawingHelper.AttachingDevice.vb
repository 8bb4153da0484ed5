' Builds the side-view picture of a sensor's attaching device, meaning its process fitting plus
' any adapters, retainer, bayonet parts, union, nipple or coupling, from PNG templates in the
' fittings folder. GetImage_Sensor_AttachingDevice picks each template by catalog symbol and
' process size and wraps it as a DrawingImageElement with a Depth. It gives each element an X
' position and takes the thread overlaps away from a running canvas width. Last, it sorts the
' elements by depth, adds up their sizes, centres them vertically and renders them to an Image.
' GetBayonetCapOverlap supplies the cap overlap, and GetFittingThreadLength turns a design and
' size into a scaled length.
Imports System.Drawing
Imports System.Configuration
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.IO
Imports System.Math
Imports System.Web
Imports System.Web.Hosting

Imports LANDAVEL.Apps.Commodity
Imports LANDAVEL.Apps.Common.Core

Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors

Imports LANDAVEL.Apps.Common.Extensions

Imports Neodynamic.WebControls

Imports Newtonsoft.Json.JsonConvert

Imports Shenker.Library

Imports Telerik.Web.UI

Namespace Core.Engineering
Partial Public NotInheritable Class DrawingHelper

    ''' <summary>
    ''' Returns the rendered fitting image and fills the ByRef outputs: elements holds the placed
    ''' parts, centerlineY is the vertical centre after the top margin, and offsetX is the extra
    ''' horizontal shift from parts drawn to the left of the fitting. dimensionLineY is only set
    ''' when a union-nipple dimension is made. The sensor's AttachingDeviceType is changed for a
    ''' while during the call and is set back before the method returns.
    ''' </summary>
    Private Shared Function GetImage_Sensor_AttachingDevice( _
            ByVal scaleFactor As Double, ByVal includeMarkup As Boolean, ByVal s As Assemblies.Sensors.Sensor, ByVal displaySettings As DisplaySettings, ByRef centerlineY As Integer, ByRef offsetX As Integer, ByRef dimensionLineY As Integer, ByRef elements As List(Of DrawingImageElement) _
        ) As Image

        Dim img As Image
        ' Collects the elements in depth order below, then renders them once the canvas size is
        ' known.
        Dim ip As ImageDraw.ImageDraw = GetImageDraw()

        ' The ByRef outputs are reset first, so values left over from an earlier call never leak
        ' into this drawing.
        elements = New List(Of DrawingImageElement)
        centerlineY = 0
        offsetX = 0

        ' The Integer assignment rounds the scaled double, so at scaleFactor 1 the 37.5 half
        ' length becomes 38.
        Dim dimensionLength As Integer = scaleFactor * DRAWING_DIMENSION_ENDLINE_LENGTH
        Dim dimensionHalfLength As Integer = scaleFactor * 37.5
        Dim dimensionExtraLength As Integer = scaleFactor * 75

        ' canvasWidth starts at zero and takes each thread overlap as a negative amount. The
        ' summing loop near the end adds every element's full width, so the final width is total
        ' width minus overlaps. For example, a 200 px fitting and a 120 px adapter overlapping by
        ' 30 px gives 290 px.
        Dim canvasHeight As Integer = 0
        Dim canvasWidth As Integer = 0
        ' leftMargin is the X where the main fitting starts, after any parts drawn to its left.
        Dim leftMargin As Integer = 0
        Dim topMargin As Integer = 0
        Dim dimensionHeight As Integer = 0
        Dim dimensionLineY_Including_Margins As Integer = 0

        ' Overlap widths in pixels: the standard process size, the nearest standard size at or
        ' above the device's size, and the head connection size.
        Dim processNPTSize_Pixels As Integer = GetThreadOverlap(scaleFactor, AttachingDeviceProperties.GetStandardProcessNPTSize)
        Dim nearestStandardProcessNPTSize_Pixels As Integer = GetThreadOverlap(scaleFactor, AttachingDeviceProperties.GetNearestStandardProcessNPTSizeAbove(s.AttachingDevice))
        Dim headConnectionSize_Pixels As Integer = GetThreadOverlap(scaleFactor, s.ColdEndTermination.HeadConnectionSize)
        ' The bayonet cap overlap uses the 0.125 thread only when the process size is exactly
        ' 0.125, and 0.25 for every other size.
        Dim bayonetCapWidth_Pixels As Integer = GetThreadOverlap(scaleFactor, If(s.AttachingDevice.ProcessNPTSize = 0.125, 0.125, 0.25))
        ' Captured before the type is rewritten below, where oil spring-loaded, threaded-retainer
        ' and bayonet devices are drawn as SpringLoaded_Std. The bayonet clean-up at the end must
        ' test the type as configured, and the sensor gets it back before returning.
        Dim originalAttachingDeviceType As AttachingDeviceProperties.AttachingDeviceTypes = s.AttachingDevice.AttachingDeviceType

        '---------------------------------------
        If s.AttachingDevice.IsAdjustableSpring Then
            ' Adjustable-spring devices use one fixed template with no offsets, so the canvas is
            ' just that image.
            Dim catalogPrefix As String = "E"
            Dim catalogSuffix As String = String.Empty

            Dim threadLength As Double = s.Diameter
            catalogSuffix = "2500"

            Dim strImageName As String = $"{FILEPATH_TEMPLATES_FITTINGS}{catalogPrefix}_{catalogSuffix}.png"

            Dim imgFitting As Image = GetImage(strImageName, scaleFactor)
            Dim springFittingElement As DrawingImageElement = CreateImageElement("Spring", imgFitting)

            elements.Add(springFittingElement)
        Else
            ' Catalog symbols for the head connection size and the standard process size, used to
            ' suffix template file names.
            Dim headConnectionSizeCatalogSuffix As String = AttachingDeviceProperties.GetProcessNPTCatalogSymbol(s.ColdEndTermination.HeadConnectionSize)
            Dim standardProcessNPTSizeCatalogSuffix As String = AttachingDeviceProperties.GetProcessNPTCatalogSymbol(AttachingDeviceProperties.GetStandardProcessNPTSize)

            ' Without an attaching device no elements are added, and the canvas stays 0 by 0.
            If s.HasAttachingDevice Then

                ' "Exceeds" includes equality, and "larger" does not. A device exactly at the
                ' standard size has exceeds True while larger and smaller are both False.
                Dim fittingExceedsStandardSize As Boolean = (s.AttachingDevice.ProcessNPTSize >= AttachingDeviceProperties.GetStandardProcessNPTSize)
                Dim fittingLargerThanStandardSize As Boolean = (s.AttachingDevice.ProcessNPTSize > AttachingDeviceProperties.GetStandardProcessNPTSize)
                Dim fittingSmallerThanStandardSize As Boolean = (s.AttachingDevice.ProcessNPTSize < AttachingDeviceProperties.GetStandardProcessNPTSize)
                Dim hasThreadedRetainer As Boolean = s.AttachingDevice.HasThreadedRetainer
                Dim hasBayonet As Boolean = s.AttachingDevice.HasBayonet
                Dim hasHeadThreadAdapter As Boolean = False

                '~~~~~~~~~~~~~~~~~
                Dim fittingLength As Integer = 0
                ' procNPTSize is the symbol of the nearest standard size at or above the device
                ' size. procStdNPTSize is the standard size's symbol.
                Dim procNPTSize As String = AttachingDeviceProperties.GetProcessNPTCatalogSymbol(AttachingDeviceProperties.GetNearestStandardProcessNPTSizeAbove(s.AttachingDevice))
                Dim procStdNPTSize As String = AttachingDeviceProperties.GetProcessNPTCatalogSymbol(AttachingDeviceProperties.GetStandardProcessNPTSize)

                '------------------------------------------------------------
                If s.AttachingDevice.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Oil Or hasThreadedRetainer Or hasBayonet Then s.AttachingDevice.AttachingDeviceType = AttachingDeviceProperties.AttachingDeviceTypes.SpringLoaded_Std
                '------------------------------------------------------------

                Dim catalogPrefix As String = $"{FILEPATH_TEMPLATES_FITTINGS}{AttachingDeviceProperties.GetTypeCatalogSymbol(s.AttachingDevice)}"
                ' Union, coupling and compression designs always pick their template at the
                ' standard size, whatever the process size is.
                If s.AttachingDevice.HasUnionOrCoupling Or s.AttachingDevice.IsCompressionDesign Then
                    catalogPrefix = $"{catalogPrefix}_{procStdNPTSize}"
                ElseIf s.AttachingDevice.IsNipple Then
                    ' Nipples larger than standard fall back to the standard-size template.
                    ' Otherwise the nearest standard size above is used.
                    If fittingLargerThanStandardSize Then catalogPrefix = $"{catalogPrefix}_{procStdNPTSize}" Else catalogPrefix = $"{catalogPrefix}_{procNPTSize}"
                ElseIf s.AttachingDevice.IsSingleReversedThreaded Then
                    ' A single reversed-thread device on a head is sized by the head connection
                    ' rather than the process thread.
                    If s.ColdEndTermination.IsHead Then
                        catalogPrefix = $"{catalogPrefix}_{headConnectionSizeCatalogSuffix}"
                    Else
                        If fittingLargerThanStandardSize Then catalogPrefix = $"{catalogPrefix}_{procStdNPTSize}" Else catalogPrefix = $"{catalogPrefix}_{procNPTSize}"
                    End If
                Else
                    If fittingLargerThanStandardSize Then catalogPrefix = $"{catalogPrefix}_{procStdNPTSize}" Else catalogPrefix = $"{catalogPrefix}_{procNPTSize}"
                End If

                ' Double-threaded devices other than nipples get a second suffix for the standard
                ' size, for the other threaded end.
                If s.AttachingDevice.IsDoubleThreaded And Not s.AttachingDevice.IsNipple Then catalogPrefix = $"{catalogPrefix}_{standardProcessNPTSizeCatalogSuffix}"

                ' Bimetal Assembly Welded Design is obsolete for drawing purposes.
                If s.SensorType = ISensor.SensorTypes.Bimetal And s.AttachingDevice.IsWeldedDesign Then catalogPrefix = catalogPrefix & "_TO"

                ' The extension is added before the placeholder replacements, so they act on the
                ' full file name.
                catalogPrefix &= ".png"

                '------------------------------------------------------------
                ' go through more general case - _X - with normalization to processNPTSize
                '------------------------------------------------------------
                catalogPrefix = TextUtil.Replace(catalogPrefix, "_X", "_" & procNPTSize)

                '------------------------------------------------------------
                ' special case - _Z, with normalization to processStdNPTSize
                '------------------------------------------------------------
                catalogPrefix = TextUtil.Replace(catalogPrefix, "_Z", "_" & procStdNPTSize)


                ' The main fitting sits at Depth 10. Other parts are set relative to it, so their
                ' draw order depends on this value.
                Dim imgFitting As Image = GetImage(catalogPrefix, scaleFactor)

                Dim fittingElement As DrawingImageElement = CreateImageElement("FittingElement", imgFitting)
                fittingElement.Depth = 10
                elements.Add(fittingElement)
                '~~~~~~~~~~~~~~~~~

                If s.ColdEndTermination.IsHead Then
                    ' Add Head threaded element (SW/SS or L, SR, or LL)
                    If s.AttachingDevice.IsDoubleThreaded Then

                        '------------------------------------------------------------
                        ' If this is not a Process/Standard Size Fitting on a Head Threading, adjust accordingly
                        '------------------------------------------------------------
                        If s.ColdEndTermination.HeadConnectionSize <> AttachingDeviceProperties.GetStandardProcessNPTSize Or
                           (Not s.AttachingDevice.HasUnionOrCoupling And s.AttachingDevice.IsNipple And s.ColdEndTermination.HeadConnectionSize <> s.AttachingDevice.ProcessNPTSize) Then

                            ' Marks that a head adapter is drawn, which stops the threaded
                            ' retainer and bayonet parts from being added below.
                            hasHeadThreadAdapter = True

                            ' A head adapter is used when the head thread is not the standard
                            ' size, or when a non-union nipple's head and process sizes differ.
                            Dim threadAdapterImageFilename As String = $"{FILEPATH_TEMPLATES_FITTINGS}LRB_{headConnectionSizeCatalogSuffix}.png"

                            Dim imgThreadAdapter As Image = GetImage(threadAdapterImageFilename, scaleFactor)
                            Dim offset As Integer

                            Dim threadAdapterElement As DrawingImageElement = CreateImageElement("HeadThreadAdapterElement", imgThreadAdapter)
                            threadAdapterElement.Depth = fittingElement.Depth + 1

                            ' Large to Small
                            '   puts process size into normalization and use *that* for processing
                            offset = If(s.AttachingDevice.HasUnionOrCoupling, processNPTSize_Pixels, nearestStandardProcessNPTSize_Pixels)
                            canvasWidth -= offset
                            fittingLength += (threadAdapterElement.Width - offset)

                            leftMargin += fittingLength

                            elements.Add(threadAdapterElement)
                        End If
                    ElseIf s.AttachingDevice.IsSingleThreaded Then
                        ' Single-threaded devices on a head get a short stem segment,
                        ' DRAWING_TUBE_HPADDING wide, drawn behind the fitting at depth 9 and
                        ' pushing the fitting right.
                        Dim tubeElement As DrawingImageElement = CreateImageElement("ThreadedStemSegment", GetImage_Sensor_StandardSensor_StemSegment(scaleFactor, s))
                        tubeElement.Width = DRAWING_TUBE_HPADDING
                        tubeElement.Depth = fittingElement.Depth - 1
                        leftMargin += tubeElement.Width
                        fittingLength += tubeElement.Width
                        elements.Add(tubeElement)
                    End If
                Else
                    ' ThreadedStemSegment
                    If s.SensorType <> ISensor.SensorTypes.Bimetal And (s.AttachingDevice.IsSingleThreaded Or ((s.AttachingDevice.IsDoubleThreaded And
                                                                                                                Not (s.AttachingDevice.IsWeldedDesign Or s.AttachingDevice.IsNipple)))) Then

                        Dim tubeElement As DrawingImageElement = CreateImageElement("ThreadedStemSegment", GetImage_Sensor_StandardSensor_StemSegment(scaleFactor, s))
                        tubeElement.Width = DRAWING_TUBE_HPADDING
                        tubeElement.Depth = fittingElement.Depth - 1
                        leftMargin += tubeElement.Width
                        fittingLength += tubeElement.Width
                        elements.Add(tubeElement)
                    ElseIf s.AttachingDevice.IsSingleReversedThreaded Then
                        ' Add Process threaded element (SW/SS or R)
                        If fittingLargerThanStandardSize Then
                            ' A reversed single-thread device larger than standard gets an LRB
                            ' adapter at the process size. Its width less the overlap moves both
                            ' offsetX and leftMargin.
                            Dim threadAdapterImageFilename As String = $"{FILEPATH_TEMPLATES_FITTINGS}LRB_{procNPTSize}.png"
                            Dim imgThreadAdapter As Image = GetImage(threadAdapterImageFilename, scaleFactor)

                            Dim threadAdapterElement As DrawingImageElement = CreateImageElement("ReverseThreadAdapterElement", imgThreadAdapter)
                            threadAdapterElement.Depth = fittingElement.Depth + 1

                            canvasWidth -= processNPTSize_Pixels
                            offsetX += threadAdapterElement.Width - processNPTSize_Pixels
                            leftMargin += threadAdapterElement.Width - processNPTSize_Pixels
                            elements.Add(threadAdapterElement)
                        End If
                    End If
                End If

                ' Threaded-retainer and bayonet parts are only drawn when no head adapter was
                ' added.
                If Not hasHeadThreadAdapter Then
                    If hasThreadedRetainer Then
                        '------------------------------------------------
                        ' (j) threaded retainer (TR_M)
                        '------------------------------------------------
                        Dim threadAdapterName As String = "TR_M"
                        ' The retainer overlap uses the 0.25 thread size for every device.
                        Dim overlap As Integer = GetThreadOverlap(scaleFactor, 0.25)

                        Dim threadAdapterImageFilename As String = $"{FILEPATH_TEMPLATES_FITTINGS}{threadAdapterName}.png"
                        Dim imgThreadAdapter As Image = GetImage(threadAdapterImageFilename, scaleFactor)


                        Dim threadAdapterElement As DrawingImageElement = CreateImageElement("ThreadedRetainerElement", imgThreadAdapter)
                        threadAdapterElement.Depth = fittingElement.Depth - 1
                        ' The retainer starts after any shift and stem segment already to its
                        ' left.
                        threadAdapterElement.X = offsetX + fittingLength

                        ' The part of the retainer that does not overlap moves the fitting and
                        ' offsetX right. The overlap is removed from the canvas width.
                        offsetX += threadAdapterElement.Width - overlap
                        leftMargin += threadAdapterElement.Width - overlap
                        canvasWidth -= overlap

                        elements.Add(threadAdapterElement)
                    ElseIf hasBayonet Then
                        '------------------------------------------------
                        ' (c) bayonet sensor
                        '------------------------------------------------
                        Dim threadAdapterName As String = $"BA_{If(s.AttachingDevice.ProcessNPTSize = 0.125 And Not s.AttachingDevice.IsDoubleThreaded, "L", "M")}"

                        Dim threadAdapterImageFilename As String = $"{FILEPATH_TEMPLATES_FITTINGS}{threadAdapterName}.png"
                        Dim imgThreadAdapter As Image = GetImage(threadAdapterImageFilename, scaleFactor)

                        Dim threadAdapterElement As DrawingImageElement = CreateImageElement("BayonetAdapterElement", imgThreadAdapter)
                        threadAdapterElement.Depth = fittingElement.Depth - 1

                        threadAdapterElement.X = offsetX + fittingLength
                        ' The adapter's width less the cap width in pixels shifts the fitting
                        ' right.
                        offsetX += threadAdapterElement.Width - bayonetCapWidth_Pixels
                        leftMargin += threadAdapterElement.Width - bayonetCapWidth_Pixels
                        canvasWidth -= bayonetCapWidth_Pixels
                        elements.Add(threadAdapterElement)


                        '------------------------------------------------
                        ' (d) Bayonet Cap
                        '------------------------------------------------
                        Dim threadAdapterBCName As String = $"BC_{If(s.AttachingDevice.ProcessNPTSize = 0.125 And Not s.AttachingDevice.IsDoubleThreaded, "L", "M")}"
                        ' The cap's overlap comes from GetBayonetCapOverlap, so it follows the L/M
                        ' choice made for the cap file name.
                        Dim capOverlap As Integer = GetBayonetCapOverlap(scaleFactor, s)
                        Dim threadAdapterImageFilenameBC As String = $"{FILEPATH_TEMPLATES_FITTINGS}{threadAdapterBCName}.png"
                        Dim imgThreadAdapterBC As Image = GetImage(threadAdapterImageFilenameBC, scaleFactor)

                        Dim threadAdapterElementBC As DrawingImageElement = CreateImageElement("BayonetCapElement", imgThreadAdapterBC)
                        threadAdapterElementBC.Depth = threadAdapterElement.Depth + 1
                        ' The cap takes the adapter's old X, and the adapter moves right by the
                        ' cap's non-overlapping width, so the cap sits to the left of the adapter.
                        ' For example, adapter X 40, cap width 90 and overlap 30 give cap X 40 and
                        ' adapter X 100.
                        threadAdapterElementBC.X = threadAdapterElement.X
                        threadAdapterElement.X += (threadAdapterElementBC.Width - capOverlap)
                        offsetX += threadAdapterElementBC.Width - capOverlap
                        leftMargin += threadAdapterElementBC.Width - capOverlap
                        canvasWidth -= capOverlap
                        elements.Add(threadAdapterElementBC)
                    End If
                End If
                ' When a head adapter or stem segment set fittingLength, the offsetX collected
                ' from the retainer or bayonet is cleared before returning.
                If fittingLength > 0 Then offsetX = 0

                ' The fitting is placed only after every left-hand part has added to leftMargin.
                ' The parts placed after it take their X from its position.
                fittingElement.X = leftMargin

                Dim processThreadAdapterElement As DrawingImageElement = Nothing

                If s.AttachingDevice.HasUnionOrCoupling Then
                    Dim processNippleFittingElement As DrawingImageElement = Nothing

                    ' The dimension line's Y is half of the fitting height plus the half length,
                    ' minus the extra length. It is recomputed when a larger-size RRB adapter ends
                    ' the chain.
                    dimensionLineY_Including_Margins = Round((fittingElement.Height + dimensionHalfLength) / 2) - dimensionExtraLength
                    ' For double-threaded devices, the dimension starts past the first thread by
                    ' the standard process overlap.
                    Dim unionStart_Absolute As Integer = fittingElement.X + If(s.AttachingDevice.IsDoubleThreaded, processNPTSize_Pixels, 0)   ' Extend line beyond Nipple
                    Dim unionEnd_Absolute As Integer = unionStart_Absolute

                    If s.AttachingDevice.HasUnion Then
                        '=================
                        ' Union (all) cases:
                        '=================
                        Dim unionImageFilename As String = String.Empty
                        Dim imgUnion As Image = Nothing
                        Dim unionElement As DrawingImageElement = Nothing

                        If s.AttachingDevice.HasNipple Then
                            '-----------------------------------------------------
                            ' Union-Nipple
                            '-----------------------------------------------------
                            unionImageFilename = $"{FILEPATH_TEMPLATES_FITTINGS}U_{procStdNPTSize}.png"
                            imgUnion = GetImage(unionImageFilename, scaleFactor)

                            unionElement = CreateImageElement("UnionElement", imgUnion)
                            unionElement.Depth = fittingElement.Depth + 10
                            ' The union overlaps the fitting's right end by the standard process
                            ' overlap.
                            unionElement.X = fittingElement.X + fittingElement.Width - processNPTSize_Pixels
                            unionEnd_Absolute = unionElement.X + unionElement.Width
                            canvasWidth -= processNPTSize_Pixels

                            Dim isShort As Boolean = False
                            ' Bimetal sensors use the _SHORT nipple template.
                            If s.SensorType = ISensor.SensorTypes.Bimetal Then isShort = True
                            Dim nippleImageFilename As String = $"{FILEPATH_TEMPLATES_FITTINGS}N_{procNPTSize}{If(isShort, "_SHORT", String.Empty)}.png"

                            ' Sizes at or above standard use the standard-size nipple.
                            If fittingExceedsStandardSize Then nippleImageFilename = $"{FILEPATH_TEMPLATES_FITTINGS}N_{procStdNPTSize}{If(isShort, "_SHORT", String.Empty)}.png"
                            Dim imgNippleMM As Image = GetImage(nippleImageFilename, scaleFactor)

                            processNippleFittingElement = CreateImageElement("ProcessFittingElement", imgNippleMM)
                            processNippleFittingElement.Depth = unionElement.Depth - 1

                            canvasWidth -= nearestStandardProcessNPTSize_Pixels
                            ' The nipple overlaps the union's right end by the nearest-standard
                            ' overlap. unionEnd_Absolute stops that overlap short of the nipple's
                            ' right edge.
                            processNippleFittingElement.X = unionElement.X + unionElement.Width - nearestStandardProcessNPTSize_Pixels
                            unionEnd_Absolute = processNippleFittingElement.X + processNippleFittingElement.Width - nearestStandardProcessNPTSize_Pixels

                            elements.Add(processNippleFittingElement)
                            ' A smaller process size puts an LRB adapter between the union and the
                            ' nipple. The nipple moves to the adapter's right end and the
                            ' dimension end moves with it.
                            If fittingSmallerThanStandardSize Then
                                Dim threadAdapterImageFilename As String = $"{FILEPATH_TEMPLATES_FITTINGS}LRB_{procStdNPTSize}.png"
                                Dim imgThreadAdapter As Image = GetImage(threadAdapterImageFilename, scaleFactor)
                                processThreadAdapterElement = CreateImageElement("ProcessThreadAdapterElement", imgThreadAdapter)
                                processThreadAdapterElement.Depth = unionElement.Depth - 1

                                canvasWidth -= processNPTSize_Pixels
                                processThreadAdapterElement.X = unionElement.X + unionElement.Width - processNPTSize_Pixels

                                processNippleFittingElement.X = processThreadAdapterElement.X + processThreadAdapterElement.Width - nearestStandardProcessNPTSize_Pixels
                                ' The nipple drops one depth level so the adapter sharing its old
                                ' depth is ordered above it.
                                processNippleFittingElement.Depth -= 1      ' adjustment to Depth in case the Thread-Adapter and Nipple are shown together

                                unionEnd_Absolute = processNippleFittingElement.X + processNippleFittingElement.Width - nearestStandardProcessNPTSize_Pixels
                                elements.Add(processThreadAdapterElement)

                            ElseIf fittingLargerThanStandardSize Then
                                Dim threadAdapterImageFilename As String = $"{FILEPATH_TEMPLATES_FITTINGS}RRB_{procNPTSize}.png"
                                Dim imgThreadAdapter As Image = GetImage(threadAdapterImageFilename, scaleFactor)
                                processThreadAdapterElement = CreateImageElement("ProcessThreadAdapterElement", imgThreadAdapter)
                                processThreadAdapterElement.Depth = processNippleFittingElement.Depth + 1

                                '--------------------------------------------------
                                ' Case 2b is for larger than standard size, should always be 1/2npt, but route as other cases
                                '--------------------------------------------------
                                canvasWidth -= nearestStandardProcessNPTSize_Pixels
                                processThreadAdapterElement.X = processNippleFittingElement.X + processNippleFittingElement.Width - nearestStandardProcessNPTSize_Pixels
                                unionEnd_Absolute = processThreadAdapterElement.X + processThreadAdapterElement.Width - nearestStandardProcessNPTSize_Pixels
                                ' The taller adapter sets the dimension line's Y in place of the
                                ' fitting.
                                dimensionLineY_Including_Margins = Round((processThreadAdapterElement.Height + dimensionHalfLength) / 2) - dimensionExtraLength
                                elements.Add(processThreadAdapterElement)
                            End If
                        Else
                            '-----------------------------------------------------
                            ' Union
                            '-----------------------------------------------------
                            If fittingLargerThanStandardSize Then
                                unionImageFilename = $"{FILEPATH_TEMPLATES_FITTINGS}U_{procNPTSize}.png"
                                canvasWidth -= nearestStandardProcessNPTSize_Pixels
                            Else
                                unionImageFilename = $"{FILEPATH_TEMPLATES_FITTINGS}U_{procStdNPTSize}.png"
                                canvasWidth -= processNPTSize_Pixels
                            End If
                            imgUnion = GetImage(unionImageFilename, scaleFactor)

                            unionElement = CreateImageElement("UnionElement", imgUnion)
                            unionElement.Depth = fittingElement.Depth + 10
                            ' The union first overlaps the fitting. In the larger case below it is
                            ' moved to the right of an RRB adapter.
                            unionElement.X = fittingElement.X + fittingElement.Width - processNPTSize_Pixels
                            unionEnd_Absolute = unionElement.X + unionElement.Width



                            '-----------------------------------------------------
                            ' Process Fitting
                            '-----------------------------------------------------

                            If fittingLargerThanStandardSize Then
                                'Case 2b is for larger than standard size, should always be 1/2npt, but route as other cases

                                Dim threadAdapterImageFilename As String = $"{FILEPATH_TEMPLATES_FITTINGS}RRB_{procNPTSize}.png"
                                Dim imgThreadAdapter As Image = GetImage(threadAdapterImageFilename, scaleFactor)
                                Dim threadAdapterElement As DrawingImageElement = CreateImageElement("FittingThreadAdapterElement", imgThreadAdapter)
                                threadAdapterElement.Depth = unionElement.Depth - 1

                                canvasWidth -= processNPTSize_Pixels
                                threadAdapterElement.X = fittingElement.X + fittingElement.Width - processNPTSize_Pixels
                                ' The union moves past the RRB adapter, so the order is fitting,
                                ' adapter, union.
                                unionElement.X = threadAdapterElement.X + threadAdapterElement.Width - nearestStandardProcessNPTSize_Pixels
                                unionEnd_Absolute = unionElement.X + unionElement.Width

                                elements.Add(threadAdapterElement)

                            ElseIf fittingSmallerThanStandardSize Then

                                '~~~~~~~~~~~~~~~~~~~~
                                Dim processThreadAdapterImageFilename As String = $"{FILEPATH_TEMPLATES_FITTINGS}LRB_{procNPTSize}.png"
                                Dim imgProcessThreadAdapter As Image = GetImage(processThreadAdapterImageFilename, scaleFactor)
                                processThreadAdapterElement = CreateImageElement("ProcessThreadAdapterElement", imgProcessThreadAdapter)
                                processThreadAdapterElement.Depth = unionElement.Depth - 1

                                canvasWidth -= processNPTSize_Pixels
                                ' In the smaller case an LRB adapter follows the union, and its
                                ' right edge ends the dimension span.
                                processThreadAdapterElement.X = unionElement.X + unionElement.Width - processNPTSize_Pixels
                                unionEnd_Absolute = processThreadAdapterElement.X + processThreadAdapterElement.Width
                                elements.Add(processThreadAdapterElement)
                            End If
                        End If

                        ' The union goes into the list after its adapters and nipple, but the
                        ' depth sort at the end decides the final order.
                        elements.Add(unionElement)

                        ' tweaked to include items not yet added to list
                        If includeMarkup Then

                            ' if Thread Dimensions are showing _then_ add extension line
                            If s.SensorType <> ISensor.SensorTypes.Bimetal Then

                                ' The "N" dimension spans from unionStart_Absolute to
                                ' unionEnd_Absolute. It is made only when markup is wanted, the
                                ' sensor is not bimetal and a union with a nipple exists.
                                If s.AttachingDevice.HasUnionOrCoupling And s.AttachingDevice.HasNipple Then
                                    ' The dimension height is 7 percent of the endline length, and
                                    ' the Integer assignment rounds it.
                                    Dim _height As Integer = 0.07 * dimensionLength

                                    Dim ee As DrawingImageElement = GetDrawingElement_Dimension_Horizontal(ip, "FittingExtensionAssembly_N", scaleFactor,
                                                                                                           unionEnd_Absolute - unionStart_Absolute, True,
                                                                                                           dimensionLength,
                                                                                                           If((s.AttachingDevice.HasNipple Or (s.AttachingDevice.IsCompressionDesign And s.AttachingDevice.IsSingleThreaded)),
                                                                                                              dimensionLength,
                                                                                                              0), _height, "N")
                                    ' dimensionHeight is used later to work out the top margin
                                    ' that fits the dimension above the parts.
                                    ee.Depth = fittingElement.Depth + 100
                                    dimensionHeight = ee.Height

                                    ' find X location of Union so that line can 'traverse' it
                                    ee.X = unionStart_Absolute

                                    dimensionLineY = _height

                                End If
                            End If
                        End If
                    ElseIf s.AttachingDevice.HasCoupling Then
                        '=================
                        ' Coupling Case
                        '=================
                        Dim couplingImageFilename As String = String.Empty
                        Dim imgCoupling As Image = Nothing
                        Dim couplingElement As DrawingImageElement = Nothing

                        ' The coupling template uses the process-size symbol and overlaps the
                        ' fitting's right end by the head connection overlap.
                        couplingImageFilename = $"{FILEPATH_TEMPLATES_FITTINGS}O_{procNPTSize}.png"
                        canvasWidth -= headConnectionSize_Pixels
                        imgCoupling = GetImage(couplingImageFilename, scaleFactor)

                        couplingElement = CreateImageElement("CouplingElement", imgCoupling)
                        couplingElement.Depth = fittingElement.Depth + 10
                        couplingElement.X = fittingElement.X + fittingElement.Width - headConnectionSize_Pixels
                        elements.Add(couplingElement)
                    End If
                Else
                    ' Display Process Fitting
                    If Not s.AttachingDevice.IsSingleReversedThreaded And fittingLargerThanStandardSize Then

                        Dim processThreadAdapterImageFilename As String = $"{FILEPATH_TEMPLATES_FITTINGS}RRB_{procNPTSize}.png"
                        Dim imgProcessThreadAdapter As Image = GetImage(processThreadAdapterImageFilename, scaleFactor)
                        processThreadAdapterElement = CreateImageElement("ProcessThreadAdapterElement", imgProcessThreadAdapter)
                        processThreadAdapterElement.Depth = fittingElement.Depth + 1

                        canvasWidth -= processNPTSize_Pixels
                        processThreadAdapterElement.X = fittingElement.X + fittingElement.Width - processNPTSize_Pixels
                        elements.Add(processThreadAdapterElement)
                    End If
                End If

                ' The original type is tested here because the working type was rewritten to
                ' SpringLoaded_Std for bayonets.
                If Not s.AttachingDevice.HasUnionOrCoupling And s.AttachingDevice.IsSingleThreaded And AttachingDeviceProperties.GetTypeHasBayonet(originalAttachingDeviceType) Then
                    '=================
                    ' Bayonet Case
                    '=================
                    If fittingLargerThanStandardSize Then
                        ' Single needs exactly one element named BayonetAdapterElement in the
                        ' list. This branch also relies on processThreadAdapterElement having been
                        ' created in the non-union branch above.
                        Dim baElement As DrawingImageElement = (elements.Single(Function(nie) (nie.Name = "BayonetAdapterElement")))
                        ' The process adapter is moved to the bayonet adapter's right end, less
                        ' the cap width, so it replaces the main fitting.
                        processThreadAdapterElement.X = baElement.X + baElement.Width - bayonetCapWidth_Pixels
                        ' Removing the fitting before the summing loop keeps its width out of
                        ' canvasWidth. Adding processNPTSize_Pixels returns the
                        ' overlap subtracted when the process adapter was placed.
                        elements.RemoveAll(Function(nie) (nie.Name = "FittingElement"))
                        canvasWidth += processNPTSize_Pixels

                    ElseIf s.AttachingDevice.ProcessNPTSize < 0.375 Then
                        elements.RemoveAll(Function(nie) (nie.Name = "FittingElement"))
                        canvasWidth += bayonetCapWidth_Pixels
                    End If
                End If

            End If
        End If
        ' The caller's sensor gets back the type it was configured with.
        s.AttachingDevice.AttachingDeviceType = originalAttachingDeviceType

        '---------------------------------------
        ' depth-sort element list, sum dimensions to canvas and place images
        '---------------------------------------
        elements.Sort(Function(x, y) x.Depth.CompareTo(y.Depth))
        ' Each element adds its full width. The height is the tallest element, so overlaps only
        ' reduce the width.
        For Each item As DrawingImageElement In elements
            canvasHeight = If(item.Height > canvasHeight, item.Height, canvasHeight)
            canvasWidth += item.Width
            ip.Elements.Add(item)
        Next

        ' The Integer assignment rounds the half height, so a height of 101 gives a centerline of
        ' 50.
        centerlineY = canvasHeight / 2

        If dimensionHeight > 0 Then
            ' topMargin is how far the dimension's reach (its height plus line offset) goes past
            ' half the canvas height. It is 0 when it fits.
            Dim dimensionLineY_Including_Margins_Distance As Integer = dimensionHeight + dimensionLineY_Including_Margins
            Dim temp As Integer = dimensionLineY_Including_Margins_Distance - Round(canvasHeight / 2)

            topMargin = If(temp > 0, temp, 0)
        End If

        For Each item As DrawingImageElement In elements
            ' Elements whose vertical centre is above the canvas centre are moved down to line up
            ' on it, and every element also moves down by topMargin. For example, centreline 100
            ' and an element centre of 40 move that element down 60.
            item.Y += If(centerlineY > item.VerticalCenterLine, centerlineY - item.VerticalCenterLine, 0) + topMargin
        Next

        ' The returned centerline is measured after the top margin, the same way as the element Y
        ' positions.
        centerlineY += topMargin

        ip.Canvas.Height = canvasHeight
        ip.Canvas.Width = canvasWidth

        Dim stream As New MemoryStream()

        ' In debug mode a copy is also written to the temporary storage path set in the
        ' DataTempStoragePath app setting.
        If Mode_Debug Then
            ip.Save(HostingEnvironment.MapPath($"~{ConfigurationManager.AppSettings("DataTempStoragePath")}test_sensor_fitting.png"))
        End If

        ' The MemoryStream stays open because an Image made by Image.FromStream needs its stream
        ' for as long as the image lives.
        ip.Save(stream)
        img = Image.FromStream(stream)

        Return img
    End Function

    ''' <summary>
    ''' Looks up a fitting thread length by design type and exact process size, then scales it by
    ''' DRAWING_DPI and scaleFactor. Any combination without a value, spring-loaded designs
    ''' included, returns 0. Doubling scaleFactor doubles the result.
    ''' </summary>
    Private Shared Function GetFittingThreadLength(ByVal scaleFactor As Double, ByVal s As Assemblies.Sensors.StandardSensor) As Integer

        Dim fittingThreadLengthValue As Double = 0.0

        Select Case s.AttachingDevice.AttachingDeviceDesignType

            Case AttachingDeviceProperties.DesignTypes.Compression

                Select Case s.AttachingDevice.ProcessNPTSize
                    ' Select Case compares the Double exactly, so 1 / 2 matches only a process
                    ' size of exactly 0.5.
                    Case 1 / 2
                        fittingThreadLengthValue = 3 / 4
                End Select

            Case AttachingDeviceProperties.DesignTypes.SpringLoaded
                ' variable

            Case AttachingDeviceProperties.DesignTypes.Welded
                Select Case s.AttachingDevice.ProcessNPTSize
                    ' The welded lengths grow with size from 1/8 to 1. Sizes 1.25 and 1.5 set no
                    ' value and return 0.
                    Case 1 / 8
                        fittingThreadLengthValue = 0.4567
                    Case 1 / 4
                        fittingThreadLengthValue = 0.5567
                    Case 1 / 2
                        fittingThreadLengthValue = 0.8067
                    Case 3 / 4
                        fittingThreadLengthValue = 0.81
                    Case 1
                        fittingThreadLengthValue = 1.07
                    Case 1.25
                        ' Not Used
                    Case 1.5
                        ' LL
                End Select

        End Select

        ' Returning Integer rounds the scaled product.
        Return scaleFactor * DRAWING_DPI * fittingThreadLengthValue

    End Function

    ''' <summary>
    ''' Gives the cap overlap used to place the bayonet cap, scaled by DRAWING_DPI and scaleFactor.
    ''' </summary>
    Private Shared Function GetBayonetCapOverlap(ByVal scaleFactor As Double, ByVal s As Assemblies.Sensors.StandardSensor) As Integer

        Dim bayonetCapLengthValue As Double = 0.35

        ' This condition matches the one that picks the "L" cap template, so the smaller overlap
        ' goes with the smaller cap.
        If s.AttachingDevice.ProcessNPTSize = 1 / 8 And Not s.AttachingDevice.IsDoubleThreaded Then
            bayonetCapLengthValue = 0.325
        End If

        Return scaleFactor * DRAWING_DPI * bayonetCapLengthValue

    End Function

End Class
End Namespace
