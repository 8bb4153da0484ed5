' Renders a sensor's specification summary as a boxed table image, for a given scale and width. It
' draws a shaded title box, then a stack of label and info rows whose text is built from the
' sensor's properties. Rows are added or skipped by sensor type (bimetal versus thermocouple, RTD
' or beaded thermocouple) and by which optional data is filled in. Every size is derived from
' scaleFactor and insetWidth, and each info box is placed at its label's Y. The running
' imageHeight sizes the closing frame and the canvas before the drawing is saved through a memory
' stream into an Image.
#Region "Imports"

Imports System.Drawing

Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Equipment
Imports LANDAVEL.Apps.Common.Core.Engineering.Instruments
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes
Imports LANDAVEL.Apps.Common.Core.Engineering.Products
Imports LANDAVEL.Apps.Common.Core.Engineering.Products.Infrared
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Web.Hubspot
Imports LANDAVEL.Apps.Common.Core.Web
Imports Neodynamic.WebControls.ImageDraw

Imports Shenker.Library.CoreLibrary
Imports Shenker.Library.Utilities

Imports System.ComponentModel
Imports System.IO

#End Region

Namespace Core.Engineering

    Partial Public NotInheritable Class DrawingHelper

#Region "Methods"

#Region "Inset Images"

#Region "Sensor Inset"

        ''' <summary>
        ''' scaleFactor multiplies every fixed pixel size below, while insetWidth alone sets the
        ''' canvas width and the column grid. A scale of 2 doubles margins, borders, corner rounding
        ''' and font sizes, but leaves the column widths tied to insetWidth.
        ''' </summary>
        Public Shared Function GetImage_Sensor_StandardSensor_Inset(ByVal scaleFactor As Double, ByVal insetWidth As Integer, ByVal s As StandardSensor, ByVal displaySettings As DisplaySettings) As Image

            ' Width never changes after it is set from insetWidth; height starts at zero and grows
            ' as the layout advances.
            Dim imageWidth As Integer
            Dim imageHeight As Integer

            ' All elements created below are added to this one drawing, which is then rendered and
            ' saved at the end.
            Dim drawing As ImageDraw = GetImageDraw()

            imageHeight = 0
            imageWidth = insetWidth

            'inset helper values
            Dim INSET_DRAWING_MARGIN As Integer = scaleFactor * 3
            ' These Double-to-Integer assignments round implicitly, so fractional scales lose
            ' precision. At scale 1.5 the margin becomes 4.5, which rounds to 4, and the border
            ' becomes 13.5, which rounds to 14.
            Dim INSET_DRAWING_BOXBORDERWIDTH As Integer = scaleFactor * 9
            Dim INSET_DRAWING_BOXPADDING As Integer = scaleFactor * 37.5
            Dim INSET_DRAWING_TEXT_FONTSIZE_3 As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_3
            Dim INSET_DRAWING_TEXT_FONTSIZE_4 As Integer = scaleFactor * DRAWING_TEXT_FONTSIZE_4
            Dim INSET_DRAWING_ROUND_DX As Integer = scaleFactor * 20
            ' The grid divides the width into twelfths; 600 gives 50.
            Dim INSET_DRAWING_BOX_COLUMN_WIDTH_A As Integer = insetWidth / 12.0
            ' The row height allows one and a half lines of the smaller font plus a border on both
            ' sides. With a scaled font of 20 and a border of 9, it is 30 + 18 = 48.
            Dim INSET_DRAWING_HEADERBOX_HEIGHT As Integer = 1.5 * INSET_DRAWING_TEXT_FONTSIZE_3 + 2 * INSET_DRAWING_BOXBORDERWIDTH
            ' Label boxes span two grid columns less one margin; at width 600 and scale 1 that is
            ' 100 - 3 = 97.
            Dim INSET_DRAWING_LABELBOX_WIDTH As Integer = (2 * INSET_DRAWING_BOX_COLUMN_WIDTH_A) - INSET_DRAWING_MARGIN
            ' Continuing the width-600 example, 600 - 97 + 3 = 506.
            Dim INSET_DRAWING_INFOBOX_X As Integer = insetWidth - INSET_DRAWING_LABELBOX_WIDTH + INSET_DRAWING_MARGIN
            Dim INSET_DRAWING_INFORMATIONAL_TEXTBOX_MARGIN_LEFT As Integer = 0
            ' The text width is one more margin narrower than a label box, 97 - 3 = 94 in the
            ' example.
            Dim INSET_DRAWING_TEXTBOX_WIDTH As Integer = INSET_DRAWING_LABELBOX_WIDTH - INSET_DRAWING_MARGIN

            'text string values
            Dim sensorLabel As String = "Sensor"
            ' Only the title text differs for bimetal; the row label below still reads "Sensor".
            If s.SensorType = ISensor.SensorTypes.Bimetal Then
                sensorLabel = "Guage" 'bimetal thermometer...it's one less line of text
            End If

            ' The title uses the larger font-size-4 value but the header height computed from font
            ' size 3, and it spans the full inset width.
            Dim sensorHeaderBox As RectangleShapeElement = CreateStandardBoxElement(drawing, scaleFactor, "SensorInset_HeaderBox", sensorLabel, INSET_DRAWING_TEXT_FONTSIZE_4, INSET_DRAWING_HEADERBOX_HEIGHT, insetWidth)
            sensorHeaderBox.TextAlignment = ContentAlignment.MiddleCenter
            sensorHeaderBox.Fill.BackgroundColor = Color.LightGray
            ' The title's height is the first contribution to imageHeight, so the first row starts
            ' beneath it.
            imageHeight += sensorHeaderBox.Height

            'sensor info    
            Dim sensorInfoLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(drawing, scaleFactor, "SensorInset_SensorLabel", "Sensor", INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_LABELBOX_WIDTH, imageHeight)
            ' Stays empty for any sensor type not matched below, and an empty info box is still
            ' drawn.
            Dim sensorInfoText As String = String.Empty
            Select Case s.SensorType
                Case ISensor.SensorTypes.Thermocouple
                    ' Builds comma-separated parts in a fixed order: thermocouple type, element,
                    ' limits of error, then the measuring junction name. The junction option
                    ' lookup also depends on sensor type and the sanitary flag.
                    sensorInfoText = ProbeTypes.TCType.GetTCType(s.Thermocouple.ThermocoupleType, String.Empty) & " Thermocouple"
                    sensorInfoText &= ", " & Sensor.GetElementTypeString(s.Thermocouple.ElementType) & " Element"
                    sensorInfoText &= ", " & ThermocoupleProperties.GetLimitsOfErrorString(s.Thermocouple.LimitsOfError) & " Limits [ASTM E230-11]"
                    sensorInfoText &= ", " & MeasuringJunctionProperties.GetTypeCatalogOption(s.MeasuringJunction.MeasuringJunctionType, s.SensorType, s.IsSanitary).Name
                Case ISensor.SensorTypes.RTD
                    ' The RTD type description depends on the environment units in
                    ' displaySettings, so the same sensor can read differently per display
                    ' setting.
                    sensorInfoText = "RTD" & ", " & RTDProperties.GetRTDTypeCatalogOptionItem(displaySettings.EnvironmentUnits, s.RTD.RTDType, False).Description
                    sensorInfoText &= ", " & RTDProperties.GetWireConfigurationString(s.RTD.WireConfiguration)
                    sensorInfoText &= ", " & Sensor.GetElementTypeString(s.RTD.ElementType) & " Element"
                Case ISensor.SensorTypes.BeadedThermocouple
                    sensorInfoText = ProbeTypes.TCType.GetTCType(s.BeadedThermocouple.ThermocoupleType, String.Empty) & " Beaded Thermocouple"
                    sensorInfoText &= ", " & Sensor.GetElementTypeString(s.BeadedThermocouple.ElementType) & " Element"
                    sensorInfoText &= ", " & ThermocoupleProperties.GetLimitsOfErrorString(s.BeadedThermocouple.LimitsOfError) & " Limits [ASTM E230-11]"
                    ' Both sides are compared as integers, and any junction value other than
                    ' WeldedBead falls to the twisted-and-welded wording.
                    sensorInfoText &= ", " & If(CInt(s.BeadedThermocouple.JunctionType) = CInt(BeadedThermocoupleProperties.JunctionTypes.WeldedBead), "Welded bead", "Twisted and welded bead")
                Case ISensor.SensorTypes.Bimetal
                    'Bimetal Thermometer
                    sensorInfoText = BimetalProperties.GetBrandString(s.Bimetal) & " Bimetal Thermometer"
            End Select
            ' Passing the label's Y puts the info box on the same row as its label.
            Dim sensorInfoBox As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(drawing, scaleFactor, "SensorInset_SensorInfo", sensorInfoText, INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_INFOBOX_X, INSET_DRAWING_TEXTBOX_WIDTH, sensorInfoLabel.Y)

            ' Bimetal sensors get an extra Dial row here and, further down, an Options row in
            ' place of Cold-End.
            If s.SensorType = ISensor.SensorTypes.Bimetal Then
                'dial

                Dim dialLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(drawing, scaleFactor, "SensorInset_BimetalDialLabel", "Dial", INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_LABELBOX_WIDTH, imageHeight)
                ' The dial text also depends on displaySettings.
                Dim dialInfoText As String = BimetalProperties.GetDialDescription(displaySettings, s.Bimetal)
                Dim dialInfoBox As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(drawing, scaleFactor, "SensorInset_BimetalDial", dialInfoText, INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_INFOBOX_X, INSET_DRAWING_TEXTBOX_WIDTH, dialLabel.Y)

            End If
            'construction
            Dim constructionInfoLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(drawing, scaleFactor, "SensorInset_ConstructionLabel", "Construction", INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, 1.2 * INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_LABELBOX_WIDTH, imageHeight)
            ' This row is 1.2 times the normal row height, 57.6 for a 48 header, to give the
            ' usually longer construction text more room.
            Dim constructionInfoText As String = s.ConstructionDescription(displaySettings, True)
            Dim constructionInfoBox As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(drawing, scaleFactor, "SensorInset_ConstructionInfo", constructionInfoText, INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, 1.2 * INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_INFOBOX_X, INSET_DRAWING_TEXTBOX_WIDTH, constructionInfoLabel.Y)

            'fitting
            Dim fittingInfoLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(drawing, scaleFactor, "SensorInset_FittingLabel", "Attaching Device", INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_LABELBOX_WIDTH, imageHeight)
            Dim fittingInfoAttachingDevice As AttachingDeviceProperties = s.AttachingDevice
            ' s.AttachingDevice is read before the check, but it is only called with
            ' displaySettings to produce text when HasAttachingDevice is true.
            Dim fittingInfoText As String = If(s.HasAttachingDevice, fittingInfoAttachingDevice(displaySettings), "None")
            Dim fittingInfoBox As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(drawing, scaleFactor, "SensorInset_FittingInfo", fittingInfoText, INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_INFOBOX_X, INSET_DRAWING_TEXTBOX_WIDTH, fittingInfoLabel.Y)

            If s.SensorType = ISensor.SensorTypes.Bimetal Then
                'options
                Dim optionsInfoLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(drawing, scaleFactor, "SensorInset_BimetalOptionsLabel", "Options", INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_LABELBOX_WIDTH, imageHeight)
                ' Selected bimetal options are joined with commas; when nothing is selected the
                ' join yields an empty string, which the next check replaces with "None".
                Dim optionsInfoText As String = TextUtil.JoinFromListOfString(BimetalProperties.GetSelectedOptionsStringList(s), ", ")
                If String.IsNullOrEmpty(optionsInfoText) Then
                    optionsInfoText = "None"
                End If
                Dim optionsInfoBox As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(drawing, scaleFactor, "SensorInset_BimetalOptions", optionsInfoText, INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_INFOBOX_X, INSET_DRAWING_TEXTBOX_WIDTH, optionsInfoLabel.Y)

            Else
                Dim coldEndInfoLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(drawing, scaleFactor, "SensorInset_ColdEndLabel", "Cold-End", INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_LABELBOX_WIDTH, imageHeight)

                ' ColdEndTermination is called with displaySettings for its text here, and is used
                ' as an object for its IsHead and transmitter members further on.
                Dim coldEndInfoText As String = s.ColdEndTermination(displaySettings)
                Select Case s.SensorType
                    Case ISensor.SensorTypes.RTD
                        ' And does not short-circuit, so s.RTD.SeparateLeadWires is read even when
                        ' the termination is a head. The suffix is only added for non-head
                        ' terminations that have separate leads.
                        coldEndInfoText &= If(Not s.ColdEndTermination.IsHead And s.RTD.SeparateLeadWires, "; Separate lead wires", String.Empty)
                    Case ISensor.SensorTypes.BeadedThermocouple
                        If s.BeadedThermocouple.ColdEndOptionHasLeadWire Then
                            ' The lead-wire length is formatted in the display's dimension units,
                            ' followed by the insulation type.
                            coldEndInfoText &= "; " & EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, s.BeadedThermocouple.LeadWireLength) & " " & BeadedThermocoupleProperties.GetLeadWireInsulationTypeString(s.BeadedThermocouple.LeadWireInsulationType) & " lead wire"
                        End If
                End Select
                Dim coldEndInfoBox As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(drawing, scaleFactor, "SensorInset_ColdEndInfo", coldEndInfoText, INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_INFOBOX_X, INSET_DRAWING_TEXTBOX_WIDTH, coldEndInfoLabel.Y)

            End If

            'transmitter
            If s.ColdEndTermination.IncludeTransmitter Then
                ' This is checked for every sensor type, bimetal included, after the Options or
                ' Cold-End row.
                Dim transmitterInfoLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(drawing, scaleFactor, "SensorInset_TransmitterLabel", "Transmitter", INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_LABELBOX_WIDTH, imageHeight)
                Dim transmitterInfoText As String = s.ColdEndTermination.Transmitter.Description
                Dim transmitterInfoBox As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(drawing, scaleFactor, "SensorInset_TransmitterInfo", transmitterInfoText, INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_INFOBOX_X, INSET_DRAWING_TEXTBOX_WIDTH, transmitterInfoLabel.Y)
            End If

            'tagging
            If s.TaggingProperties.HasTagType Or s.TaggingProperties.HasSelectedTaggingOptions Then
                ' Or does not short-circuit, so both tagging flags are evaluated; either one is
                ' enough to add the row.
                Dim taggingInfoLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(drawing, scaleFactor, "SensorInset_TaggingLabel", "Tagging", INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_LABELBOX_WIDTH, imageHeight)
                Dim taggingInfoText As String = s.TaggingProperties.Description(displaySettings)
                Dim taggingInfoBox As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(drawing, scaleFactor, "SensorInset_TaggingInfo", taggingInfoText, INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_INFOBOX_X, INSET_DRAWING_TEXTBOX_WIDTH, taggingInfoLabel.Y)
            End If

            'landavel part number
            Dim partNumberInfoLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(drawing, scaleFactor, "SensorInset_PartNumberLabel", "LANDAVEL Part #", INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_LABELBOX_WIDTH, imageHeight)
            ' This row is always drawn, even when the part number is empty.
            Dim partNumberInfoText As String = s.LANDAVELPartNumber
            Dim partNumberInfoBox As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(drawing, scaleFactor, "SensorInset_PartNumberInfo", partNumberInfoText, INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_INFOBOX_X, INSET_DRAWING_TEXTBOX_WIDTH, partNumberInfoLabel.Y)

            'Notes
            'support legacy customer part number
            If Not String.IsNullOrEmpty(s.CustomerInfo.CustomerPartNumber) Or s.CalibrationPoints.Count > 0 Or Not String.IsNullOrEmpty(s.Notes) Or Not String.IsNullOrEmpty(s.CustomOptions) Then
                ' The entry condition repeats the four checks below, so whenever this row exists
                ' at least one part is added and the joined text is not empty.
                Dim notesInfoLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(drawing, scaleFactor, "SensorInset_NotesLabel", "Note", INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_LABELBOX_WIDTH, imageHeight)
                ' Parts are collected in a fixed order: customer part number, calibration points,
                ' report interval, custom options, then notes.
                Dim sb As New List(Of String)
                If Not String.IsNullOrEmpty(s.CustomerInfo.CustomerPartNumber) Then
                    sb.Add("Cust. P/N: " & s.CustomerInfo.CustomerPartNumber)
                End If
                If s.CalibrationPoints.Count > 0 Then
                    ' Points are comma-joined and followed by one unit symbol. Points 100 and 200
                    ' give "Cal Points: 100, 200" plus the calibration unit symbol.
                    sb.Add("Cal Points: " & TextUtil.JoinFromListOfDouble(s.CalibrationPoints, ", ") & " " & EngineeringUtil.GetTemperatureUnitSymbolString(s.CalibrationTemperatureUnits, True))
                    ' The interval is only reported when calibration points exist and the interval
                    ' is positive; zero or less adds nothing.
                    If s.CalibrationReportInterval > 0 Then
                        sb.Add("Rpt. Intrvl: " & CStr(s.CalibrationReportInterval) & " " & EngineeringUtil.GetTemperatureUnitSymbolString(s.CalibrationTemperatureUnits, True))
                    End If
                End If
                If Not String.IsNullOrEmpty(s.CustomOptions) Then
                    sb.Add("Cust. Options: " & s.CustomOptions)
                End If
                If Not String.IsNullOrEmpty(s.Notes) Then
                    sb.Add("Cust. Notes: " & s.Notes)
                End If
                ' The parts are separated by semicolons because each part may already contain
                ' commas.
                Dim notesInfoBox As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(drawing, scaleFactor, "SensorInset_NotesInfo", TextUtil.JoinFromListOfString(sb, "; "), INSET_DRAWING_ROUND_DX, INSET_DRAWING_MARGIN, INSET_DRAWING_HEADERBOX_HEIGHT, INSET_DRAWING_INFOBOX_X, INSET_DRAWING_TEXTBOX_WIDTH, notesInfoLabel.Y)
            End If


            ' Adds a bottom margin so the frame's lower edge clears the last row.
            imageHeight += INSET_DRAWING_MARGIN
            ' The frame is created last, with the accumulated height and the full width, so it
            ' outlines every row above it.
            Dim frameBox As RectangleShapeElement = CreateStandardBoxElement(drawing, scaleFactor, "SensorInset_FrameBox", String.Empty, INSET_DRAWING_TEXT_FONTSIZE_3, imageHeight, insetWidth)
            ' Both fill colours are cleared so the frame draws only its border and does not cover
            ' the rows beneath.
            frameBox.Fill.ForegroundColor = Color.Transparent
            frameBox.Fill.BackgroundColor = Color.Transparent

            'Returns the drawing
            drawing.Canvas.Height = imageHeight
            ' The canvas is set to the computed size before saving, so the rendered image matches
            ' the layout.
            drawing.Canvas.Width = imageWidth
            ' The stream is not closed here because an Image created with Image.FromStream needs
            ' its stream to stay open for as long as the image is used.
            Dim ms As New MemoryStream()
            drawing.Save(ms)
            Dim img As Image = Image.FromStream(ms) 'image from memory...

            ' The caller receives the image and is responsible for disposing it.
            Return img

        End Function

#End Region

#End Region

#End Region

    End Class

End Namespace
