' Builds two preview images for a standard sensor: a horizontal stem that ends at its tip, and the
' lead-wire assembly that runs from the cold end through any armor, transition, potting and
' cord-grip fitting. Each image starts as a list of DrawingImageElement pieces cut from PNG
' templates chosen by tip code and diameter code. Pieces are placed by adding earlier widths to
' each X, and Depth sets their layering. GetDrawingImage then composes them into one picture. Both
' builders also pass measurements and the element list back through ByRef parameters for the
' caller to position markup.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.HttpServerUtility
Imports LANDAVEL.Apps.Common.Core.Engineering
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Data

Imports Neodynamic.WebControls.ImageDraw

Namespace Core.Engineering
Partial Public NotInheritable Class DrawingHelper

#Region " Private Methods "

    ''' <summary>
    ''' Generates the image for a stem preview for a standard sensor.
    ''' </summary>
    Private Shared Function GetImage_Sensor_StandardSensor_Stem(scaleFactor As Double, includeMarkup As Boolean, s As Assemblies.Sensors.StandardSensor, displaySettings As DisplaySettings, stemLength As Integer, ByRef stemThickness As Integer, ByRef tipLength As Integer, ByRef tipWidth As Integer, ByRef tipOffsetX As Integer, ByRef breakX As Integer, ByRef centerlineY As Integer, ByRef elements As List(Of DrawingImageElement)) As Image
        ' Each call replaces the caller's list, so elements only ever holds this drawing's pieces;
        ' W and H stay 0 here and are handed straight to GetDrawingImage.
        Dim id As Neodynamic.WebControls.ImageDraw.ImageDraw = GetImageDraw()
        elements = New List(Of DrawingImageElement)
        Dim W As Integer = 0
        Dim H As Integer = 0

        ' Reset before GetDrawingImage receives it ByRef, so no value from an earlier call carries
        ' over.
        centerlineY = 0

        Dim rootFolder As String = "~/common/images/templates_new/stems/"

        ' Snapped diameter code used in every template name below, e.g. a 1/8 inch stem gives
        ' "1250".
        Dim diameterString As String = GetStemDiameterString(s)
        Dim tipTypeString As String = String.Empty
        ' Picks the tip code. A beaded thermocouple gives "beaded_" plus T or W for the junction,
        ' then D if dual and C if common junction, so a twisted welded dual common bead gives
        ' "beaded_TDC". A bimetal gives "G", and every other type uses the measuring junction's
        ' catalog symbol.
        Select Case s.SensorType
            Case Assemblies.Sensors.ISensor.SensorTypes.BeadedThermocouple
                tipTypeString = "beaded_"
                Select Case s.BeadedThermocouple.JunctionType
                    Case Assemblies.Sensors.BeadedThermocoupleProperties.JunctionTypes.TwistedWeldedBead : tipTypeString &= "T"
                    Case Assemblies.Sensors.BeadedThermocoupleProperties.JunctionTypes.WeldedBead : tipTypeString &= "W"
                End Select
                'Both options can/could occur in combination, but chose to code that return string in a more convenient way (closer to customer expectations)
                tipTypeString &= If(s.BeadedThermocouple.ElementType = ISensor.ElementTypes.Dual, "D", String.Empty) & If(s.BeadedThermocouple.IsCommonJunction, "C", String.Empty)
            Case Assemblies.Sensors.ISensor.SensorTypes.Bimetal : tipTypeString = "G"
            Case Else
                tipTypeString = Assemblies.Sensors.MeasuringJunctionProperties.GetTypeCatalogOption(s.MeasuringJunction.MeasuringJunctionType, s.SensorType, s.IsSanitary).CatalogSymbol
                'Some grounded tips have a '-#' string for the prefix (sizes) (ex: NA-4) to indicate going for a different thermowell, etc..
                If tipTypeString.EndsWith("2") Then
                    tipTypeString = Left(tipTypeString, tipTypeString.Length - 1)
                ElseIf tipTypeString = "N" And s.SensorType = ISensor.SensorTypes.RTD Then
                    tipTypeString = "U"
                End If
        End Select

        Dim stemFinalTipLength As Integer = 0
        'For stem general construction purposes, the stem should start at the bottom of the tip walls, allowing the rest of the drawing to move as needed, hiding the cylindrical portion of
        '   the tip (if any) inside the stem wall
        ' So we get a length measurement of the tip for when we actually add it to the image
        Dim stemFileName As String = rootFolder & "stem_section_" & diameterString & ".png"
        ' Example with tip code G, diameter 2500 and metric units: tip "tip_G_2500.png" and markup
        ' "tip_G_2500-infomm.png"; imperial drops the "mm".
        Dim tipFileName As String = rootFolder & "tip_" & tipTypeString & "_" & diameterString & ".png"
        Dim tipInfoFileName As String = rootFolder & "tip_" & tipTypeString & "_" & diameterString & "-info" & If(displaySettings.DimensionUnits = Utilities.EngineeringUtil.UnitStandards.Metric, "mm", String.Empty) & ".png"
        Dim stemLineFileName As String = rootFolder & "stem_line_" & diameterString & ".png"

        'Stem Drawing first (assume vertical for drawing methods, rotation later)
        Dim stemRepeater As Image = GetImage(stemLineFileName, scaleFactor)
        Dim stemTip As Image = GetImage(tipFileName, scaleFactor)
        Dim stemTipInfo As Image = Nothing

        Dim info As New List(Of DrawingImageElement)

        ' The markup image is loaded only if its file exists under the mapped server path;
        ' otherwise stemTipInfo stays Nothing, and the same check below skips the markup element.
        If includeMarkup Then
            If System.IO.File.Exists(HostingEnvironment.MapPath(tipInfoFileName)) Then stemTipInfo = GetImage(tipInfoFileName, scaleFactor)
        End If

        ' For a beaded tip the offset is the whole tip width; other tips take the
        ' junction-specific offset from GetTipOffset, which is 0 for junction types it does not
        ' list.
        tipLength = stemTip.Width
        If s.SensorType = Assemblies.Sensors.ISensor.SensorTypes.BeadedThermocouple Then
            tipOffsetX = stemTip.Width
        Else
            tipOffsetX = GetTipOffset(scaleFactor, s.MeasuringJunction)
        End If
        Dim tipLeadInLength As Integer = stemTip.Width - tipOffsetX

        Dim tipElement As DrawingImageElement = CreateImageElement("StemTipElement", stemTip)
        ' tipWidth is read from the element's Height, and stemThickness below is read the same way
        ' from the segment.
        tipWidth = tipElement.Height

        elements.Add(tipElement)

        ' Width starts at 0; for beaded thermocouples the element is never added, and for the
        ' others it is set to 4/3 of scaleFactor times DRAWING_DPI.
        Dim tipPinToStemSegmentElement As DrawingImageElement = CreateImageElement("StemSegmentElement", GetImage_Sensor_StandardSensor_StemSegment(scaleFactor, s))
        tipPinToStemSegmentElement.Width = 0 'We're going to expand the width later
        stemThickness = tipPinToStemSegmentElement.Height


        'The following elements are used to assemble the entire Stem Image.  The elements overlap on the edges.
        Dim remainingStemElement As DrawingImageElement      'This should be the last element

        ' Beaded thermocouples get no fixed segment. A large wire gauge adds one thin line every
        ' scaleFactor*DRAWING_DPI pixels, counted back from the tip. Example: stemLength 1000, tip
        ' width 100 and factor 200 give Floor(900/200)=4 lines at X 700, 500, 300 and 100.
        If s.SensorType = Assemblies.Sensors.ISensor.SensorTypes.BeadedThermocouple Then
            If s.BeadedThermocouple.WireGaugeIsLarge Then
                Dim roundedBeadFactor As Integer = scaleFactor * DRAWING_DPI * 1
                Dim beadCount As Integer = Math.Floor((stemLength - tipElement.Width) / roundedBeadFactor)
                For i As Integer = 1 To beadCount
                    Dim beadElementLine As DrawingImageElement = CreateImageElement("BeadLine_" & i, stemRepeater)
                    beadElementLine.ExcludeFromOverallWidth = True
                    beadElementLine.Height = stemThickness
                    beadElementLine.X = stemLength - tipElement.Width - (i * roundedBeadFactor)
                    beadElementLine.Depth = 100000
                    info.Add(beadElementLine)
                Next
            End If

            ' A line at X 0 marks the left end of a beaded stem; like the bead lines it sits in
            ' info and is excluded from the overall width.
            Dim leftEndcapFittingElement As DrawingImageElement = CreateImageElement("StemCapLine", stemRepeater)
            leftEndcapFittingElement.ExcludeFromOverallWidth = True
            leftEndcapFittingElement.Height = stemThickness
            leftEndcapFittingElement.X = 0
            leftEndcapFittingElement.Depth = 100000
            info.Add(leftEndcapFittingElement)
        Else
            ' The segment is added first and the tip moves right by the segment's width, so the
            ' tip follows it; with scaleFactor 1 and DRAWING_DPI 100 the segment is 133 pixels
            ' wide.
            tipPinToStemSegmentElement.Width = scaleFactor * DRAWING_DPI * (4 / 3)
            elements.Add(tipPinToStemSegmentElement)

            'Link sensor tip base to the tip-pin-to-stem segment image
            tipElement.X += tipPinToStemSegmentElement.Width

            ' With a count of 1 the test i < breakSegmentCount never passes, so nothing is
            ' inserted. A larger count would add count-1 extra segments a third as wide, each
            ' shifting every earlier element right first.
            Dim breakSegmentCount As Integer = 1
            For i As Integer = 1 To breakSegmentCount
                If i < breakSegmentCount Then
                    Dim tempElement As DrawingImageElement = CreateImageElement("StemElementForBreak" & i, GetImage_Sensor_StandardSensor_StemSegment(scaleFactor, s))
                    tempElement.Width = scaleFactor * DRAWING_DPI * (1 / 3)
                    'Shift elements over before adding new lines
                    For Each info1 In elements
                        info1.X += tempElement.Width
                    Next
                    elements.Add(tempElement)
                End If
            Next
        End If

        'End Drawing a Stem and start Drawing a Site

        'Determine Total Width of Stem dimensions and the End Cap / Fitting
        Dim remainingStemLength As Integer = stemLength
        For Each box As DrawingImageElement In elements
            remainingStemLength -= box.Width
        Next

        'shift elements into new positions after creating center section
        For Each element In elements
            element.X += remainingStemLength
        Next
        ' info is added only after the shift, so bead lines and the end line keep the X values
        ' they were given from the left edge.
        elements.AddRange(info)
        ' Built by GetImage_Sensor_StandardSensor_StemSegment and stretched to fill the leftover
        ' length found above.
        remainingStemElement = CreateImageElement("StemRemainingElement", GetImage_Sensor_StandardSensor_StemSegment(scaleFactor, s))
        remainingStemElement.Width = remainingStemLength
        elements.Add(remainingStemElement)

        ' The dimension markup goes at the tip's final X, 100 above the tip's Depth, and is
        ' excluded from the overall width.
        If includeMarkup Then
            If System.IO.File.Exists(HostingEnvironment.MapPath(tipInfoFileName)) Then
                Dim tipDimensionsElement As DrawingImageElement = CreateImageElement("StemTipMarkupElement", stemTipInfo)
                tipDimensionsElement.Depth = tipElement.Depth + 100
                tipDimensionsElement.ExcludeFromOverallWidth = True
                tipDimensionsElement.X = tipElement.X
                elements.Add(tipDimensionsElement)
            End If
        End If

        ' W, H and the centerline variable go to GetDrawingImage together with the finished
        ' element list.
        Return GetDrawingImage(id, elements, W, H, centerlineY, "sensor_stem")
    End Function

    ''' <summary>
    ''' Loads the section template for this diameter without scaling, then resizes it to 1 pixel
    ''' wide and scaleFactor times its height, e.g. height 40 at 0.5 gives 20. Callers stretch it by
    ''' setting the element Width.
    ''' </summary>
    Private Shared Function GetImage_Sensor_StandardSensor_StemSegment(scaleFactor As Double, s As Assemblies.Sensors.StandardSensor) As Image
        Dim rootFolder As String = "~/common/images/templates_new/stems/"
        Dim diameterString As String = GetStemDiameterString(s)
        Dim stemFileName As String = rootFolder & "stem_section_" & diameterString & ".png"

        Dim img As Image = GetImage(stemFileName)
        img = ImageHelper.GetAlteredImage(1, scaleFactor * img.Height, img, ImageFormat.Png, False)
        Return img
    End Function

    ''' <summary>
    ''' Snaps the diameter to one of 1/16, 1/8, 3/16 or 1/4. Zero counts as 1/4, anything at or
    ''' below 1/16 becomes 1/16, anything at or above 1/4 becomes 1/4, and values between take the
    ''' first size not below them. It returns ten-thousandths as four digits, e.g. 0.15 gives 0.1875
    ''' and "1875", and 1/16 gives "0625".
    ''' </summary>
    Private Shared Function GetStemDiameterString(s As Assemblies.Sensors.Sensor) As String
        Dim diameter As Double = 0
        Dim defaultValues As New List(Of Double)
        defaultValues.Add(1 / 16)
        defaultValues.Add(1 / 8)
        defaultValues.Add(3 / 16)
        defaultValues.Add(1 / 4)
        defaultValues.Sort()

        If s.Diameter = 0 Then
            diameter = 1 / 4
        Else
            If s.Diameter <= defaultValues(0) Then
                diameter = defaultValues(0)
            ElseIf s.Diameter >= defaultValues(defaultValues.Count - 1) Then
                diameter = defaultValues(defaultValues.Count - 1)
            Else
                For Each value As Double In defaultValues
                    diameter = value
                    If s.Diameter <= value Then Exit For
                Next
            End If
        End If
        Return (10000 * Math.Round(diameter, 4)).ToString("0000")
    End Function

    'Return the pixel length of the Tip Tapering unless point 1 is closer to the weld-pad, in which case, return the x pixel length
    '   between the weld-pad and point 1.  As such, we can offset the tip image to the right or left so that the weld-pad aligns
    '   on the first tip point-arrow, then remove the overlapping area.
    Private Shared Function GetTipOffset(scaleFactor As Double, mjp As MeasuringJunctionProperties) As Integer
        ' Junction types not listed keep an overlap of 0, so their offset is 0.
        Dim tipOverlap As Double = 0

        Select Case mjp.MeasuringJunctionType
            Case MeasuringJunctionProperties.MeasuringJunctionTypes.Grounded_RemovableFootOnly : tipOverlap = 1.32647
            Case MeasuringJunctionProperties.MeasuringJunctionTypes.Grounded_Weldpad : tipOverlap = 8 / 16
            Case MeasuringJunctionProperties.MeasuringJunctionTypes.Grounded_Weldpad_Removable : tipOverlap = 1.6191
            Case MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded_RemovableFootOnly : tipOverlap = 1.32647
            Case MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded_Weldpad : tipOverlap = 8 / 16
            Case MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded_Weldpad_Removable : tipOverlap = 1.6191
        End Select

        ' The overlap is in units of scaleFactor*DRAWING_DPI pixels and is rounded to Integer on
        ' return, e.g. 8/16 at scaleFactor 1 and DRAWING_DPI 100 gives 50.
        Return (scaleFactor * DRAWING_DPI * tipOverlap)
    End Function

    'Returns pixel lengths for additional end lines if removable models
    Private Shared Function GetTipEndlineExtensionLength(scaleFactor As Double, mjp As MeasuringJunctionProperties) As Integer
        ' Only the four removable junction types get an extension; every other type returns 0.
        Dim overlap As Double = 0

        Select Case mjp.MeasuringJunctionType
            Case MeasuringJunctionProperties.MeasuringJunctionTypes.Grounded_Weldpad_Removable, MeasuringJunctionProperties.MeasuringJunctionTypes.Grounded_RemovableFootOnly, MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded_Weldpad_Removable, MeasuringJunctionProperties.MeasuringJunctionTypes.Ungrounded_RemovableFootOnly : overlap = (1 / 3)
        End Select

        ' One third of scaleFactor*DRAWING_DPI pixels, rounded to Integer, e.g. 33 at scaleFactor
        ' 1 and DRAWING_DPI 100.
        Return (scaleFactor * DRAWING_DPI * overlap)
    End Function


    ''' <summary>
    ''' Assembles the cold-end drawing from left to right. Each piece is shifted right by the widths
    ''' of the pieces to its left, and overlapping pieces get a higher Depth. The branch taken
    ''' depends on the lead wire kind, armor, transition and cold end termination. Armor markup
    ''' suffixes come back in elements but are not drawn into the returned image.
    ''' </summary>
    Private Shared Function GetImage_Sensor_StandardSensor_LeadWireAssembly(scaleFactor As Double, includeMarkup As Boolean, s As Assemblies.Sensors.StandardSensor, displaySettings As DisplaySettings, ByRef centerlineY As Integer, ByRef elements As List(Of DrawingImageElement)) As Image
        Dim id As Neodynamic.WebControls.ImageDraw.ImageDraw = GetImageDraw()
        elements = New List(Of DrawingImageElement)
        Dim W As Integer = 0
        Dim H As Integer = 0
        centerlineY = 0

        ' Some branches never set this, e.g. bare wire with armor other than heat shrink, so it
        ' can stay Nothing.
        Dim leadWireElement As DrawingImageElement = Nothing

        Dim armorInfoSuffixes As New List(Of DrawingImageElement)


        ' A sensor where HasLeadWire is False still gets the lead wire image by itself, and none
        ' of the armor or transition logic runs.
        If Not s.HasLeadWire Then
            leadWireElement = CreateImageElement("LeadWire", GetImage_Sensor_StandardSensor_LeadWire(scaleFactor, includeMarkup, s, displaySettings, centerlineY)) : elements.Add(leadWireElement)
        Else

            Dim armorElement As DrawingImageElement = Nothing
            Dim transitionElement As DrawingImageElement = Nothing
            Dim pottingElement As DrawingImageElement = Nothing
            Dim tubingElement As DrawingImageElement = Nothing

            Dim lwp As CatalogOptionItem = LeadWireProperties.GetTypeCatalogOption(s.LeadWire.LeadWireType, s.SensorType)
            Dim ap As CatalogOptionItem = ArmorProperties.GetTypeCatalogOption(s.Armor.ArmorType, New DisplaySettings)
            Dim tp As CatalogOptionItem = TransitionProperties.GetTypeCatalogOption(s.Transition.TransitionType, New DisplaySettings)

            'Find number of wires in Cable
            Dim wireCount As Integer = If(s.WireCount > 0, s.WireCount, 2)

            Dim wireSymbol As String = lwp.CatalogSymbol()
            Dim armorSymbol As String = ap.CatalogSymbol()
            Dim transitionSymbol As String = tp.CatalogSymbol()

            Dim rootFolder As String = "~/common/images/templates_new/lead_wire/"
            Dim armorFolder As String = "~/common/images/templates_new/armor/"
            Dim transitionFolder As String = "~/common/images/templates_new/transitions/"
            Dim armorWidthString As String = String.Empty
            Dim transitionFileString As String = String.Empty
            Dim pottingFileString As String = String.Empty

            ' Main path: an ordinary cable, neither bare wire nor a PVC coil cord.
            If Not s.LeadWire.IsBareWire And Not s.LeadWire.IsPVCCoilCord Then
                ' Without armor the lead wire sits at the left. A transition, present and not
                ' Cuttable, moves right by the wire's width; it is added to elements only after
                ' the branches end.
                If Not s.HasArmor Then
                    leadWireElement = CreateImageElement("LeadWire", GetImage_Sensor_StandardSensor_LeadWire(scaleFactor, includeMarkup, s, displaySettings, centerlineY)) : elements.Add(leadWireElement)
                    If s.HasTransition And Not s.Transition.TransitionType = TransitionProperties.TransitionTypes.Cuttable Then
                        transitionElement = CreateImageElement("Transition", GetImage_Sensor_StandardSensor_Transition(scaleFactor, includeMarkup, s, displaySettings, centerlineY)) : transitionElement.Depth = 10
                        transitionElement.X += leadWireElement.Width
                    End If
                Else
                    ' The transition is created before the armor because the armor's Depth is set
                    ' from it.
                    If s.HasTransition And Not s.Transition.TransitionType = TransitionProperties.TransitionTypes.Cuttable Then
                        transitionElement = CreateImageElement("Transition", GetImage_Sensor_StandardSensor_Transition(scaleFactor, includeMarkup, s, displaySettings, centerlineY)) : transitionElement.Depth = 10
                    End If
                    armorElement = CreateImageElement("ArmorAssembly", GetImage_Sensor_StandardSensor_Armor(scaleFactor, includeMarkup, s, displaySettings, centerlineY, armorInfoSuffixes))
                    ' The transition moves right by the armor width minus any bell spring overlap,
                    ' so the two overlap, and H shrinks by the same amount. Example: armor 500 and
                    ' overlap 20 put the transition at X 480 before the lead wire shift.
                    If s.HasTransition And Not s.Transition.TransitionType = TransitionProperties.TransitionTypes.Cuttable Then
                        Dim bellSpringOverlap = If(s.ArmorHasBellSpring, GetBellSpringOverlap(scaleFactor), 0)
                        armorElement.Depth = transitionElement.Depth + 10
                        transitionElement.X += (armorElement.Width - bellSpringOverlap)
                        H -= bellSpringOverlap
                    End If
                    ' Bare ends on an armored cable draw the lead wire at Depth -100, beneath the
                    ' armor and transition.
                    If s.ColdEndTermination.IsBareEnds Then
                        '05/16/2024 - to keep counts between any diagrams, if a cable is cut back to bare wire, the count should be maintained/locked, and not
                        '                   treated as looking like each lead wire could or should be cut back different lengths
                        leadWireElement = CreateImageElement("LeadWire", GetImage_Sensor_StandardSensor_LeadWire(scaleFactor, includeMarkup, s, displaySettings, centerlineY)) : leadWireElement.Depth = -100
                        ' Several wires are drawn as clones stacked by the armor spread, and only
                        ' the first counts toward the overall width. Remote mount always draws a
                        ' single wire. Example: 3 wires with spread 30 and height 20 sit at Y 0,
                        ' 30 and 60, leaving W at 80.
                        If s.LeadWireCount > 1 And Not s.ConfigurationType = Assemblies.Sensors.StandardSensor.ConfigurationTypes.RemoteMount Then
                            Dim leadWireSpread As Integer = GetArmorSpread(scaleFactor, s)
                            For i As Integer = 1 To s.LeadWireCount
                                Dim tempElement As DrawingImageElement = leadWireElement.Clone()
                                If i > 1 Then tempElement.ExcludeFromOverallWidth = True
                                tempElement.Name &= "_" & i
                                tempElement.VerticalCenterLine = Integer.MaxValue
                                tempElement.Y = ((i - 1) * leadWireSpread)
                                W = tempElement.Y + tempElement.Height
                                elements.Add(tempElement)
                            Next
                        Else
                            elements.Add(leadWireElement) 'add first lead wire if only 1
                        End If

                        ' Both pieces move right by one wire width so the bare wires stay at the
                        ' far left.
                        If s.HasTransition And Not s.Transition.TransitionType = TransitionProperties.TransitionTypes.Cuttable Then transitionElement.X += leadWireElement.Width
                        armorElement.X += leadWireElement.Width
                    End If
                End If
            Else
                ' A PVC coil cord is drawn through the armor builder; its lead wires and
                ' transition are placed relative to that armor element.
                If s.LeadWire.IsPVCCoilCord Then

                    armorElement = CreateImageElement("ArmorAssembly", GetImage_Sensor_StandardSensor_Armor(scaleFactor, includeMarkup, s, displaySettings, centerlineY, armorInfoSuffixes))


                    If s.ColdEndTermination.IsBareEnds Then
                        '05/16/2024 - to keep counts between any diagrams, if a cable is cut back to bare wire, the count should be maintained/locked, and not
                        '                   treated as looking like each lead wire could or should be cut back different lengths
                        leadWireElement = CreateImageElement("LeadWire", GetImage_Sensor_StandardSensor_LeadWire(scaleFactor, includeMarkup, s, displaySettings, centerlineY)) : leadWireElement.Depth = -100
                        If s.LeadWireCount > 1 Then
                            Dim leadWireSpread As Integer = GetArmorSpread(scaleFactor, s)
                            Dim wireSpread As Integer = GetLeadWireSpread(scaleFactor, s.LeadWireCount)
                            ' Centres the wire group on the coil cord. Example: armor height 100,
                            ' spread 30 and wire height 20 give an offset of 25, so 2 wires sit at
                            ' Y 25 and 55 and span 25 to 75.
                            Dim startOffsetDiameters As Integer = ((armorElement.Height - (leadWireSpread + leadWireElement.Height)) / 2)
                            For i As Integer = 1 To s.LeadWireCount
                                Dim tempElement As DrawingImageElement = leadWireElement.Clone()
                                If i > 1 Then tempElement.ExcludeFromOverallWidth = True
                                tempElement.Name &= "_" & i
                                tempElement.VerticalCenterLine = Integer.MaxValue
                                tempElement.Y = (((i - 1) * leadWireSpread) + startOffsetDiameters)
                                elements.Add(tempElement)
                            Next
                        Else
                            elements.Add(leadWireElement) 'add first lead wire if only 1
                        End If


                        ' Runs only for bare ends: the cord moves right past the wires.
                        armorElement.X += leadWireElement.Width
                        'The coil cord should have connected transitions and the furthest left should be the involuted transition
                    End If
                    ' The transition's X is set directly to the cord's right edge minus any bell
                    ' spring overlap, and its Depth is 5 above the cord's.
                    If s.HasTransition And Not (s.Transition.TransitionType = TransitionProperties.TransitionTypes.Cuttable) Then

                        Dim bellSpringOverlap = If(s.ArmorHasBellSpring, GetBellSpringOverlap(scaleFactor), 0)
                        transitionElement = CreateImageElement("Transition", GetImage_Sensor_StandardSensor_Transition(scaleFactor, includeMarkup, s, displaySettings, centerlineY))
                        transitionElement.Depth = armorElement.Depth + 5
                        transitionElement.X = (armorElement.X + armorElement.Width) - bellSpringOverlap
                        H -= bellSpringOverlap
                    End If
                Else
                    ' Bare wire adds pieces only without armor or with heat shrink armor; any
                    ' other armor type adds no element in this branch.
                    If Not s.HasArmor Then
                        leadWireElement = CreateImageElement("LeadWire", GetImage_Sensor_StandardSensor_LeadWire(scaleFactor, includeMarkup, s, displaySettings, centerlineY)) : elements.Add(leadWireElement)
                    Else
                        Select Case s.Armor.ArmorType
                            Case ArmorProperties.ArmorTypes.HeatShrink
                                leadWireElement = CreateImageElement("LeadWire", GetImage_Sensor_StandardSensor_LeadWire(scaleFactor, includeMarkup, s, displaySettings, centerlineY)) : elements.Add(leadWireElement)
                                If s.HasTransition And Not s.Transition.TransitionType = TransitionProperties.TransitionTypes.Cuttable Then
                                    transitionElement = CreateImageElement("Transition", GetImage_Sensor_StandardSensor_Transition(scaleFactor, includeMarkup, s, displaySettings, centerlineY)) : transitionElement.Depth = 10
                                    transitionElement.X += leadWireElement.Width
                                End If
                        End Select
                    End If
                End If
            End If

            'if armor is cut back to show transition earlier, armorElement should be null, so this code will not execute
            If armorElement IsNot Nothing Then elements.Add(armorElement)
            If transitionElement IsNot Nothing Then
                elements.Add(transitionElement)
                ' Potting is drawn only for a size-on-size transition when the armor is not flex
                ' and the wire is not a coil cord; its template is chosen by stem diameter.
                If s.Transition.TransitionType = TransitionProperties.TransitionTypes.SizeOnSize And Not s.Armor.IsFlex And Not s.LeadWire.IsPVCCoilCord Then ' Print a potting element
                    'Let find the appropriate potting file to add
                    Dim rootFolderPotting As String = "~/common/images/templates_new/stems/"
                    Dim pottingFilePath As String = rootFolderPotting & "potting_" & GetStemDiameterString(s) & ".png"
                    Dim pottingImage As Image = GetImage(pottingFilePath, scaleFactor)
                    pottingElement = CreateImageElement("PottingElement", pottingImage) : pottingElement.Depth = 100000 '' should only be offset by the number of leadwires
                    pottingElement.ExcludeFromOverallWidth = True
                    ' The potting's right edge meets the transition's left edge, and the potting
                    ' is excluded from the overall width.
                    pottingElement.X = transitionElement.X - pottingElement.Width
                    elements.Add(pottingElement)
                End If
            End If
        End If

        Dim IFittingElement As DrawingImageElement

        ' A remote mount cable cut back to bare ends gets a cord grip fitting named from the
        ' standard process NPT symbol; bare wire gets none.
        If s.ColdEndTermination.IsBareEnds And Not s.LeadWire.IsBareWire And s.ConfigurationType = Assemblies.Sensors.StandardSensor.ConfigurationTypes.RemoteMount Then


            Dim endCapSymbol As String = Assemblies.Sensors.AttachingDeviceProperties.GetProcessNPTCatalogSymbol(Assemblies.Sensors.AttachingDeviceProperties.GetStandardProcessNPTSize)
            Dim leadConnectorImage As String = String.Empty
            If s.HasLeadWire Then leadConnectorImage = "~/common/images/templates_new/fittings/CG_" & endCapSymbol & ".png"
            If Not String.IsNullOrEmpty(leadConnectorImage) Then
                IFittingElement = CreateImageElement("HeadConnector", GetImage(leadConnectorImage, scaleFactor))
                Dim remainingLength As Object = Nothing
                ' The fitting sits right after the lead wire. Every other element then moves right
                ' by the fitting's width, leaving the wire at the left. The name test matches only
                ' "LeadWire", which holds because remote mount never makes numbered clones.
                IFittingElement.X = leadWireElement.X + leadWireElement.Width

                For Each element In elements
                    If element.Name <> "LeadWire" Then element.X += IFittingElement.Width
                Next

                elements.Add(IFittingElement)

            End If
        End If

        ' Both padding arguments are new default Padding objects; the image is composed before
        ' armorInfoSuffixes joins the list.
        Dim ret As Image = GetDrawingImage(id, elements, W, H, centerlineY, New Neodynamic.WebControls.ImageDraw.Padding(), New Neodynamic.WebControls.ImageDraw.Padding(), "sensor_leadwireassembly")
        ' The suffix elements are appended only after composition, so the caller receives them in
        ' elements even though they are not drawn in this image.
        elements.AddRange(armorInfoSuffixes)
        Return ret
    End Function

#End Region


End Class
End Namespace
