' Builds raster drawings of thermowells and protection tubes by choosing catalog PNG templates
' from the assembly's properties. It then layers them as DrawingImageElement entries in a
' caller-supplied list, which GetDrawingImage turns into the final Image. Each builder picks a
' body template path first, then optional cap/plug and "-info" markup overlays derived from that
' same path. Horizontal overlaps are resolved by shifting X offsets and by adjusting the running
' width w before composition. The inset builders instead stack text boxes on an ImageDraw canvas
' whose height accumulates in h, then save the canvas to a stream to return an Image.
Imports Shenker.Extras.Exceptions
Imports Shenker.Extras
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library.Utilities
Imports Neodynamic.WebControls.ImageDraw
Imports System.IO
Imports System.Drawing

Imports System.Web

Namespace Core.Engineering
    Partial Public NotInheritable Class DrawingHelper



#Region "Constants"

#End Region

#Region "Methods (private)"


        ''' <summary>
        ''' Builds the thermowell drawing: it maps the well type and options to a template file
        ''' name, adds the well element, then the optional markup overlay, then the optional plug,
        ''' shifting elements so the plug overlaps the well. Unknown types are rejected up front
        ''' because no template name can be built for them.
        ''' </summary>
        Private Shared Function GetImage_Thermowell(ByVal scaleFactor As Double, ByVal well As Assemblies.Thermowells.Thermowell, ByVal displaySettings As DisplaySettings, ByVal includeMarkup As Boolean, ByRef elements As List(Of DrawingImageElement)) As Image
            If well.ThermowellType = Assemblies.Thermowells.Thermowell.ThermowellTypes.Unknown Then Throw New Exception("Well Type Unknown")

            Dim id As Neodynamic.WebControls.ImageDraw.ImageDraw = GetImageDraw()
            Dim w As Integer = 0
            Dim h As Integer = 0
            Dim lPlugElement As DrawingImageElement = Nothing
            Dim lWellElement As DrawingImageElement = Nothing
            Dim lInfoElement As DrawingImageElement = Nothing
            Dim hpad As Integer = scaleFactor * DRAWING_WELL_HPADDING
            Dim wellThermowellDiscDirectory As String = "~/common/images/templates_new/wells/"
            Dim wellPlugDisc As String = String.Concat(wellThermowellDiscDirectory, "plug_well.png")
            ' The lower-cased cap symbol is only used by the two sanitary cases below, where a
            ' symbol of "x" is replaced by "t" in the file name.
            Dim cap As String = Assemblies.SanitaryProperties.GetCapStyleCatalogSymbol(well.Sanitary.CapStyle).ToLower
            ' The path variable starts as the wells directory and has the file name appended per
            ' type. Shank style enum names are lower-cased with underscores removed, so a member
            ' named A_B contributes "ab" to the name.
            Select Case well.ThermowellType
                Case Assemblies.Thermowells.Thermowell.ThermowellTypes.Flanged
                    ' Flanged names combine the facing abbreviation and the shank style, e.g.
                    ' tw_flanged_<facing>_<shank>.png.
                    wellThermowellDiscDirectory = String.Concat(wellThermowellDiscDirectory, "tw_flanged_", Assemblies.Thermowells.FlangeProperties.GetFacingAbbreviation(well.Flange.Facing).ToLower, "_", Replace(well.ShankStyle.ToString.ToLower, "_", String.Empty), ".png")
                Case Assemblies.Thermowells.Thermowell.ThermowellTypes.Threaded
                    Dim threadType As String = well.Thread.ThreadType.ToString.ToLower
                    ' Threaded names add the thread type and shank style, plus a "_f" suffix when
                    ' the thread includes a fitting.
                    wellThermowellDiscDirectory = String.Concat(wellThermowellDiscDirectory, "tw_threaded_", threadType, "_", Replace(well.ShankStyle.ToString.ToLower, "_", String.Empty), If(well.Thread.IncludeFitting, "_f", String.Empty), ".png")
                Case Assemblies.Thermowells.Thermowell.ThermowellTypes.LimitedSpace
                    wellThermowellDiscDirectory = String.Concat(wellThermowellDiscDirectory, "tw_ls.png")
                Case Assemblies.Thermowells.Thermowell.ThermowellTypes.CoalPulverizing
                    wellThermowellDiscDirectory = String.Concat(wellThermowellDiscDirectory, "tw_cp.png")
                Case Assemblies.Thermowells.Thermowell.ThermowellTypes.Socket_Weld
                    wellThermowellDiscDirectory = String.Concat(wellThermowellDiscDirectory, "tw_socket_", Replace(well.ShankStyle.ToString.ToLower, "_", String.Empty), ".png")
                Case Assemblies.Thermowells.Thermowell.ThermowellTypes.Weld_In
                    wellThermowellDiscDirectory = String.Concat(wellThermowellDiscDirectory, "tw_wi.png")
                Case Assemblies.Thermowells.Thermowell.ThermowellTypes.Sanitary_Capped
                    ' Sanitary capped names take the cap symbol ("t" in place of "x"), the shank
                    ' style, and "_fr" when the shank response is Fast.
                    wellThermowellDiscDirectory = String.Concat(wellThermowellDiscDirectory, "tw_sc_", If(cap <> "x", cap, "t"), "_", Replace(well.ShankStyle.ToString.ToLower, "_", String.Empty), If(well.ShankResponse = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells.Thermowell.ShankResponseOptions.Fast, "_fr", String.Empty), ".png")
                Case Assemblies.Thermowells.Thermowell.ThermowellTypes.Sanitary_Weld_In
                    wellThermowellDiscDirectory = String.Concat(wellThermowellDiscDirectory, "tw_swi.png")
                Case Assemblies.Thermowells.Thermowell.ThermowellTypes.Sanitary_SlimWell
                    ' Sanitary slim-well names follow the capped pattern but never carry the "_fr"
                    ' suffix.
                    wellThermowellDiscDirectory = String.Concat(wellThermowellDiscDirectory, "tw_ssw_", If(cap <> "x", cap, "t"), "_", Replace(well.ShankStyle.ToString.ToLower, "_", String.Empty), ".png")
            End Select

            ' Add Thermowell image to the final image....
            ' -----------------------------------------------------------------
            lWellElement = CreateImageElement("Thermowell", GetImage(wellThermowellDiscDirectory, scaleFactor))
            ' Depth values keep a fixed ordering among this drawing's elements: plug 5, well 10,
            ' markup 110.
            lWellElement.Depth = 10
            elements.Add(lWellElement)


            If includeMarkup Then
                ' The markup template sits beside the body template: tw_ls.png becomes
                ' tw_ls-info.png, or tw_ls-infomm.png when dimensions are metric, so every body
                ' template needs matching info files for both unit systems.
                Dim wellInfoThermowellDiscDirectory As String = TextUtil.Replace(wellThermowellDiscDirectory, ".png", String.Concat("-info", If(displaySettings.DimensionUnits = EngineeringUtil.UnitStandards.Metric, "mm", String.Empty), ".png"))
                lInfoElement = CreateImageElement("ThermowellMarkup", GetImage(wellInfoThermowellDiscDirectory, scaleFactor))
                ' Markup is excluded from the overall width so dimension annotations do not widen
                ' the composed drawing.
                lInfoElement.ExcludeFromOverallWidth = True
                lInfoElement.Depth = lWellElement.Depth + 100
                elements.Add(lInfoElement)
            End If

            If well.IncludePlugAndChain Then
                ' Add Plug and Chain to the final image....
                ' -----------------------------------------------------------------
                Dim w0 As Integer = GetThreadOverlap(scaleFactor, 0.5)
                lPlugElement = CreateImageElement("Plug", GetImage(wellPlugDisc, scaleFactor))
                ' The plug is given a depth 5 below the well so the two images are ordered
                ' consistently where they overlap.
                lPlugElement.Depth = lWellElement.Depth - 5
                elements.Add(lPlugElement)
                '
                ' shift well length to account for overlaps
                '  
                w = w - (w0 + 2 * hpad)

                ' -------------------------------------------------------------
                ' Shift Tube Machine & Fine component images to the left
                ' -------------------------------------------------------------
                lWellElement.X = lWellElement.X + lPlugElement.Width - (w0 + 2 * hpad)
                ' The markup must follow the well's X so the annotations stay registered to the
                ' body after the shift.
                If lInfoElement IsNot Nothing Then lInfoElement.X = lWellElement.X
                ' -------------------------------------------------------------
                ' Shift all images after Well to  account for overlap
                ' -------------------------------------------------------------
                Dim offset As Integer = lPlugElement.Width - (hpad + w0)
                ' offset moves every element in the list right, including any the caller already
                ' put in elements. Example, starting from X = 0 with plug width 100, w0 10 and
                ' hpad 5: the well goes to 100 − 20 = 80, offset is 100 − 15 = 85, so the plug
                ' ends at 85, the well and markup at 165, and w becomes −20 + 85 = 65.
                w = w + offset
                For Each el As DrawingImageElement In elements
                    el.X = el.X + offset
                Next
            End If

            ' h stays 0 and w is 0 unless the plug branch adjusted it; both are handed to
            ' GetDrawingImage along with the layered elements.
            Return GetDrawingImage(id, elements, h, w, 0, "thermowell")

        End Function

        ''' <summary>
        ''' Dispatches the inset (specification box) to the metal or ceramic builder by tube type;
        ''' any other type, including Unknown, throws.
        ''' </summary>
        Public Shared Function GetImage_ProtectionTube_Inset(ByVal scaleFactor As Double, ByVal insetWidth As Integer, ByVal tube As Assemblies.Thermowells.ProtectionTube, ByVal displaySettings As DisplaySettings) As Image
            Dim retImg As Image = Nothing
            Select Case tube.Type
                Case Assemblies.Thermowells.ProtectionTube.ProtectionTubeTypes.Metal
                    retImg = GetImage_MetalProtectionTube_Inset(scaleFactor, insetWidth, tube, displaySettings)
                Case Assemblies.Thermowells.ProtectionTube.ProtectionTubeTypes.Ceramic
                    retImg = GetImage_CeramicProtectionTube_Inset(scaleFactor, insetWidth, tube, displaySettings)
                Case Else
                    Throw New Exception("Protection Tube Type Unknown")
            End Select
            Return retImg
        End Function

        ''' <summary>
        ''' Builds the protection tube drawing: it selects a metal or ceramic body template, then
        ''' optionally adds a cap overlapping the tube's left end and a markup overlay. It returns
        ''' the composed image and leaves the elements in the caller's list.
        ''' </summary>
        Private Shared Function GetImage_ProtectionTube(ByVal scaleFactor As Double, ByVal tube As Assemblies.Thermowells.ProtectionTube, ByVal displaySettings As DisplaySettings, ByVal includeMarkup As Boolean, ByRef elements As List(Of DrawingImageElement)) As Image
            If tube.Type = Assemblies.Thermowells.ProtectionTube.ProtectionTubeTypes.Unknown Then Throw New Exception("Tube Type Unknown")

            Dim id As Neodynamic.WebControls.ImageDraw.ImageDraw = GetImageDraw()
            Dim w As Integer = 0
            Dim h As Integer = 0
            Dim y As Integer = 0
            Dim capElement As DrawingImageElement = Nothing
            Dim tubeElement As DrawingImageElement = Nothing
            Dim infoElement As DrawingImageElement = Nothing
            ' Two paddings are used: hpad from the tube constant and hpad0 from the well constant.
            ' Both are scaled and converted to Integer, so fractional results are rounded.
            Dim hpad As Integer = scaleFactor * DRAWING_TUBE_HPADDING
            Dim hpad0 As Integer = scaleFactor * DRAWING_WELL_HPADDING
            ' Left X for the markup overlay. It stays 0 unless a cap shifted the tube, so the
            ' markup tracks the tube's final position.
            Dim tubeInfoLeft As Double = 0

            If tube.Type <> Assemblies.Thermowells.ProtectionTube.ProtectionTubeTypes.Unknown Then
                ' Add Tube Middle (Type) to the final image....
                ' -----------------------------------------------------------------
                Dim protectionTubeCatalogDirectory As String = "~/common/images/templates_new/tubes/"
                ' Default cap path in the root tubes directory. Each material case below replaces
                ' it with the cap_tube.png inside its own subfolder.
                Dim protectionTubeCapDisc As String = String.Concat(protectionTubeCatalogDirectory, "cap_tube.png")

                Select Case tube.Type
                    Case Assemblies.Thermowells.ProtectionTube.ProtectionTubeTypes.Metal
                        ' Metal Protection Tube

                        protectionTubeCatalogDirectory = String.Concat(protectionTubeCatalogDirectory, "metal/")
                        protectionTubeCapDisc = String.Concat(protectionTubeCatalogDirectory, "cap_tube.png")

                        Dim metalProtectionTube As Assemblies.Thermowells.MetalProtectionTubeProperties = tube.Metal
                        Dim lTermination As String = String.Empty
                        ' Termination digit is "2" for flat-faced and "1" for raised-faced
                        ' standard flanges, and empty for other facings or non-flange connections.
                        If metalProtectionTube.ProcessConnectionTypeIsStandardFlange Then
                            Select Case metalProtectionTube.Flange.Facing
                                Case Assemblies.Thermowells.FlangeProperties.FlangeFacing.Flat
                                    lTermination = "2"
                                Case Assemblies.Thermowells.FlangeProperties.FlangeFacing.Raised
                                    lTermination = "1"
                            End Select
                        End If
                        ' Metal template name is assembled as 5P_<tip>_<connection
                        ' symbol><termination>_<U|Z>.png, where tip is "1" for fast response and
                        ' "2" otherwise.
                        protectionTubeCatalogDirectory = String.Concat(protectionTubeCatalogDirectory, "5P_", If(tube.Metal.TipStyle = Assemblies.Thermowells.MetalProtectionTubeProperties.TipStyles.FastResponse, "1", "2"), "_")
                        protectionTubeCatalogDirectory = String.Concat(protectionTubeCatalogDirectory, Assemblies.Thermowells.MetalProtectionTubeProperties.GetProcessConnectionTypeCatalogSymbol(metalProtectionTube), lTermination, "_")
                        ' "U" is used only when the tube has a process connection type that is not
                        ' adjustable. The same condition decides whether the inset lists an L
                        ' length. Every other case gets "Z".
                        protectionTubeCatalogDirectory = String.Concat(protectionTubeCatalogDirectory, If(metalProtectionTube.ProcessConnectionTypeIsAdjustable = False And metalProtectionTube.HasProcessConnectionType = True, "U", "Z"))
                        protectionTubeCatalogDirectory = String.Concat(protectionTubeCatalogDirectory, ".png")

                        ' Add Tube images to the final image....
                        ' -----------------------------------------------------------------
                        Dim tubeImg As Image = GetImage(protectionTubeCatalogDirectory, scaleFactor)
                        ' Unlike the thermowell, the tube element gets no explicit Depth here; the
                        ' cap and markup depths are set relative to whatever depth it carries.
                        tubeElement = CreateImageElement("ProtectionTube", tubeImg)
                        elements.Add(tubeElement)


                    Case Assemblies.Thermowells.ProtectionTube.ProtectionTubeTypes.Ceramic
                        ' Ceramic Protection Tube

                        protectionTubeCatalogDirectory = String.Concat(protectionTubeCatalogDirectory, "ceramic/")
                        protectionTubeCapDisc = String.Concat(protectionTubeCatalogDirectory, "cap_tube.png")

                        Dim ceramicProtectionTube As Assemblies.Thermowells.CeramicProtectionTubeProperties = tube.Ceramic

                        ' Ceramic templates are named by the attaching device's catalog symbol
                        ' alone, inside the ceramic subfolder.
                        protectionTubeCatalogDirectory = String.Concat(protectionTubeCatalogDirectory, Assemblies.Thermowells.CeramicProtectionTubeProperties.GetAttachingDeviceCatalogOption(ceramicProtectionTube).CatalogSymbol)
                        protectionTubeCatalogDirectory = String.Concat(protectionTubeCatalogDirectory, ".png")

                        ' Add Tube images to the final image....
                        ' -----------------------------------------------------------------
                        Dim tubeImg As Image = GetImage(protectionTubeCatalogDirectory, scaleFactor)
                        tubeElement = CreateImageElement("ProtectionTube", tubeImg)
                        elements.Add(tubeElement)


                End Select


                ' Cap and markup are only added when a body element was created, since both are
                ' positioned and layered relative to it.
                If tubeElement IsNot Nothing Then
                    If tube.IncludeCapAndChain Then

                        ' Add Plug and Chain to the final image....
                        ' -----------------------------------------------------------------
                        Dim capImg As Image = GetImage(protectionTubeCapDisc, scaleFactor)
                        ' The overlap is reduced to 90% when markup is included, then rounded. For
                        ' example, an overlap of 20 becomes 18 with markup and stays 20 without.
                        Dim w0 As Double = Math.Round(GetThreadOverlap(scaleFactor, 0.5) * If(includeMarkup, 0.9, 1))

                        capElement = CreateImageElement("Cap", capImg)
                        ' Shrinks the running width by the overlap so the composed drawing does
                        ' not count the shared region twice.
                        w = w - (hpad0 + w0)

                        ' -------------------------------------------------------------
                        ' Shift Tube Middle & Fine component images to the left
                        ' -------------------------------------------------------------
                        capElement.Depth = tubeElement.Depth + 10
                        ' Cap is layered 10 above the tube's depth and inset by hpad from its
                        ' starting X.
                        capElement.X = capElement.X + hpad
                        elements.Add(capElement)
                        ' Tube shifts right to the cap's right edge minus the combined overlap.
                        ' Example: cap at 0+4 = 4, width 60, w0 9, hpad 4, hpad0 5 gives a shift
                        ' of 4 + 60 − 18 = 46, and w becomes −14.
                        tubeElement.X = tubeElement.X + (capElement.X + capElement.Width - (w0 + hpad + hpad0))


                        ' Captures the shifted tube X so the markup overlay created below lines up
                        ' with the tube, not the cap.
                        tubeInfoLeft = tubeElement.X
                    End If

                    If includeMarkup Then
                        ' Markup path is the tube template path with "-info" or "-infomm" (metric)
                        ' inserted before .png, mirroring the thermowell rule.
                        Dim infoDisc As String = TextUtil.Replace(protectionTubeCatalogDirectory, ".png", String.Concat("-info", If(displaySettings.DimensionUnits = EngineeringUtil.UnitStandards.Metric, "mm", String.Empty), ".png"))
                        Dim infoImg As Image = GetImage(infoDisc, scaleFactor)
                        ' The overlay is placed at tubeInfoLeft, excluded from overall width, and
                        ' layered 100 above the tube.
                        infoElement = CreateImageElement("TubeMarkup", GetImage(infoDisc, scaleFactor), tubeInfoLeft, 0)
                        infoElement.ExcludeFromOverallWidth = True
                        infoElement.Depth = tubeElement.Depth + 100
                        elements.Add(infoElement)
                    End If
                End If

                ' h, w and y are passed through to the composer; w carries the negative cap
                ' overlap adjustment when a cap was added.
                Return GetDrawingImage(id, elements, h, w, y, "protectiontube")
            Else
                Throw New Exception("Protection Tube Type Unknown")
            End If
        End Function

        ''' <summary>
        ''' Returns the end cap width as a fixed 65 pixels at DRAWING_DPI, scaled by scaleFactor.
        ''' </summary>
        Private Shared Function GetProtectionTubeEndcapWidth(ByVal scaleFactor As Double, ByVal pt As Assemblies.Thermowells.ProtectionTube) As Integer
            'ref: LANDAVEL-ME-111-01 Protection Tubes.xlsx - "5P" tab:
            'Endcap length as scale factor of pt overall length to be consistent with image for Reporting
            Dim w As Double = 65 / DRAWING_DPI
            ' The DPI factors cancel, so the result is 65 × scaleFactor converted to Integer, e.g.
            ' 130 at scale 2 and 98 at scale 1.5 (97.5 rounds to even).
            Return scaleFactor * DRAWING_DPI * w
        End Function

        ''' <summary>
        ''' Draws the metal protection tube specification inset. A gray header is followed by
        ''' label/info rows (tube, pipe, process connection, optional tagging, part number, optional
        ''' notes) and a transparent frame, and the canvas is sized to the accumulated height.
        ''' </summary>
        Public Shared Function GetImage_MetalProtectionTube_Inset(ByVal scaleFactor As Double, ByVal insetWidth As Integer, ByVal tube As Assemblies.Thermowells.ProtectionTube, ByVal displaySettings As DisplaySettings) As Image
            Dim metaltube As Assemblies.Thermowells.MetalProtectionTubeProperties = tube.Metal
            ' Create Component Inset Image Draw
            ' --------------------------------------------------
            Dim id As Neodynamic.WebControls.ImageDraw.ImageDraw = GetImageDraw()
            Dim h As Integer = 0
            ' Canvas width is fixed to insetWidth; only the height grows with the rows.
            Dim w As Integer = insetWidth


            ' --------------------------------------------------

            Dim padding As Integer = scaleFactor * 3
            Dim inpad As Integer = scaleFactor * 6
            Dim inpad0 As Integer = scaleFactor * 9
            Dim lLabelBoxMinimumWidth As Integer = scaleFactor * 37.5  'width of Tags box 

            Dim lSubheaderTextSize As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_2

            Dim lBoxHeaderTextSize As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_3
            Dim lBoxInfoTextSize As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_4

            Dim lLabelTextSize As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_5
            Dim lBoxMinimumHeight As Integer = scaleFactor * 20  'Minimum Height of Label box
            Dim lNoteTextSize As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_8


            ' Column geometry is derived from insetWidth. At 600 wide and scale 1: label line
            ' width 50, info box line width 2 × (50 − 3) = 94, infoLeft 600 − 91 = 509, infoWidth
            ' 91.
            Dim lLabelBoxLineWidth As Integer = insetWidth / 12  'Ex) Minimum Width of LabelBox:  26-50px (if 300 dpi) 

            ' Header height is 1.5 times the header font size plus inner padding above and below.
            ' With a font size of 10 and inpad0 of 9 it is 15 + 18 = 33.
            Dim lBoxHeaderHeight As Integer = CInt(lBoxHeaderTextSize * 1.5 + (inpad0 * 2))

            Dim lInfoBoxLineWidth As Integer = 2 * (lLabelBoxLineWidth - padding)
            ' infoLeft + infoWidth always equals insetWidth, so every info box ends at the inset's
            ' right edge.
            Dim infoLeft As Integer = insetWidth - (lInfoBoxLineWidth - padding)
            Dim infoWidth As Integer = lInfoBoxLineWidth - padding

            '
            ' Add Component Header Box
            ' --------------------------------------------------
            Dim lHeaderBox As RectangleShapeElement = CreateStandardBoxElement(id, scaleFactor, "MetalProtectionTubeInset_HeaderBox", String.Concat(Assemblies.Thermowells.ProtectionTube.GetTypeString(tube.Type), " Protection Tube"), lBoxInfoTextSize, lBoxHeaderHeight, insetWidth)
            lHeaderBox.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
            lHeaderBox.Fill.BackgroundColor = System.Drawing.Color.LightGray
            ' h is the running vertical position. Each row's label box is placed from it, and each
            ' info box is aligned to its label's Y.
            h = h + lHeaderBox.Height


            '
            ' Add Component Tube Hole Size Box with Header Label and Information
            ' --------------------------------------------------
            Dim lTubeLabel As ShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(id, scaleFactor, "MetalProtectionTubeInset_TubeLabel", "Tube", lBoxMinimumHeight, padding, lBoxHeaderHeight, lInfoBoxLineWidth, h)
            ' The L length is listed only for non-adjustable tubes that have a process connection
            ' type, matching the "U" template rule. The cap note appears only when a cap and chain
            ' are included.
            Dim lTubeInfo As String = String.Concat(EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, metaltube.OverallLength), " Overall Length (P)", If(metaltube.ProcessConnectionTypeIsAdjustable = False And metaltube.HasProcessConnectionType = True, String.Concat("; ", EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, metaltube.StemLength), " Length (L)"), String.Empty), "; ", If(metaltube.TipStyle = Assemblies.Thermowells.MetalProtectionTubeProperties.TipStyles.FastResponse, "Fast", "Standard"), " tip", If(tube.IncludeCapAndChain, "; w/Cap & Chain", String.Empty), "; Sensor Conn. (IC): ", Assemblies.Thermowells.MetalProtectionTubeProperties.GetSensorConnectionSizeString(metaltube))
            Dim lTubeInfoBox As ShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(id, scaleFactor, "MetalProtectionTubeInset_TubeInfo", lTubeInfo, lBoxMinimumHeight, padding, lBoxHeaderHeight, infoLeft, infoWidth, lTubeLabel.Y)
            '
            ' Add Component Pipe Size Box with Header Label and Information
            ' --------------------------------------------------
            Dim lPipeLabel As ShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(id, scaleFactor, "MetalProtectionTubeInset_PipeLabel", "Pipe", lBoxMinimumHeight, padding, lBoxHeaderHeight, lInfoBoxLineWidth, h)
            ' Pipe size is always formatted in English units regardless of the display settings,
            ' followed by the schedule and material names.
            Dim lPipeInfo As String = String.Concat(EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, metaltube.Pipe.Size), "; SCH ", metaltube.Pipe.ScheduleName, "; ", metaltube.Pipe.Material.Name)
            Dim lPipeInfoBox As ShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(id, scaleFactor, "MetalProtectionTubeInset_PipeInfo", lPipeInfo, lBoxMinimumHeight, padding, lBoxHeaderHeight, infoLeft, infoWidth, lPipeLabel.Y)

            '
            ' Add Component Connection Size Box with Header Label and Information
            ' --------------------------------------------------
            Dim lConnectionSizeLabel As ShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(id, scaleFactor, "MetalProtectionTubeInset_ProcessConnectionLabel", "Process Connection", lBoxMinimumHeight, padding, lBoxHeaderHeight, lInfoBoxLineWidth, h)
            Dim lConnectionSizeInfo As String = String.Empty
            ' Connection text depends on the type. Standard flanges show the type plus the flange
            ' description. Bushings show the free-text size when given, otherwise a formatted
            ' English size before the type name. Any other type shows the type name only.
            If metaltube.ProcessConnectionTypeIsStandardFlange Then
                lConnectionSizeInfo = String.Concat(Assemblies.Thermowells.MetalProtectionTubeProperties.GetProcessConnectionTypeString(metaltube.ProcessConnectionType), "; ", metaltube.Flange.Description)
            ElseIf metaltube.ProcessConnectionTypeIsBushing Then
                If Not String.IsNullOrEmpty(metaltube.ProcessConnectionSize_Other) Then
                    lConnectionSizeInfo = String.Concat(Assemblies.Thermowells.MetalProtectionTubeProperties.GetProcessConnectionTypeString(metaltube.ProcessConnectionType), "; ", metaltube.ProcessConnectionSize_Other)
                Else
                    lConnectionSizeInfo = String.Concat(EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, metaltube.ProcessConnectionSize), " ", Assemblies.Thermowells.MetalProtectionTubeProperties.GetProcessConnectionTypeString(metaltube.ProcessConnectionType))
                End If
            Else
                lConnectionSizeInfo = Assemblies.Thermowells.MetalProtectionTubeProperties.GetProcessConnectionTypeString(metaltube.ProcessConnectionType)
            End If
            Dim lConnectionSizeInfoBox As ShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(id, scaleFactor, "MetalProtectionTubeInset__ProcessConnectionInfo", lConnectionSizeInfo, lBoxMinimumHeight, padding, lBoxHeaderHeight, infoLeft, infoWidth, lConnectionSizeLabel.Y)


            '
            ' Add Component Tagging Box with Header Label and Information
            ' --------------------------------------------------
            If tube.TaggingProperties.HasTagType Or tube.TaggingProperties.HasSelectedTaggingOptions Then

                ' The tagging row appears only when a tag type or at least one tagging option is
                ' selected.
                Dim lTaggingLabel As ShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(id, scaleFactor, "MetalProtectionTubeInset_TaggingLabel", "Tagging", lBoxMinimumHeight, padding, lBoxHeaderHeight, lInfoBoxLineWidth, h)

                Dim lTaggingInfo As String = tube.TaggingProperties.Description(displaySettings)

                Dim lTaggingInfoBox As ShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(id, scaleFactor, "MetalProtectionTubeInset_TaggingInfo", lTaggingInfo, lBoxMinimumHeight, padding, lBoxHeaderHeight, infoLeft, infoWidth, lTaggingLabel.Y)
            End If

            '
            ' Add Component Part Number Box with Header Label and Information
            ' --------------------------------------------------
            Dim lPartNumberLabel As ShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(id, scaleFactor, "MetalProtectionTubeInset_PartNumberLabel", "LANDAVEL Part #", lBoxMinimumHeight, padding, lBoxHeaderHeight, lInfoBoxLineWidth, h)
            Dim lPartNumberInfo As String = tube.LANDAVELPartNumber
            Dim lPartNumberInfoBox As ShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(id, scaleFactor, "MetalProtectionTubeInset_PartNumberInfo", lPartNumberInfo, lBoxMinimumHeight, padding, lBoxHeaderHeight, infoLeft, infoWidth, lPartNumberLabel.Y)

            '
            ' Add Customer Notes Box with Header Label and Information
            ' --------------------------------------------------
            If String.IsNullOrEmpty(tube.CustomerInfo.CustomerPartNumber) = False Or String.IsNullOrEmpty(tube.Notes) = False Then
                ' The notes row appears only when a customer part number or notes exist, and holds
                ' whichever of the two are present.
                Dim lNotesLabel As ShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(id, scaleFactor, "MetalProtectionTubeInset_NotesLabel", "Note", lBoxMinimumHeight, padding, lBoxHeaderHeight, lInfoBoxLineWidth, h)
                Dim lNoteInfoL As New List(Of String)
                If Not String.IsNullOrEmpty(tube.CustomerInfo.CustomerPartNumber) Then
                    lNoteInfoL.Add(String.Concat("Cust. P/N: ", tube.CustomerInfo.CustomerPartNumber))
                End If
                If Not String.IsNullOrEmpty(tube.Notes) Then
                    lNoteInfoL.Add(String.Concat("Cust. Notes: ", tube.Notes))
                End If
                ' Entries are joined with "; ", e.g. "Cust. P/N: X; Cust. Notes: Y", or a single
                ' entry when only one is set.
                Dim lNoteInfo As String = TextUtil.JoinFromListOfString(lNoteInfoL, "; ")
                Dim lNotesInfoBox As ShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(id, scaleFactor, "MetalProtectionTubeInset_NotesInfo", lNoteInfo, lBoxMinimumHeight, padding, lBoxHeaderHeight, infoLeft, infoWidth, lNotesLabel.Y)
            End If

            '
            ' Add Component Connector Type (Separator - empty space)
            ' --------------------------------------------------
            h = h + padding

            '
            ' Add Component Drawing Frame
            ' --------------------------------------------------
            Dim lFrame As RectangleShapeElement = CreateStandardBoxElement(id, scaleFactor, "MetalProtectionTubeInset_FrameBox", String.Empty, lBoxHeaderTextSize, h, insetWidth)
            ' The frame is drawn with transparent fills over the full accumulated height so it
            ' outlines the rows without covering them.
            lFrame.Fill.ForegroundColor = System.Drawing.Color.Transparent
            lFrame.Fill.BackgroundColor = System.Drawing.Color.Transparent

            ' Set Final Dimensions of Drawing Insert Image
            ' --------------------------------------------------
            id.Canvas.Height = h
            ' Canvas height is taken from h after the trailing padding was added.
            id.Canvas.Width = w

            ' The canvas is saved into a memory stream and read back as an Image. The stream is
            ' left open, which GDI+ requires for as long as an Image loaded from a stream is in
            ' use.
            Dim ms As New MemoryStream
            id.Save(ms)
            Dim img As Image = Image.FromStream(ms)
            Return img
        End Function

#End Region

    End Class
End Namespace
