' Builds a single engineering picture of a standard sensor by placing part images left to right
' along a shared horizontal center line: a cold-end termination, then lead wire, attaching device,
' stem, potting and tag, as each applies. Helper functions return each part's image and fill
' per-part child element lists. This function moves each part's X to where the previous part ends,
' less any overlap, using running totals: cold-end width, offset to the stem start, and the
' overall canvas width. Parts are then sorted by Depth and aligned vertically. Optional dimension
' markup may push everything down. The canvas is sized, saved to a stream and returned as an
' Image.
Imports System.Drawing
Imports System.IO
Imports System.Web.Hosting

Imports Shenker.Library
Imports Neodynamic.WebControls.ImageDraw

Imports LANDAVEL.Apps.Common.Core
Imports LANDAVEL.Apps.Common.Core.Data
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors

Namespace Core.Engineering

    Partial Public NotInheritable Class DrawingHelper

#Region "Image Functions"

#Region "Sensor"

#Region "Standard Sensor"

        ''' <summary>
        ''' Renders one StandardSensor. The caller receives the element list (rebuilt from empty on
        ''' every call) and the final center line in output coordinates through the ByRef
        ''' parameters. scaleFactor multiplies every template pixel size. A stemLength of 0 asks
        ''' this function to pick a default length.
        ''' </summary>
        Private Shared Function GetImage_Sensor_StandardSensor(
                ByVal scaleFactor As Double,
                ByVal s As StandardSensor,
                ByVal displaySettings As DisplaySettings,
                ByVal includeMarkup As Boolean,
                ByVal stemLength As Integer,
                ByRef elements As List(Of DrawingImageElement),
                ByRef centerLineY As Integer
        ) As Image
            ' Rejects an unknown sensor type before any image work starts.
            If s.SensorType = ISensor.SensorTypes.Unknown Then Throw New Exception("Sensor Type Unknown")

            Dim resultImage As Image
            Dim d As ImageDraw = GetImageDraw()
            ' These sizes are Double products stored in Integer, so VB rounds them to even on
            ' ties: scaleFactor 0.5 gives 37.5, which becomes 38, and 0.5 * 37.5 = 18.75 becomes
            ' 19.
            Dim imageStemTipClearanceOffset As Integer = scaleFactor * 75
            Dim imagePottingHeight As Integer = scaleFactor * 75
            Dim imageDimensionConnectorLength As Integer = scaleFactor * DRAWING_DIMENSION_ENDLINE_LENGTH
            Dim imageODRadiusOffset As Integer = scaleFactor * 37.5
            Dim maxHeight As Integer = 0
            Dim overallWidth As Integer = 0
            ' Folder for the tag images chosen near the end of the function.
            Dim imageDirectory As String = "~/common/images/templates_new/misc/"

            elements = New List(Of DrawingImageElement)
            Dim topElements As New List(Of DrawingImageElement)
            Dim leadWireElements As New List(Of DrawingImageElement)
            Dim fittingElements As New List(Of DrawingImageElement)
            Dim stemElements As New List(Of DrawingImageElement)
            Dim headElement As DrawingImageElement = Nothing
            Dim leadWireElement As DrawingImageElement = Nothing
            Dim fittingElement As DrawingImageElement = Nothing
            Dim stemElement As DrawingImageElement = Nothing
            Dim tagElement As DrawingImageElement = Nothing
            ' Thread overlap for the head connection size; the same helper gives the extra overlap
            ' applied to double or reversed-thread fittings below.
            Dim overlap As Integer = GetThreadOverlap(scaleFactor, s.ColdEndTermination.HeadConnectionSize)
            Dim overallWidthToColdEnd As Integer = 0
            Dim overallWidthOffset As Integer = 0
            Dim includeLeadWire As Boolean = True
            Dim transitionLength As Integer = 0
            ' Horizontal amount by which the lead wire slides back under the cold end. The head,
            ' terminal block and transmitter branches zero it; the connector branch keeps it.
            Dim flexOverlap As Integer = GetFlexOverlap(scaleFactor, s)
            Dim fittingCenterLine As Integer = 0
            Dim overallWidthToPottingOffset As Integer = 0
            Dim fittingLength As Integer = 0
            ' Default fitting depth when no cold-end part is drawn. Each cold-end branch lowers it
            ' to 995 and the potting depth to 990, so both come before the 1000-depth cold end in
            ' the sorted draw list.
            Dim fittingZValue As Integer = 1000
            Dim stemDiameterString As String = GetStemDiameterString(s)
            Dim overallWidthToStemTip As Integer = 0
            Dim pottingZValue As Integer = 0
            Dim includePotting As Boolean = True
            Dim overallWidthToBeadedThermocoupleBead As Integer = 0
            Dim fillerCenterLine As Integer = 0

            ' Head
            If s.ColdEndTermination.IsHead Or s.SensorType = ISensor.SensorTypes.Bimetal Then
                ' Bimetal sensors always take this head branch, whatever their termination. No
                ' cold-end part here draws separate lead wire or potting unless HasLeadWire turns
                ' the lead wire back on below.
                includeLeadWire = False
                includePotting = False

                headElement = CreateImageElement("Head", GetImage_Sensor_StandardSensor_ColdEndTermination_Head(scaleFactor, includeMarkup, s, centerLineY, topElements))
                headElement.VerticalCenterLine = centerLineY
                headElement.Depth = 1000
                overallWidthToColdEnd = headElement.Width
                ' The head's padding is later subtracted from every X and from the overall width,
                ' so the next part starts inside the head's padded margin instead of after it.
                overallWidthOffset = scaleFactor * DRAWING_HEAD_HPADDING
                pottingZValue = headElement.Depth - 10
                fittingZValue = headElement.Depth - 5
                imageStemTipClearanceOffset = 0
                flexOverlap = 0
                elements.Add(headElement)

                ' Connector
            ElseIf s.ColdEndTermination.IsConnector Then
                includeLeadWire = False
                includePotting = False

                ' The connector branch leaves overallWidthOffset at 0 and keeps flexOverlap, so a
                ' following lead wire still tucks under the connector.
                headElement = CreateImageElement("ColdEndAssembly", GetImage_Sensor_StandardSensor_ColdEndTermination_Connector(scaleFactor, includeMarkup, s, displaySettings, centerLineY, topElements))
                headElement.VerticalCenterLine = centerLineY
                headElement.Depth = 1000
                overallWidthToColdEnd = headElement.Width
                pottingZValue = headElement.Depth - 10
                fittingZValue = headElement.Depth - 5
                elements.Add(headElement)

                ' Terminal Block
            ElseIf s.ColdEndTermination.IsOpenTerminalBlock Then
                includeLeadWire = False
                includePotting = False

                headElement = CreateImageElement("TerminalBlock", GetImage_Sensor_StandardSensor_ColdEndTermination_TerminalBlock(scaleFactor, includeMarkup, s, centerLineY, topElements))
                headElement.VerticalCenterLine = centerLineY
                headElement.Depth = 1000
                overallWidthToColdEnd = headElement.Width
                overallWidthOffset = 0
                pottingZValue = headElement.Depth - 10
                fittingZValue = headElement.Depth - 5
                imageStemTipClearanceOffset = 0
                flexOverlap = 0
                elements.Add(headElement)

                ' Transmitter
            ElseIf s.ColdEndTermination.IsOpenTransmitter Then
                includeLeadWire = False
                includePotting = False

                headElement = CreateImageElement("Transmittter", GetImage_Sensor_StandardSensor_ColdEndTermination_Transmitter(scaleFactor, includeMarkup, s, centerLineY, topElements))
                headElement.VerticalCenterLine = centerLineY
                headElement.Depth = 1000
                overallWidthToColdEnd = headElement.Width
                overallWidthOffset = 0
                pottingZValue = headElement.Depth - 10
                fittingZValue = headElement.Depth - 5
                imageStemTipClearanceOffset = 0
                flexOverlap = 0
                elements.Add(headElement)
            End If

            ' overallWidth starts negative by the head padding because the loop below adds the
            ' full width of every element not excluded from the overall width. The padded region
            ' is shared between the head and the next part.
            overallWidth -= overallWidthOffset
            ' Where the stem would start with no lead wire or fitting: a 300 px head with 20 px
            ' padding puts the stem at X 280.
            overallWidthToStemTip += overallWidthToColdEnd - overallWidthOffset

            ' HasLeadWire forces the lead wire on even under a head. Otherwise it stays on only
            ' when none of the cold-end branches matched.
            includeLeadWire = If(s.HasLeadWire, True, includeLeadWire)

            ' Not initialised here, so it is 0 until the stem helper supplies it. It is passed to
            ' the stem helper and used for the OD arrows and offsets afterwards.
            Dim bendDiameter As Integer

            ' Lead Wire
            If includeLeadWire Then
                ' The lead wire's X is moved to the cold end's right edge, less padding and flex
                ' overlap. A 300 px connector with a 15 px flex overlap shifts it 285 px.
                leadWireElement = CreateImageElement("LeadWireAssembly", GetImage_Sensor_StandardSensor_LeadWireAssembly(scaleFactor, includeMarkup, s, displaySettings, centerLineY, leadWireElements))
                leadWireElement.Depth = 100
                leadWireElement.X += overallWidthToColdEnd - (overallWidthOffset + flexOverlap)
                transitionLength = leadWireElement.Width
                ' The width loop later adds every element's full width, so overlaps are subtracted
                ' up front to keep the canvas width equal to the visible span.
                overallWidth -= flexOverlap
                ' The stem now starts after the lead wire instead of the cold end.
                overallWidthToStemTip = overallWidthToColdEnd + transitionLength - (overallWidthOffset + flexOverlap)
                elements.Add(leadWireElement)

                ' Don't Include Potting if Lead Wire is PVC Coil Cord
                If (s.LeadWire.IsPVCCoilCord) Then includePotting = False

                ' Don't Include Potting if Lead Wire Is Within Flex
                ' We do not need to show potting because we are already showing potting with the diameter is extends to
                If (s.Armor.IsFlex And s.HasLeadWire) Then includePotting = False

                ' Don't Include Potting if Has Transition that is not Cuttable
                If (s.HasTransition And Not s.Transition.TransitionType = TransitionProperties.TransitionTypes.Cuttable) Then includePotting = False
            End If

            ' Attaching Device
            If s.HasAttachingDevice Then
                ' The code reads fillerCenterLine, fittingLength and fittingCenterLine back from
                ' this call. fillerCenterLine also feeds the stem helper so the stem lines up with
                ' the fitting bore.
                fittingElement = CreateImageElement("FittingAssembly", GetImage_Sensor_AttachingDevice(scaleFactor, includeMarkup, s, displaySettings, fillerCenterLine, fittingLength, fittingCenterLine, fittingElements))
                fittingElement.VerticalCenterLine = fillerCenterLine
                fittingElement.Depth = fittingZValue
                ' Potting sits 10 below the fitting in depth order.
                pottingZValue = fittingElement.Depth - 10

                ' For Non Compression Design Assemblies that have Adjustable Springs
                ' Always Collapse the Fitting Overlap
                ' Except for Lead Wire Exception
                ' In the Case They Have a Head and No Lead Wire
                ' We want to see the Overlap for the Attaching Device and the Cold End Head
                If s.HasLeadWire Or (Not s.ColdEndTermination.IsHead And Not s.AttachingDevice.IsAdjustableSpring) Then fittingLength = 0
                overallWidth -= fittingLength

                Dim overallWidthToAttachingDeviceStartOffset As Integer = 0
                ' Remove Overlap for Double Threaded and Single Thread Reversed Fittings if Collapsing it and Offsetting Based on the Transition, Lead Wire, etc
                ' Except for Lead Wire Exception
                ' In the Case They Have a Head and No Lead Wire
                ' We want to see the Overlap for the Attaching Device and the Cold End Head
                If s.ColdEndTermination.IsHead And Not s.HasLeadWire Then
                    ' A head without lead wire also needs the thread overlap removed for
                    ' double-threaded and single-reversed-threaded fittings, so the fitting
                    ' visibly screws into the head.
                    If s.AttachingDevice.IsDoubleThreaded Or s.AttachingDevice.IsSingleReversedThreaded Then overallWidthToAttachingDeviceStartOffset = GetThreadOverlap(scaleFactor, s.ColdEndTermination.HeadConnectionSize)
                End If
                overallWidth -= overallWidthToAttachingDeviceStartOffset

                ' The fitting's left edge is the end of the cold end plus transition, minus all
                ' overlaps. For example, 300 + 0 - (20 + 0 + 40 + 0) = 240.
                fittingElement.X = overallWidthToColdEnd + transitionLength - (overallWidthOffset + flexOverlap + fittingLength + overallWidthToAttachingDeviceStartOffset)
                overallWidthToPottingOffset = fittingElement.Width - fittingLength
                elements.Add(fittingElement)

                ' For adjustable springs the fitting moves left by the unscaled tube padding, and
                ' its whole width is removed from the overall width. overallWidthToStemTip is left
                ' unchanged, so the stem starts where the fitting starts and runs through it.
                If s.AttachingDevice.IsAdjustableSpring Then
                    Dim adjustableSpringOffset As Integer = DRAWING_TUBE_HPADDING
                    fittingElement.X -= adjustableSpringOffset
                    overallWidth -= fittingElement.Width
                ElseIf Not s.SensorType = ISensor.SensorTypes.Bimetal And s.AttachingDevice.IsCompressionDesign And s.AttachingDevice.IsSingleThreaded Then
                    overallWidth -= fittingElement.Width
                ElseIf s.SensorType = ISensor.SensorTypes.Bimetal Then
                    ' Modify Overall with to Stem Tip so the Bimetal Accounts for Compression Nut/Ferrule
                    overallWidthToStemTip = fittingElement.X

                    If s.AttachingDevice.HasUnionOrCoupling Then
                        Dim fittingNutElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(fittingElements, String.Concat(If(s.AttachingDevice.HasCoupling, "Coupling", "Union"), "Element"), False)
                        If fittingNutElement IsNot Nothing Then
                            overallWidthToStemTip += fittingNutElement.X + fittingNutElement.Width
                        End If
                    ElseIf s.AttachingDevice.IsCompressionDesign Then
                        overallWidthToStemTip += fittingElement.Width - GetFittingThreadLength(scaleFactor, s)
                    End If
                Else
                    ' Otherwise the stem starts at the fitting's right edge.
                    overallWidthToStemTip = fittingElement.X + fittingElement.Width
                End If
            End If

            ' Stem
            If stemLength = 0 Then
                ' Default stem length is 1200 scaled px. Reduced, gas/air and enlarged tips add
                ' 500, and the fitting width (or 500 without a fitting) is added too. At
                ' scaleFactor 0.5 with a reduced tip and no fitting: 600 + 250 + 250 = 1100.
                stemLength = scaleFactor * 1200
                Select Case s.MeasuringJunction.MeasuringJunctionType
                    Case MeasuringJunctionProperties.MeasuringJunctionTypes.Grounded_ReducedTip,
                            MeasuringJunctionProperties.MeasuringJunctionTypes.Grounded_GasAir,
                            MeasuringJunctionProperties.MeasuringJunctionTypes.Grounded_EnlargedTip,
                            MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded_ReducedTip,
                            MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded_GasAir,
                            MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded_EnlargedTip,
                            MeasuringJunctionProperties.MeasuringJunctionTypes.Exposed_GasAir
                        stemLength += Math.Round(scaleFactor * 500)
                End Select

                If s.HasAttachingDevice Then
                    stemLength += fittingElement.Width
                Else
                    stemLength += Math.Round(scaleFactor * 500)
                End If
            End If

            ' These start at 0 (bendCenterLine takes bendDiameter's current value). The markup
            ' code reads them after the stem helper has run.
            Dim bendSectionLength As Integer = 0
            Dim bendCenterLine As Integer = bendDiameter
            Dim bendAngle As Integer = 0
            Dim fillerSectionLength As Integer = 0
            ' The stem helper receives the target length and the fitting's filler center line. The
            ' later code relies on the bend and filler values it supplies.
            stemElement = CreateImageElement("StemAssembly", GetImage_Sensor_StandardSensor_Stem(
                scaleFactor, includeMarkup, s, displaySettings, stemLength, bendDiameter, bendSectionLength, bendCenterLine,
                fillerSectionLength, bendAngle, fillerCenterLine, stemElements
            ))
            ' The stem aligns on the same filler center line as the fitting, and its Depth matches
            ' the potting depth.
            stemElement.VerticalCenterLine = fillerCenterLine
            stemElement.Depth = pottingZValue
            stemElement.X = overallWidthToStemTip
            elements.Add(stemElement)

            ' L measures only the straight stem: a 1150 px stem image with a 50 px filler section
            ' gives L = 1100.
            stemLength = stemElement.Width - fillerSectionLength

            ' Beaded thermocouples never show potting, whatever was decided above.
            If s.SensorType = ISensor.SensorTypes.BeadedThermocouple Then includePotting = False

            ' Potting
            If includePotting Then
                Dim pottingFilePath As String = "~/common/images/templates_new/stems/"
                ' The potting image is picked by the stem diameter string and scaled like every
                ' other part.
                Dim pottingFileName As String = String.Concat(pottingFilePath, "potting_", stemDiameterString, ".png")
                Dim pottingImage As Image = GetImage(pottingFileName, scaleFactor)
                Dim pottingElement As DrawingImageElement = CreateImageElement("PottingElement", pottingImage)
                ' The highest depth puts potting last in the sorted list. It is excluded from the
                ' width because it hangs off the left of the fitting or stem, inside the margin
                ' added at the end.
                pottingElement.Depth = 100000
                pottingElement.ExcludeFromOverallWidth = True

                ' Potting abuts the fitting's left edge, except for adjustable springs and
                ' fitting-less sensors, where it abuts the stem.
                If s.HasAttachingDevice And Not s.AttachingDevice.IsAdjustableSpring Then
                    pottingElement.X = fittingElement.X - pottingElement.Width
                Else
                    pottingElement.X = stemElement.X - pottingElement.Width
                End If

                elements.Add(pottingElement)
            End If

            ' Update Center Line and Sort Z-Order
            centerLineY = DrawingImageElement.GetMaxVerticalCenterLine(elements)
            ' List.Sort is not stable, so elements with equal Depth may swap order.
            elements.Sort(Function(x, y) x.Depth.CompareTo(y.Depth))

            ' Add To Draw List
            For Each element In elements
                ' Sums the visible widths. The overlaps subtracted earlier cancel the parts that
                ' are counted twice.
                If Not element.ExcludeFromOverallWidth Then overallWidth += element.Width
                element.Y += If(centerLineY > element.VerticalCenterLine, centerLineY - element.VerticalCenterLine, 0)
                ' maxHeight is the lowest bottom edge seen, which becomes the canvas height unless
                ' markup or the tag extend it.
                maxHeight = If(element.Y + element.Height > maxHeight, element.Y + element.Height, maxHeight)
                d.Elements.Add(element)
            Next

            ' Markup
            If includeMarkup Then
                Dim markupElements As New List(Of DrawingImageElement)

                ' Dimensions - L
                Dim dimensionLOverlapDeltaY As Integer = 0
                ' The L dimension spans the straight stem length computed above.
                Dim dimensionLLength As Integer = stemLength
                Dim dimensionLOffset As Integer = imageDimensionConnectorLength
                Dim dimensionLLabelOffset As Integer = dimensionLOffset

                If s.SensorType = ISensor.SensorTypes.Bimetal Then
                    If Not fittingElement Is Nothing Then
                        ' Integer division assignment: with a fitting on a bimetal sensor, an
                        ' offset of 60 becomes 20 for compression designs with a union or
                        ' coupling, otherwise 30.
                        dimensionLOffset /= If((s.AttachingDevice.IsCompressionDesign And s.AttachingDevice.HasUnionOrCoupling) = True, 3, 2)
                    End If
                End If

                ' Single-threaded compression fittings with a union or coupling raise the
                ' dimension further: 60 becomes 90.
                If (s.AttachingDevice.HasUnionOrCoupling And s.AttachingDevice.IsCompressionDesign And s.AttachingDevice.IsSingleThreaded) Then dimensionLOffset *= 1.5

                ' Vertical offset is 7% of the horizontal one; 90 gives 6.3, stored as 6.
                Dim dimensionLOffsetVertical As Integer = 0.07 * dimensionLOffset
                Dim fittingDelta As Integer = (bendCenterLine - bendDiameter) / 2

                Dim dimensionLElement As DrawingImageElement = GetDrawingElement_Dimension_Horizontal(d, "SensorDimension_L", scaleFactor, dimensionLLength, dimensionLOffset, dimensionLLabelOffset, dimensionLOffsetVertical, "L")
                markupElements.Add(dimensionLElement)
                ' L starts at the stem's left edge.
                dimensionLElement.X = stemElement.X

                ' When the fitting reported a center line, L is placed at the fitting's top,
                ' raised by half the offset for union or coupling compression single-thread
                ' fittings. A result of 0 or less would leave the image, so the whole drawing is
                ' pushed down by that amount instead: fitting Y 20 with offset 90 gives -25, a
                ' shift of 25.
                If fittingCenterLine > 0 Then
                    Dim dimensionLY As Integer = (fittingElement.Y - If(s.AttachingDevice.HasUnionOrCoupling And s.AttachingDevice.IsCompressionDesign And s.AttachingDevice.IsSingleThreaded, Math.Round(dimensionLOffset / 2), 0))
                    If dimensionLY > 0 Then
                        dimensionLElement.Y = dimensionLY
                    Else
                        dimensionLOverlapDeltaY = Math.Abs(dimensionLY)
                    End If
                Else
                    ' Without a fitting, L's bottom must clear the stem radius plus the OD offset.
                    ' If that height exceeds half the drawing, everything shifts down by the
                    ' excess; otherwise L is placed above the center line. With L 40, bend 20, OD
                    ' 38 and maxHeight 300: 88 - 150 < 0, so Y = centerLineY - 88. An exact 0
                    ' leaves Y unchanged.
                    Dim dimensionStemCenterLine As Integer = dimensionLElement.Height + Math.Round(bendDiameter / 2) + imageODRadiusOffset
                    dimensionLOverlapDeltaY = (dimensionStemCenterLine - Math.Round(maxHeight / 2))
                    If (dimensionLOverlapDeltaY < 0) Then dimensionLElement.Y = (centerLineY - dimensionStemCenterLine)
                    dimensionLOverlapDeltaY = If(dimensionLOverlapDeltaY > 0, dimensionLOverlapDeltaY, 0)
                End If

                ' The shift is applied to the height, the center line and every part element, so
                ' later markup positions are computed in shifted coordinates.
                maxHeight += dimensionLOverlapDeltaY
                centerLineY += dimensionLOverlapDeltaY

                For Each element In elements
                    element.Y += dimensionLOverlapDeltaY
                Next

                ' Add right side endline if Dimension L length is longer than OD dimension line
                Dim dimensionLRightEndlineY As Integer = dimensionLElement.Y + dimensionLElement.Height
                ' Gap from L's bottom down to the stem's top surface. With centerLineY 200, bend
                ' 20 and L bottom 100, the gap is 90. It exceeds 38, so a 52 px extension (plus
                ' any tip extension) is drawn.
                Dim dimensionLRightEndlineExtensionYLength As Double = centerLineY - Math.Round(bendDiameter / 2) - dimensionLRightEndlineY
                Dim tipEndlineExtensionLength As Double = GetTipEndlineExtensionLength(scaleFactor, s.MeasuringJunction)

                If (dimensionLRightEndlineExtensionYLength > imageODRadiusOffset Or tipEndlineExtensionLength > 0) Then
                    Dim dimensionLRightEndlineElement As DrawingImageElement = GetDrawingElement_Line(d, "SensorDimension_L_RightEndlineExtension", scaleFactor, LineOrientation.Vertical, dimensionLRightEndlineExtensionYLength - imageODRadiusOffset + tipEndlineExtensionLength)
                    ' Placed at L's right end, pulled back 4 scaled px so it meets L's end line.
                    dimensionLRightEndlineElement.X = dimensionLElement.X + dimensionLElement.Width - Math.Round(scaleFactor * 4)
                    dimensionLRightEndlineElement.Y = dimensionLElement.Y + dimensionLLabelOffset
                    markupElements.Add(dimensionLRightEndlineElement)
                End If

                ' Dimension - Tip Groove to Tip Groove Distance
                Dim stemTipGrooveElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(stemElements, "StemTipElement", False)
                ' Horizontal spot for the OD arrows: the stem tip element's X less one third of
                ' DRAWING_DPI scaled px, measured from L's X.
                Dim dimensionLOffsetHorizontalToTipGroove As Integer = stemTipGrooveElement.X - (scaleFactor * DRAWING_DPI * (1 / 3))
                ' OD arrows span the bend diameter and are centered on the final center line,
                ' ending at the tip-groove spot.
                Dim dimensionTipGrooveToTIPGrooveElement As DrawingImageElement = GetDrawingElement_Dimension_Outer(d, "arrows_od", scaleFactor, Orientations.Vertical, bendDiameter)
                dimensionTipGrooveToTIPGrooveElement.Y = (centerLineY - Math.Round(dimensionTipGrooveToTIPGrooveElement.Height / 2))
                dimensionTipGrooveToTIPGrooveElement.X = dimensionLElement.X + dimensionLOffsetHorizontalToTipGroove - dimensionTipGrooveToTIPGrooveElement.Width
                markupElements.Add(dimensionTipGrooveToTIPGrooveElement)

                ' A vertical leader rises from the middle of the arrows. A horizontal leader runs
                ' left from its top, and the label sits left of that with an OD-offset gap.
                ' Reduced-tip junctions are labelled ODX2.
                Dim dimensionVLine As DrawingImageElement = GetDrawingElement_Line(d, "vline_od", scaleFactor, LineOrientation.Vertical, imageODRadiusOffset)
                dimensionVLine.Y = dimensionTipGrooveToTIPGrooveElement.Y - dimensionVLine.Height
                dimensionVLine.X = dimensionTipGrooveToTIPGrooveElement.X + Math.Round((dimensionTipGrooveToTIPGrooveElement.Width - dimensionVLine.Width) / 2)
                markupElements.Add(dimensionVLine)

                Dim dimensionHLine As DrawingImageElement = GetDrawingElement_Line(d, "hline_od", scaleFactor, LineOrientation.Horizontal, imageODRadiusOffset)
                dimensionHLine.Y = dimensionVLine.Y - dimensionHLine.Height
                dimensionHLine.X = dimensionVLine.X - dimensionHLine.Width + dimensionVLine.Width
                markupElements.Add(dimensionHLine)

                Dim odLabelImage As DrawingImageElement = GetDrawingElement_Label(d, "OD", scaleFactor, LineOrientation.Horizontal, If(s.MeasuringJunction.IsReducedTipType, "ODX2", "OD"), 0, 0)
                odLabelImage.Y = dimensionHLine.Y - Math.Round((odLabelImage.Height + dimensionHLine.Height) / 2)
                odLabelImage.X = dimensionHLine.X - (odLabelImage.Width + imageODRadiusOffset)
                markupElements.Add(odLabelImage)

                ' Dimension - Lead Wire
                If includeLeadWire Then
                    Dim dimensionLwLelement As DrawingImageElement = Nothing
                    Dim dimensionLwHorizontalLineLenghtElement As DrawingImageElement = Nothing
                    Dim leadWireWireElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(leadWireElements, "LeadWire", False)
                    Dim armorElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(leadWireElements, "Armor")
                    Dim flexExtensionElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(leadWireElements, "FlexExtension")
                    Dim leadWireWidth As Integer = 0
                    ' The default spread comes from the helper. When an armor element exists and
                    ' the lead is not a PVC coil cord, the taller of the armor and flex extension
                    ' heights replaces it.
                    Dim armorSpread As Integer = GetArmorSpread(scaleFactor, s)
                    Dim wireCount As Integer = 2
                    If Not leadWireWireElement Is Nothing Then
                        leadWireWidth = leadWireWireElement.Height
                        wireCount = leadWireWireElement.GetAttribute("WireCount", wireCount)
                    End If

                    If armorSpread > 0 Then
                        If Not armorElement Is Nothing Then
                            If Not s.LeadWire.IsPVCCoilCord Then
                                armorSpread = armorElement.Height
                                If (Not flexExtensionElement Is Nothing) Then If (flexExtensionElement.Height > armorElement.Height) Then armorSpread = flexExtensionElement.Height
                            End If
                        End If
                    End If

                    Dim dimensionLwVerticalBottomOffset As Integer = 0
                    Dim dimensionLwLength As Integer = dimensionLOffset
                    ' Under a head the LW dimension uses the plain offset. Otherwise its leg
                    ' reaches from the center line up past half the armor and wire bundle and the
                    ' OD offset. With centerLineY 200, spread 60, wire 20: 200 - (40 + 38) = 122.
                    If Not s.ColdEndTermination.IsHead Then
                        dimensionLwLength = centerLineY - (Math.Round((armorSpread + leadWireWidth) / 2) + imageODRadiusOffset)
                    End If

                    Dim bendDepressedLength As Integer = 0
                    ' A leg shorter than twice the vertical offset leaves no room, so the drawing
                    ' is pushed down instead. With offset 60, vertical 4 and length 5: 60 - (5 -
                    ' 8) = 63 px, and the leg becomes 60.
                    If (dimensionLwLength < (2 * dimensionLOffsetVertical)) Then
                        bendDepressedLength = dimensionLOffset - (dimensionLwLength - (2 * dimensionLOffsetVertical))
                        dimensionLwLength = dimensionLOffset
                    End If

                    ' Lead Wire Lower Dimension (LWNoArmor)
                    Dim labelOffsetRight As Integer = dimensionLOffset
                    Dim lwNoArmorSpreadWidth As Integer = 0
                    ' Three cases follow: a sensor without a separate lead wire (not beaded) gets
                    ' a fixed-length 4-inch or 102 mm wire dimension; beaded thermocouples get a 3
                    ' or 2 length label chosen by LeadWireLength; everything else gets an LW
                    ' dimension shaped by its armor.
                    If Not s.HasLeadWire And s.SensorType <> ISensor.SensorTypes.BeadedThermocouple Then
                        If Not (leadWireWireElement Is Nothing) Then
                            lwNoArmorSpreadWidth = leadWireWireElement.Width
                            ' The label offset drops to 0 when the wire width happens to equal L's
                            ' X; unit labels follow displaySettings.
                            dimensionLwHorizontalLineLenghtElement = GetDrawingElement_Dimension_Horizontal(d, "LeadWireDimension_4", scaleFactor, lwNoArmorSpreadWidth, True, dimensionLwLength, If(lwNoArmorSpreadWidth = dimensionLElement.X, 0, labelOffsetRight), dimensionLOffsetVertical, If(displaySettings.DimensionUnits = Utilities.EngineeringUtil.UnitStandards.Metric, "mm_102", "Inches_4"))
                        End If
                    ElseIf (s.SensorType = ISensor.SensorTypes.BeadedThermocouple) Then
                        If Not leadWireWireElement Is Nothing Then
                            lwNoArmorSpreadWidth = leadWireWireElement.Width
                            Dim dimensionLwQualifierString As String = String.Empty
                            If (s.BeadedThermocouple.LeadWireLength = 3) Then
                                dimensionLwQualifierString = If(displaySettings.DimensionUnits = Utilities.EngineeringUtil.UnitStandards.Metric, "mm_76", "Inches_3")
                            Else
                                dimensionLwQualifierString = If(displaySettings.DimensionUnits = Utilities.EngineeringUtil.UnitStandards.Metric, "mm_51", "Inches_2")
                            End If
                            dimensionLwHorizontalLineLenghtElement = GetDrawingElement_Dimension_Horizontal(d, String.Concat("LeadWireDimension_", dimensionLwQualifierString), scaleFactor, lwNoArmorSpreadWidth, True, dimensionLwLength, If(lwNoArmorSpreadWidth = dimensionLElement.X, 0, labelOffsetRight), dimensionLOffsetVertical, dimensionLwQualifierString)
                        End If
                    Else
                        ' Armored leads, unless bare wire outside remote mount, dimension the
                        ' armor. Flex or remote mount measure the armor less its flex overlap and
                        ' add a 6-inch or 152 mm dimension over the exposed wire and flex
                        ' extension. Other armor adds the cable clamp bushing size.
                        If s.HasArmor And (Not s.LeadWire.IsBareWire Or s.ConfigurationType = StandardSensor.ConfigurationTypes.RemoteMount) Then
                            Dim armorContainerElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(leadWireElements, "ArmorAssembly")
                            If Not armorElement Is Nothing Then
                                If s.Armor.IsFlex Or s.ConfigurationType = StandardSensor.ConfigurationTypes.RemoteMount Then
                                    If Not armorContainerElement Is Nothing And Not armorElement Is Nothing Then
                                        lwNoArmorSpreadWidth = armorElement.Width - flexOverlap
                                        dimensionLwLelement = GetDrawingElement_Dimension_Horizontal(d, "LeadWireDimension_LW", scaleFactor, lwNoArmorSpreadWidth, True, labelOffsetRight, If(s.HasTransition And Not s.Transition.TransitionType = TransitionProperties.TransitionTypes.Cuttable Or s.HasAttachingDevice And Not (s.AttachingDevice.IsAdjustableSpring Or s.AttachingDevice.IsCompressionDesign), labelOffsetRight, 0), dimensionLOffsetVertical, "LW")
                                        ' The LW dimension's X is the sum of the nested element
                                        ' offsets, so it starts where the armor visibly starts
                                        ' after the flex overlap.
                                        dimensionLwLelement.X = leadWireElement.X + armorContainerElement.X + armorElement.X + flexOverlap
                                        If Not leadWireWireElement Is Nothing Or Not flexExtensionElement Is Nothing Then
                                            lwNoArmorSpreadWidth = (If(leadWireWireElement Is Nothing, 0, leadWireWireElement.Width)) + (If(flexExtensionElement Is Nothing, 0, flexExtensionElement.Width))
                                            dimensionLwHorizontalLineLenghtElement = GetDrawingElement_Dimension_Horizontal(d, "LeadWireDimension_6", scaleFactor, lwNoArmorSpreadWidth, True, dimensionLwLength, If(bendDepressedLength > 0 Or s.ConfigurationType = StandardSensor.ConfigurationTypes.RemoteMount Or (s.ElementTypeNumber > 1 And s.ColdEndTermination.IsConnector), labelOffsetRight, 0), dimensionLOffsetVertical, If(displaySettings.DimensionUnits = Utilities.EngineeringUtil.UnitStandards.Metric, "mm_152", "Inches_6"))
                                            dimensionLwHorizontalLineLenghtElement.X = leadWireElement.X
                                        End If
                                    End If
                                Else
                                    If s.LeadWire.IsPVCCoilCord Then
                                        ' Ignore wire count because this is the outer dimension of the PVC Coil Chord
                                        If Not armorElement Is Nothing Then
                                            ' The PVC coil cord's outer dimension adds armor, wire
                                            ' and bushing widths and ignores the wire count.
                                            lwNoArmorSpreadWidth = armorElement.Width + (If(leadWireWireElement IsNot Nothing, leadWireWireElement.Width, 0)) + (If(s.HasCableClampBushing, GetCableClampBushingSize(scaleFactor, s), 0))
                                            dimensionLwLelement = GetDrawingElement_Dimension_Horizontal(d, "LeadWireDimension_LWPVC", scaleFactor, lwNoArmorSpreadWidth, dimensionLwLength, labelOffsetRight, dimensionLOffsetVertical, "LW")
                                            dimensionLwVerticalBottomOffset = leadWireWidth

                                            If leadWireWireElement Is Nothing Then
                                                dimensionLwLelement.X = leadWireElement.X + armorContainerElement.X + armorElement.X - If(s.HasCableClampBushing, GetCableClampBushingSize(scaleFactor, s), 0)
                                            End If
                                        End If
                                    Else
                                        lwNoArmorSpreadWidth = armorElement.Width + (If(s.HasCableClampBushing, GetCableClampBushingSize(scaleFactor, s), 0))
                                        If Not leadWireWireElement Is Nothing Then
                                            lwNoArmorSpreadWidth += leadWireWireElement.Width
                                        End If
                                        dimensionLwLelement = GetDrawingElement_Dimension_Horizontal(d, "LeadWireDimension_LWNonFlex", scaleFactor, lwNoArmorSpreadWidth, dimensionLwLength, If(s.AttachingDevice.IsCompressionDesign And s.AttachingDevice.IsSingleThreaded, 0, labelOffsetRight), dimensionLOffsetVertical, "LW")

                                        If leadWireWireElement Is Nothing Then
                                            ' Without a wire element the dimension starts at the
                                            ' armor, moved left by the bushing. Otherwise only the
                                            ' bushing shift is applied to the helper's default X.
                                            dimensionLwLelement.X = leadWireElement.X + armorContainerElement.X + armorElement.X - If(s.HasCableClampBushing, GetCableClampBushingSize(scaleFactor, s), 0)
                                        Else
                                            dimensionLwLelement.X -= If(s.HasCableClampBushing, GetCableClampBushingSize(scaleFactor, s), 0)
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Unarmored leads measure only the wire element.
                            If Not leadWireWireElement Is Nothing Then
                                lwNoArmorSpreadWidth = leadWireWireElement.Width
                                dimensionLwLelement = GetDrawingElement_Dimension_Horizontal(d, "LeadWireDimension_LWNoArmor", scaleFactor, lwNoArmorSpreadWidth, True, dimensionLwLength, If(bendDepressedLength > 0 Or (s.HasAttachingDevice And Not (s.AttachingDevice.IsCompressionDesign And s.AttachingDevice.IsSingleThreaded) And Not s.AttachingDevice.IsAdjustableSpring), labelOffsetRight, 0), dimensionLOffsetVertical, "LW")
                            End If
                        End If
                    End If

                    ' Each lead wire dimension is added only when its case above produced it.
                    If Not dimensionLwHorizontalLineLenghtElement Is Nothing Then markupElements.Add(dimensionLwHorizontalLineLenghtElement)
                    If Not dimensionLwLelement Is Nothing Then markupElements.Add(dimensionLwLelement)

                    ' For a depressed bend, LW joins L's row when both lead dimensions exist.
                    ' Everything is then pushed down, except lead wire dimensions not ending in
                    ' _LW: their legs were already lengthened to the offset.
                    If bendDepressedLength > 0 Then
                        If Not dimensionLwLelement Is Nothing Then
                            If Not dimensionLwHorizontalLineLenghtElement Is Nothing Then dimensionLwLelement.Y = dimensionLElement.Y
                        End If

                        ' Move Down Elements based on the Bend Leg Depression
                        For Each element In elements
                            element.Y += bendDepressedLength
                        Next
                        For Each element In markupElements
                            If (element.Name.EndsWith("_LW") Or Not element.Name.StartsWith("LeadWireDimension")) Then element.Y += bendDepressedLength
                        Next

                        maxHeight += bendDepressedLength
                        centerLineY += bendDepressedLength
                    ElseIf s.ColdEndTermination.IsHead Then
                        If Not dimensionLwLelement Is Nothing Then
                            dimensionLwLelement.Y = dimensionLElement.Y
                        End If
                    ElseIf s.ElementTypeNumber > 1 And s.ColdEndTermination.IsConnector Then
                        If Not dimensionLwLelement Is Nothing Then
                            If Not dimensionLwHorizontalLineLenghtElement Is Nothing Then dimensionLwLelement.Y = dimensionLElement.Y
                        End If
                    End If

                End If
            End If

            If includeLeadWire Then
                ' Tags are drawn only with a lead wire and no head. Tag types without a listed
                ' image leave the name empty and add no tag.
                If s.TaggingProperties.HasTagType And Not s.ColdEndTermination.IsHead Then
                    Dim tagName As String = String.Empty
                    Select Case s.TaggingProperties.TagType
                        Case AssemblyItemTaggingProperties.TagTypes.Sensor_SSTag
                            tagName = String.Concat(imageDirectory, "sstag.png")
                        Case AssemblyItemTaggingProperties.TagTypes.Sensor_PaperTag, AssemblyItemTaggingProperties.TagTypes.Sensor_CalibrationTag
                            tagName = String.Concat(imageDirectory, "ptag.png")
                        Case AssemblyItemTaggingProperties.TagTypes.Sensor_PlasticTag
                            tagName = String.Concat(imageDirectory, "pltag.png")
                    End Select

                    If Not String.IsNullOrEmpty(tagName) Then
                        tagElement = CreateImageElement(d, "Tag", GetImage(tagName, scaleFactor))
                        ' The tag gets a Depth just above the lead wire and is excluded from the
                        ' width, so it does not widen the canvas.
                        tagElement.Depth = leadWireElement.Depth + 10
                        tagElement.ExcludeFromOverallWidth = True

                        Dim leadWireLastElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(leadWireElements, "LeadWire", True)
                        Dim armorContainerElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(leadWireElements, "ArmorAssembly", True)
                        Dim armorElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(leadWireElements, "Armor", True)
                        Dim flexExtensionElement As DrawingImageElement = DrawingImageElement.GetFirstElementByName(leadWireElements, "FlexExtension", True)

                        ' The tag hangs from the end of the armor when armor is drawn, otherwise
                        ' from the end of the last lead wire piece.
                        tagElement.X = leadWireElement.X
                        If Not armorContainerElement Is Nothing Then
                            If s.LeadWire.IsPVCCoilCord Then
                                tagElement.X += armorContainerElement.X + armorElement.X + armorElement.Width
                            ElseIf s.HasArmor And Not armorElement Is Nothing Then
                                tagElement.X += armorContainerElement.X + armorElement.X + armorElement.Width
                            End If
                        ElseIf Not leadWireLastElement Is Nothing Then
                            tagElement.X += leadWireLastElement.X + leadWireLastElement.Width
                        End If

                        ' The Pair's First is read as an extra horizontal shift and its Second as
                        ' the tag top's distance above the center line.
                        Dim relativeTagOffsetTopResults As System.Web.UI.Pair = GetTagLoopShift(scaleFactor, s, tagElement.Width)
                        Dim relativeTagOffsetTop As Integer = centerLineY - relativeTagOffsetTopResults.Second

                        tagElement.Y = relativeTagOffsetTop
                        tagElement.X += relativeTagOffsetTopResults.First

                        ' A tag reaching below the drawing raises maxHeight so the canvas is tall
                        ' enough.
                        Dim tagOverlapFitDelta As Integer = (tagElement.Y + tagElement.Height) - maxHeight
                        Dim tagOverlapWireDelta As Integer = maxHeight
                        If tagOverlapFitDelta > 0 Then
                            maxHeight += tagOverlapFitDelta
                        End If
                    End If
                End If
            End If

            ' Add Overall Width to Each Image Element
            overallWidth += imagePottingHeight
            For Each element In d.Elements
                If TypeOf element Is DrawingImageElement Then
                    element.X += imagePottingHeight
                End If
            Next

            ' Canvas size comes from the accumulated totals, not from the elements' bounds.
            d.Canvas.Height = maxHeight
            d.Canvas.Width = overallWidth

            Dim imageResult As New MemoryStream()
            ' In debug mode a copy is written under the temp storage path read from the app
            ' settings.
            If Mode_Debug Then d.Save(HostingEnvironment.MapPath(String.Concat("~", System.Configuration.ConfigurationManager.AppSettings("DataTempStoragePath"), "test_sensor.png")))

            ' The drawing is saved to memory and reloaded as a System.Drawing.Image for the
            ' caller.
            d.Save(imageResult)
            resultImage = Image.FromStream(imageResult)

            Return resultImage
        End Function

#End Region

#End Region

#End Region

    End Class

End Namespace
