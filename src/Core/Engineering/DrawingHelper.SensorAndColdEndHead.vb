' Builds the sensor pieces of an engineering drawing from scaled template images. Each builder
' gathers DrawingImageElement objects, positions them with offsets taken from thread overlaps and
' padding, and hands them to GetDrawingImage to be composed. The head and connector builders
' replace the caller's element list and reset its centerline through ByRef parameters, so the
' caller can lay the parts out further. The inset builders render a boxed label/info table onto
' their own canvas and return it as an Image.
Imports System.Drawing
Imports System.IO
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Neodynamic.WebControls.ImageDraw
Imports Shenker.Library.Utilities

Namespace Core.Engineering
Partial Public NotInheritable Class DrawingHelper

#Region " BUSINESS "

	''' <summary>
	''' Picks the drawing builder by sensor category; only StandardSensor has one here, so any other
	''' category returns Nothing and leaves elements and centerLineY as the caller passed them.
	''' </summary>
	Private Shared Function GetImage_Sensor(scaleFactor As Double, s As ISensor, displaySettings As DisplaySettings, includeMarkup As Boolean, stemLength As Integer, ByRef elements As List(Of DrawingImageElement), ByRef centerLineY As Integer) As Image
		Dim sensorImage As Image = Nothing

		Select Case s.SensorCategory
			Case ISensor.SensorCategories.StandardSensor
				sensorImage = GetImage_Sensor_StandardSensor(scaleFactor, CType(s, StandardSensor), displaySettings, includeMarkup, stemLength, elements, centerLineY)
		End Select

		Return sensorImage
	End Function

	''' <summary>
	''' Draws the cold-end head by choosing a head template PNG from a code built from the sensor,
	''' adding an optional threaded fitting (and an adapter for 3/4 sizes), then padding the content
	''' so the head lines up with the stem.
	''' </summary>
	Private Shared Function GetImage_Sensor_StandardSensor_ColdEndTermination_Head(scaleFactor As Double, includeMarkup As Boolean, s As StandardSensor, ByRef centerlineY As Integer, ByRef elements As List(Of DrawingImageElement)) As Image
		Dim imgDraw As ImageDraw = GetImageDraw()
		' The caller's list is replaced, not appended to, and centerlineY starts at 0 for each
		' call.
		elements = New List(Of DrawingImageElement)
		Dim totalHeight As Integer = 0
		Dim offsetX As Integer = 0
		centerlineY = 0

		' Scaled amount removed from each head offset below; at scaleFactor 1 it is 75 pixels.
		Dim paddingAdjust As Integer = CInt(scaleFactor * 75)
		Dim headHPadding As Integer = CInt(scaleFactor * DRAWING_HEAD_HPADDING)
		' Thread overlaps are pulled back from fitting positions so the threaded ends are drawn
		' inside the part they screw into.
		Dim processThreadOverlap As Integer = CInt(GetThreadOverlap(scaleFactor, AttachingDeviceProperties.GetStandardProcessNPTSize()))
		Dim headThreadOverlap As Integer = CInt(GetThreadOverlap(scaleFactor, s.ColdEndTermination.HeadConnectionSize))

		Dim headOption As CatalogOptionItem = ColdEndTermination.GetHeadCatalogOption(s.ColdEndTermination.Head, s.ColdEndTermination.HeadConnectionSize)
		Dim headImagePath As String = FILEPATH_TEMPLATES_HEADS
		' "X" is the fallback code when no other branch supplies one.
		Dim headCode As String = "X"

		' A bimetal code is built from a dial-style letter, "_3_" and the brand: an AllAngle dial
		' gives "bimetal_A_3_" plus the brand name. A dial style outside the three cases adds no
		' letter.
		Select Case s.SensorType
			Case ISensor.SensorTypes.Bimetal
				headCode = "bimetal_"
				Select Case s.Bimetal.DialStyle
					Case BimetalProperties.DialStyles.AllAngle
						headCode &= "A"
					Case BimetalProperties.DialStyles.Rear
						headCode &= "R"
					Case BimetalProperties.DialStyles.RightAngle
						headCode &= "L"
				End Select
				headCode = headCode & "_3_" & s.Bimetal.Brand.ToString()
			Case Else
				' A miniature head on a double-threaded attaching device falls back to the "X"
				' template; every other non-bimetal sensor uses the head catalog option's code.
				If s.ColdEndTermination.HeadIsMiniature And s.AttachingDevice.IsDoubleThreaded Then
					headCode = "X"
				Else
					headCode = headOption.Code
				End If
		End Select

		' Suffixes pick variant templates: code "8PA" with a breakaway chain and a Sensor_SSTag
		' tag gives "8PA_2_sstag.png" under the heads folder.
		headImagePath = headImagePath & headCode & If(s.ColdEndTermination.HeadBreakawayChain, "_2", String.Empty) & If(s.TaggingProperties.TagType = AssemblyItemTaggingProperties.TagTypes.Sensor_SSTag, "_sstag", String.Empty) & ".png"

		Dim headElement As DrawingImageElement = CreateImageElement("HeadElement", GetImage(headImagePath, scaleFactor))
		' Depth 100 is the reference; the adapter is placed 5 below it.
		headElement.Depth = 100
		elements.Add(headElement)

		Dim headConnectionSize As Double = s.ColdEndTermination.HeadConnectionSize
		Dim headNptSymbol As String = AttachingDeviceProperties.GetProcessNPTCatalogSymbol(headConnectionSize)
		Dim standardNptSymbol As String = AttachingDeviceProperties.GetProcessNPTCatalogSymbol(AttachingDeviceProperties.GetStandardProcessNPTSize())
		Dim connectorImagePath As String = String.Empty
		' A 0.75 head connection is drawn with a fitting at the standard NPT size and an LRB
		' adapter bridging to the head thread.
		Dim needsAdapter As Boolean = (headConnectionSize = 0.75)

		' Lead-wire sensors get a "CG_" fitting. Otherwise an "F_" fitting is drawn only for
		' sensors that are neither beaded thermocouples nor bimetals, and only when they have no
		' attaching device and are not matching sensors, or when the attaching device is
		' single-threaded. Under VB precedence, And binds before Or.
		If s.HasLeadWire Then
			connectorImagePath = "~/common/images/templates_new/fittings/CG_" & If(needsAdapter, standardNptSymbol, headNptSymbol) & ".png"
		ElseIf Not (s.SensorType = ISensor.SensorTypes.BeadedThermocouple Or s.SensorType = ISensor.SensorTypes.Bimetal) And (Not s.HasAttachingDevice And Not s.IsMatchingSensor Or s.AttachingDevice.IsSingleThreaded) Then
			connectorImagePath = "~/common/images/templates_new/fittings/F_" & If(needsAdapter, standardNptSymbol, headNptSymbol) & ".png"
		End If

		If Not String.IsNullOrEmpty(connectorImagePath) Then
			Dim connectorElement As DrawingImageElement = CreateImageElement("HeadConnector", GetImage(connectorImagePath, scaleFactor))
			Dim adapterElement As Object = Nothing
			Dim connectorWidth As Integer = connectorElement.Width

			' offsetX becomes negative by the overlaps, so the composed image is shifted left to
			' account for the threads that are tucked in.
			offsetX -= headThreadOverlap

			If needsAdapter Then
				Dim adapterImagePath As String = "~/common/images/templates_new/fittings/LRB_" & headNptSymbol & ".png"
				adapterElement = CreateImageElement("ConnectorThreadAdapterElement", GetImage(adapterImagePath, scaleFactor))
				adapterElement.Depth = headElement.Depth - 5
				offsetX -= processThreadOverlap
				' The adapter starts at the head's right edge, less padding and thread overlap.
				' The connector follows the adapter, less the process overlap: head width 300,
				' padding 20, head overlap 10 gives adapter X 270, and with adapter width 80 and
				' process overlap 12 the connector X is 338.
				adapterElement.X = headElement.Width - (headHPadding + headThreadOverlap)
				elements.Add(adapterElement)
				connectorWidth += adapterElement.Width - processThreadOverlap
				connectorElement.X = adapterElement.X + adapterElement.Width - processThreadOverlap
				connectorWidth += adapterElement.Width
			Else
				connectorElement.X = headElement.Width - (headHPadding + headThreadOverlap)
			End If

			elements.Add(connectorElement)
		End If

		' Vertical offsets per head code, as fractions of the head image height. A positive value
		' becomes top padding and a negative one bottom padding, each reduced by paddingAdjust.
		' For "8PA" with height 220: 220*0.3636 ≈ 80, which at scale 1 gives top padding 5.
		Dim headOffsets As New Dictionary(Of String, Integer)
		headOffsets.Add("6I", CInt(headElement.Height * 0.4))
		' The 644 heads are shifted only when the sensor has no tag type; with a tag type the
		' offset is 0 and no padding is applied.
		headOffsets.Add("644", CInt(-Math.Round(headElement.Height * If(Not s.TaggingProperties.HasTagType, 0.125, 0.0))))
		headOffsets.Add("644_B", CInt(-Math.Round(headElement.Height * If(Not s.TaggingProperties.HasTagType, 0.125, 0.0))))
		' Bimetal codes start with "bimetal_", so adding one cannot collide with the fixed keys,
		' which Dictionary.Add would reject. Rear dials get no entry.
		If s.SensorType = ISensor.SensorTypes.Bimetal Then
			Select Case s.Bimetal.DialStyle
				Case BimetalProperties.DialStyles.AllAngle, BimetalProperties.DialStyles.RightAngle
					headOffsets.Add(headCode, CInt(headElement.Height * 0.3333333333333333))
			End Select
		End If
		headOffsets.Add("8PA", CInt(headElement.Height * 0.36363636363636365))
		headOffsets.Add("8PS", CInt(headElement.Height * 0.36363636363636365))
		headOffsets.Add("688A1", CInt(headElement.Height * 0.36363636363636365))
		headOffsets.Add("688S1", CInt(headElement.Height * 0.36363636363636365))
		headOffsets.Add("3144", CInt(headElement.Height * 0.36363636363636365))
		headOffsets.Add("3144_B", CInt(headElement.Height * 0.36363636363636365))

		Dim contentPadding As New Padding()
		' Head codes without an entry, including "X", get no content padding.
		If headOffsets.ContainsKey(headCode) Then
			Dim headOffset As Integer = headOffsets(headCode)
			If headOffset > 0 Then
				contentPadding.Top = headOffset - paddingAdjust
			ElseIf headOffset < 0 Then
				contentPadding.Bottom = Math.Abs(headOffset) - paddingAdjust
			End If
		End If

		' totalHeight stays 0 here; outer padding is empty and only the computed content padding
		' is passed.
		Return GetDrawingImage(imgDraw, elements, totalHeight, offsetX, centerlineY, New Padding(), contentPadding, "sensor_coldendtermination_head")
	End Function

	''' <summary>
	''' Draws the connector end by wrapping the plug/jack drawing as one element. A multi-lead
	''' armored sensor repeats that element once per lead.
	''' </summary>
	Private Shared Function GetImage_Sensor_StandardSensor_ColdEndTermination_Connector(scaleFactor As Double, includeMarkup As Boolean, s As StandardSensor, displaySettings As DisplaySettings, ByRef centerlineY As Integer, ByRef elements As List(Of DrawingImageElement)) As Image
		Dim imgDraw As ImageDraw = GetImageDraw()
		elements = New List(Of DrawingImageElement)
		Dim totalHeight As Integer = 0
		Dim offsetX As Integer = 0
		centerlineY = 0

		Dim imagePath As String = String.Empty
		Dim templatePath As String = "~/common/images/templates_new/connectors/"
		Dim connectorCode As String = String.Empty
		Dim plugJackElements As List(Of DrawingImageElement)
		Dim connectorImage As Image

		Dim diameter As Double = s.Diameter
		connectorCode = "2500"

		plugJackElements = New List(Of DrawingImageElement)

		' A plug/jack is drawn only for sensors without lead wire or with armor; otherwise the
		' element list stays empty.
		If Not s.HasLeadWire Or s.HasArmor Then
			Dim connectorElement As DrawingImageElement = CreateImageElement("ConnectorAssembly", GetImage_Sensor_StandardSensor_ColdEndTermination_Connector_PlugJack(scaleFactor, includeMarkup, s, displaySettings, centerlineY, plugJackElements))
			' The centerline produced by the plug/jack builder is carried onto the wrapping
			' element.
			connectorElement.VerticalCenterLine = centerlineY
			connectorElement.Depth = 500

			' Clones are stacked down at armorSpread intervals, and only the first counts toward
			' overall width. With 3 leads, spread 40 and height 60, the Y values are 0, 40 and 80,
			' and totalHeight is 140.
			If s.HasLeadWire And s.LeadWireCount > 1 Then
				Dim armorSpread As Integer = GetArmorSpread(scaleFactor, s)
				For i As Integer = 1 To s.LeadWireCount
					Dim leadElement As DrawingImageElement = connectorElement.Clone()
					leadElement.Name &= "_" & CStr(i)
					leadElement.VerticalCenterLine = Integer.MaxValue
					If i > 1 Then leadElement.ExcludeFromOverallWidth = True
					leadElement.Y = (i - 1) * armorSpread
					totalHeight = leadElement.Y + leadElement.Height
					elements.Add(leadElement)
				Next
			Else
				elements.Add(connectorElement)
			End If
		End If

		' The plug/jack sub-elements are appended only after composing, so this image is built
		' from the wrapping elements alone while the caller still receives the sub-elements.
		connectorImage = GetDrawingImage(imgDraw, elements, totalHeight, offsetX, centerlineY, "sensor_coldendtermination_connector")
		elements.AddRange(plugJackElements)

		Return connectorImage
	End Function

#Region " INSET BUILDERS "

	''' <summary>
	''' Renders a table describing a ceramic protection tube: a gray header, then label/info rows
	''' for tube, attaching device, optional tagging, part number and optional notes, all inside a
	''' transparent frame.
	''' </summary>
	Public Shared Function GetImage_CeramicProtectionTube_Inset(scaleFactor As Double, insetWidth As Integer, tube As ProtectionTube, displaySettings As DisplaySettings) As Image
		Dim ceramic As CeramicProtectionTubeProperties = tube.Ceramic
		Dim imgDraw As ImageDraw = GetImageDraw()
		Dim currentY As Integer = 0
		Dim canvasWidth As Integer = insetWidth

		Dim borderWidth As Integer = CInt(scaleFactor * 3)
		Dim smallSpacing As Integer = CInt(scaleFactor * 6)
		Dim boxPadding As Integer = CInt(scaleFactor * 9)
		Dim rowSpacing As Integer = CInt(scaleFactor * 37.5)
		Dim fontSize2 As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_2)
		Dim fontSize3 As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_3)
		Dim fontSize4 As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_4)
		Dim fontSize5 As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_5)
		Dim labelFontSize As Integer = CInt(scaleFactor * 20)
		Dim fontSize8 As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_8)

		' The width is split into twelfths; each label takes two of them less the border, and the
		' info box overlaps it by one border. With width 1200 and border 3: column 100, label 194,
		' info X 191, info width 1009.
		Dim columnUnit As Integer = CInt(insetWidth / 12)
		' Each row fits one and a half lines of the size-3 font plus padding above and below.
		Dim rowHeight As Integer = CInt(1.5 * fontSize3 + 2 * boxPadding)
		Dim labelWidth As Integer = 2 * (columnUnit - borderWidth)
		Dim infoWidth As Integer = insetWidth - labelWidth + borderWidth
		Dim infoX As Integer = labelWidth - borderWidth

		Dim headerBox As RectangleShapeElement = CreateStandardBoxElement(imgDraw, scaleFactor, "CeramicProtectionTubeInset_HeaderBox", ProtectionTube.GetTypeString(tube.Type) & " Protection Tube", fontSize4, rowHeight, insetWidth)
		headerBox.TextAlignment = ContentAlignment.MiddleCenter
		headerBox.Fill.BackgroundColor = Color.LightGray
		' Rows start below the header; currentY goes to each label-box helper, and each info box
		' takes its label's Y.
		currentY += headerBox.Height

		Dim tubeLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(imgDraw, scaleFactor, "CeramicProtectionTubeInset_TubeLabel", "Tube", labelFontSize, borderWidth, rowHeight, labelWidth, currentY)
		Dim tubeText As String = CeramicProtectionTubeProperties.GetTubeSizeString(ceramic.TubeSize, ceramic.MaterialType, True) & " " & CeramicProtectionTubeProperties.GetMaterialTypeString(ceramic.MaterialType, ceramic.MaterialType_Other) & " Tube" & "; " & EngineeringUtil.GetDimensionString_Precise(EngineeringUtil.UnitStandards.English, ceramic.Length) & " Length (L)" & If(tube.IncludeCapAndChain, "; w/Cap & Chain", String.Empty)
		Dim tubeInfo As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(imgDraw, scaleFactor, "CeramicProtectionTubeInset_TubeInfo", tubeText, labelFontSize, borderWidth, rowHeight, infoWidth, infoX, tubeLabel.Y)

		Dim attachingDeviceLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(imgDraw, scaleFactor, "CeramicProtectionTubeInset_AttachingDeviceLabel", "Attaching Device", labelFontSize, borderWidth, rowHeight, labelWidth, currentY)
		Dim attachingDeviceText As String = CeramicProtectionTubeProperties.GetAttachingDeviceCatalogOption(ceramic).Name
		' Extra detail depends on the device type; any other type shows only the catalog option
		' name.
		Select Case ceramic.AttachingDevice
			Case CeramicProtectionTubeProperties.AttachingDevices.Collar
				attachingDeviceText = attachingDeviceText & "; " & CeramicProtectionTubeProperties.GetCollarODString(ceramic) & " OD"
			Case CeramicProtectionTubeProperties.AttachingDevices.HexBushing
				attachingDeviceText = attachingDeviceText & "; " & CeramicProtectionTubeProperties.GetSensorConnectionSizeString(ceramic) & " x " & CeramicProtectionTubeProperties.GetProcessConnectionSizeString(ceramic)
			Case CeramicProtectionTubeProperties.AttachingDevices.Sleeve_CarbonSteel
				attachingDeviceText = attachingDeviceText & "; " & CeramicProtectionTubeProperties.GetProcessConnectionSizeString(ceramic)
		End Select
		Dim attachingDeviceInfo As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(imgDraw, scaleFactor, "CeramicProtectionTubeInset__AttachingDeviceInfo", attachingDeviceText, labelFontSize, borderWidth, rowHeight, infoWidth, infoX, attachingDeviceLabel.Y)

		' The tagging row appears only when a tag type or any tagging option is selected.
		If tube.TaggingProperties.HasTagType Or tube.TaggingProperties.HasSelectedTaggingOptions Then
			Dim taggingLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(imgDraw, scaleFactor, "CeramicProtectionTubeInset_TaggingLabel", "Tagging", labelFontSize, borderWidth, rowHeight, labelWidth, currentY)
			Dim taggingText As String = tube.TaggingProperties.Description(displaySettings)
			Dim taggingInfo As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(imgDraw, scaleFactor, "CeramicProtectionTubeInset_TaggingInfo", taggingText, labelFontSize, borderWidth, rowHeight, infoWidth, infoX, taggingLabel.Y)
		End If

		Dim partNumberLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(imgDraw, scaleFactor, "CeramicProtectionTubeInset_PartNumberLabel", "LANDAVEL Part #", labelFontSize, borderWidth, rowHeight, labelWidth, currentY)
		Dim partNumberText As String = tube.LANDAVELPartNumber
		Dim partNumberInfo As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(imgDraw, scaleFactor, "CeramicProtectionTubeInset_PartNumberInfo", partNumberText, labelFontSize, borderWidth, rowHeight, infoWidth, infoX, partNumberLabel.Y)

		' The note row combines the customer part number and notes, whichever are present,
		' separated by "; ".
		If Not String.IsNullOrEmpty(tube.CustomerInfo.CustomerPartNumber) Or Not String.IsNullOrEmpty(tube.Notes) Then
			Dim notesLabel As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(imgDraw, scaleFactor, "CeramicProtectionTubeInset_NotesLabel", "Note", labelFontSize, borderWidth, rowHeight, labelWidth, currentY)
			Dim notes As New List(Of String)
			If Not String.IsNullOrEmpty(tube.CustomerInfo.CustomerPartNumber) Then notes.Add("Cust. P/N: " & tube.CustomerInfo.CustomerPartNumber)
			If Not String.IsNullOrEmpty(tube.Notes) Then notes.Add("Cust. Notes: " & tube.Notes)
			Dim notesInfo As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(imgDraw, scaleFactor, "CeramicProtectionTubeInset_NotesInfo", TextUtil.JoinFromListOfString(notes, "; "), labelFontSize, borderWidth, rowHeight, infoWidth, infoX, notesLabel.Y)
		End If

		' The extra border width keeps the frame's bottom edge inside the canvas.
		currentY += borderWidth

		' The frame spans the full accumulated height with a transparent fill, so it draws only an
		' outline around the rows.
		Dim frameBox As RectangleShapeElement = CreateStandardBoxElement(imgDraw, scaleFactor, "CeramicProtectionTubeInset_FrameBox", String.Empty, fontSize3, currentY, insetWidth)
		frameBox.Fill.ForegroundColor = Color.Transparent
		frameBox.Fill.BackgroundColor = Color.Transparent

		' The canvas is sized only after all rows are placed, since its height comes from
		' currentY.
		imgDraw.Canvas.Height = currentY
		imgDraw.Canvas.Width = canvasWidth

		' Image.FromStream needs its stream to stay open for the image's lifetime, so the
		' MemoryStream is not closed here.
		Dim imageStream As New MemoryStream()
		imgDraw.Save(imageStream)

		Return Image.FromStream(imageStream)
	End Function

	''' <summary>
	''' Same category dispatch as GetImage_Sensor, but for the description inset; categories other
	''' than StandardSensor return Nothing.
	''' </summary>
	Private Shared Function GetImage_Sensor_Inset(scaleFactor As Double, insetWidth As Integer, s As ISensor, displaySettings As DisplaySettings) As Image
		Dim sensorImage As Image = Nothing

		Select Case s.SensorCategory
			Case ISensor.SensorCategories.StandardSensor
				sensorImage = GetImage_Sensor_StandardSensor_Inset(scaleFactor, insetWidth, CType(s, StandardSensor), displaySettings)
		End Select

		Return sensorImage
	End Function

#End Region

#End Region

#Region " SUBROUTINES / CACHING "


#End Region

#Region " SUBROUTINES / GENERAL "


#End Region


#Region " SUBROUTINES / DISPOSITION "


#End Region

#Region " SUBROUTINES / AUXILIARY "


#End Region

#Region " SUBROUTINES / VALIDATION "


#End Region

#Region " SUBROUTINES / UPDATE "

#End Region

#Region " SUBROUTINES / SAVE "


#End Region

#Region " SUBROUTINES / SELECT "


#End Region

#Region " SUBROUTINES / DELETE "


#End Region

#Region " SUBROUTINES / DIAGNOSTICS "

#End Region

#Region " SUBROUTINES / SYSTEM / ERROR "


#End Region

#Region " SUBROUTINES / SYSTEM / LOGGING "


#End Region

#Region " SUBROUTINES / SYSTEM / FILE "


#End Region

End Class

End Namespace
