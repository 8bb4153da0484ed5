' Renders a thermowell's specification as a bordered table image: a gray header naming the
' thermowell, then rows of paired label and value boxes, then a transparent frame box. Boxes
' within a row are chained left to right, each starting at the previous box's X plus Width minus
' inBetweenPadding, so every column position follows from insetWidth/12 and the label width. Row
' contents depend on ThermowellType, shank style, thread type, flange or sanitary data, tagging
' and notes; some boxes are dropped or replaced by a blank spacer so that the later columns stay
' aligned. At the end the ImageDraw canvas is sized from currentY and insetWidth, saved to a
' MemoryStream and returned as a System.Drawing image.
Imports System.IO
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Neodynamic.WebControls.ImageDraw
Imports Shenker.Library.Utilities

Namespace Core.Engineering
	Partial Public NotInheritable Class DrawingHelper

#Region "Constants"
#End Region

#Region "Thermowell Inset"
		''' <summary>
		''' Builds the thermowell inset image at the given scale and width; all sizes and paddings
		''' scale linearly with scaleFactor, while displaySettings only controls how dimensions and
		''' descriptions are formatted.
		''' </summary>
		Public Shared Function GetImage_Thermowell_Inset(ByVal scaleFactor As Double, insetWidth As Integer, ByVal tw As Assemblies.Thermowells.Thermowell, ByVal displaySettings As DisplaySettings) As Drawing.Image
			' Every box below is created against this ImageDraw, and its Save call at the end
			' produces the returned image.
			Dim tempImageDraw As ImageDraw = GetImageDraw()

			Dim currentY As Integer = 0
			Dim lineWidth As Integer = insetWidth
			' CInt rounds to the nearest integer and sends halves to the even value, so a
			' scaleFactor of 1.5 gives CInt(4.5) = 4 here, not 5; paddings can therefore be a
			' pixel off a straight proportion.
			Dim inBetweenPadding As Integer = CInt(scaleFactor * 3.0)
			Dim innerPadding As Integer = CInt(scaleFactor * 6.0)
			Dim downPadding As Integer = CInt(scaleFactor * 9.0)
			Dim lineHeight As Integer = CInt(scaleFactor * 37.5)
			Dim textFontSize_Two As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_2)
			Dim textFontSize_Three As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_3)
			Dim textFontSize_Four As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_4)
			Dim textFontSize_Five As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_5)
			Dim textFontSize_Seven As Integer = CInt(scaleFactor * 20.0)
			Dim textFontSize_Eight As Integer = CInt(scaleFactor * DRAWING_TEXT_FONTSIZE_8)

			' This is one twelfth of the inset and serves as the width unit for the narrow value
			' boxes; with insetWidth 600 it is 50, and with 610 it is CInt(50.83) = 51.
			Dim threeTwelveLineWidth As Integer = CInt(insetWidth / 12.0)

			' Row height is one and a half times the size-three font plus padding above and below;
			' at scaleFactor 1, downPadding is 9, so it comes to 18 plus 1.5 times that font size.
			Dim fullLineHeight As Integer = CInt((1.5 * textFontSize_Three) + (2 * downPadding))
			' Label width is two twelfths less the overlap, counted twice; at scaleFactor 1 and
			' insetWidth 600 it is 2 * (50 - 3) = 94.
			Dim halfWidth As Integer = (2 * (threeTwelveLineWidth - inBetweenPadding))

			' This is the width that is left from remainingWidth to the right edge, because startX
			' + remainingWidth always equals insetWidth (509 + 91 = 600 in the running example);
			' the full-width rows further down pass it as their width.
			Dim startX As Integer = (insetWidth - halfWidth) + inBetweenPadding
			Dim textStartX As Integer = 0
			' A value box that follows a label starts here, inBetweenPadding before the label
			' ends, so the two borders overlap; in the example it is 94 - 3 = 91.
			Dim remainingWidth As Integer = halfWidth - inBetweenPadding

			''Draw Thermowell Header Box
			Dim _drawingElement_HeaderBox As RectangleShapeElement

			Dim _sHeaderText As String = "Thermowell"

			''Draw Thermowell Header Box
			Select Case tw.ThermowellType
				' Only these two types get their type name as a prefix (type string, a space, then
				' "Thermowell"); every other type keeps the plain header.
				Case Assemblies.Thermowells.Thermowell.ThermowellTypes.LimitedSpace,
					 Assemblies.Thermowells.Thermowell.ThermowellTypes.CoalPulverizing
					_sHeaderText = String.Concat(
					Assemblies.Thermowells.Thermowell.GetTypeString(tw.ThermowellType),
					" ",
					_sHeaderText)
			End Select

			' The header spans the full insetWidth and is one row tall, and its height becomes the
			' starting currentY for the property rows.
			_drawingElement_HeaderBox = DrawingHelper.CreateStandardBoxElement(tempImageDraw,
																			   scaleFactor,
																			   "ThermowellInset_HeaderBox",
																			   _sHeaderText,
																			   textFontSize_Four,
																			   fullLineHeight,
																			   insetWidth)
			_drawingElement_HeaderBox.TextAlignment = Drawing.ContentAlignment.MiddleCenter
			_drawingElement_HeaderBox.Fill.BackgroundColor = Drawing.Color.LightGray
			' The first box of each later row (Connection Type, Shank Style, Stem Length, Root,
			' Tip OD, Tagging, part number, Note) is given this currentY.
			currentY = currentY + _drawingElement_HeaderBox.Height

			'Draw Properties Boxes...

			Dim _labelBox_Orientation As RectangleShapeElement
			Dim _infoBox_Orientation As RectangleShapeElement

			''Draw Connection Type Boxes
			_labelBox_Orientation = DrawingHelper.GetDrawingElement_AssemblyItem_Inset_LabelBox(
			tempImageDraw, scaleFactor, "ThermowellInset_ConnectionTypeLabel", "Connection Type",
			textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, currentY)

			Dim _sConnTypeString As String = String.Concat(
			Assemblies.Thermowells.Thermowell.GetConnectionTypeString(tw.ThermowellType),
			"; Plug/Chain: ",
			TextUtil.BooleanToYesNo(tw.IncludePlugAndChain))

			' Here the parameters are width, then X, then Y: a width of four twelfths less
			' overlaps (188 in the example) placed at remainingWidth (91), so the box ends at 279.
			_infoBox_Orientation = DrawingHelper.GetDrawingElement_AssemblyItem_Inset_InfoBox(
			tempImageDraw, scaleFactor, "ThermowellInset_ConnectionTypeInfo",
			_sConnTypeString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
			(4 * (threeTwelveLineWidth - inBetweenPadding)),
			remainingWidth,
			_labelBox_Orientation.Y)

			''Draw Material Boxes
			Dim _labelBox_Material As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
			tempImageDraw, scaleFactor, "ThermowellInset_MaterialLabel", "Material",
			textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, 0)
			' Each following box in a row starts inBetweenPadding before the previous one ends;
			' here that is 91 + 188 - 3 = 276, and the label reuses the row's Y instead of the 0
			' it was created with.
			_labelBox_Material.X = _infoBox_Orientation.X + _infoBox_Orientation.Width - inBetweenPadding
			_labelBox_Material.Y = _labelBox_Orientation.Y

			Dim _sMaterialString As String = tw.Material.Name

			' For coal pulverizing wells the fixed text replaces the material name, whatever
			' tw.Material holds.
			If tw.ThermowellType = Assemblies.Thermowells.Thermowell.ThermowellTypes.CoalPulverizing _
				Then _sMaterialString = "Stainless Steel with Ceramic Sleeving"

			' The last box of a row takes whatever width is left up to insetWidth; in the example
			' it is 600 - (276 + 94 - 3) = 233, starting at 367.
			Dim _infoBox_Material As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
			tempImageDraw, scaleFactor, "ThermowellInset_MaterialInfo",
			_sMaterialString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
			insetWidth - (_labelBox_Material.X + _labelBox_Material.Width - inBetweenPadding),
			_labelBox_Material.X + _labelBox_Material.Width - inBetweenPadding,
			_labelBox_Material.Y)

			''Draw Shank Style Boxes
			Dim _labelBox_ShankStyle As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
			tempImageDraw, scaleFactor, "ThermowellInset_ShankStyleLabel", "Shank Style",
			textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, currentY)

			' A "(FR)" suffix marks the fast-response shank option; any other response shows the
			' style name alone.
			Dim _sShankStyleString As String =
			Assemblies.Thermowells.Thermowell.GetShankStyleString(tw.ShankStyle) &
			If(tw.ShankResponse = Assemblies.Thermowells.Thermowell.ShankResponseOptions.Fast, " (FR)", String.Empty)

			' Narrow value boxes are one twelfth wide, so this row runs as label 0 to 94, value 91
			' to 141, Bore label 138 to 232, value 229 to 279, then Sensor Conn. at 276, lining up
			' with the row above.
			Dim _infoBox_ShankStyle As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
			tempImageDraw, scaleFactor, "ThermowellInset_ShankStyleInfo",
			_sShankStyleString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
			threeTwelveLineWidth,
			_labelBox_ShankStyle.X + _labelBox_ShankStyle.Width - inBetweenPadding,
			_labelBox_ShankStyle.Y)

			''Draw Bore Size Boxes
			Dim _labelBox_BoreSize As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
			tempImageDraw, scaleFactor, "ThermowellInset_BoreSizeLabel", "Bore Dia. (d)",
			textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, 0)
			_labelBox_BoreSize.X = _infoBox_ShankStyle.X + _infoBox_ShankStyle.Width - inBetweenPadding
			_labelBox_BoreSize.Y = _infoBox_ShankStyle.Y

			Dim _sBoreSizeString As String = EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, tw.BoreSize)

			Dim _infoBox_BoreSize As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
			tempImageDraw, scaleFactor, "ThermowellInset_BoreSizeInfo",
			_sBoreSizeString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
			threeTwelveLineWidth,
			_labelBox_BoreSize.X + _labelBox_BoreSize.Width - inBetweenPadding,
			_labelBox_BoreSize.Y)

			' ''Draw Sensor Connection Boxes
			Dim _labelBox_SensorConnection As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
			tempImageDraw, scaleFactor, "ThermowellInset_SensorConnectionLabel", "Sensor Conn. (IC)",
			textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, 0)
			_labelBox_SensorConnection.X = _infoBox_BoreSize.X + _infoBox_BoreSize.Width - inBetweenPadding
			_labelBox_SensorConnection.Y = _labelBox_BoreSize.Y

			Dim _sSensorConnectionString As String = Assemblies.Thermowells.Thermowell.GetSensorConnectionTypeString(tw)

			Dim _infoBox_SensorConnection As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
			tempImageDraw, scaleFactor, "ThermowellInset_SensorConnectionInfo",
			_sSensorConnectionString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter,
			fullLineHeight,
			insetWidth - (_labelBox_SensorConnection.X + _labelBox_SensorConnection.Width - inBetweenPadding),
			_labelBox_SensorConnection.X + _labelBox_SensorConnection.Width - inBetweenPadding,
			_labelBox_SensorConnection.Y)

			''Draw Stem Length Inset
			Dim sLabelText As String = "Stem Length (U)"

			' Socket weld and SwiftWell types relabel U as the unsupported length, but both labels
			' show the same UnsupportedLength value.
			If (tw.ThermowellType = Assemblies.Thermowells.Thermowell.ThermowellTypes.Socket_Weld Or
				tw.ThermowellType = Assemblies.Thermowells.Thermowell.ThermowellTypes.SwiftWell) Then
				sLabelText = "Unsupported Len. (U)"
			End If

			Dim labelBox_StemLength As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
			tempImageDraw, scaleFactor, "ThermowellInset_StemLengthLabel", sLabelText,
			textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, currentY)

			Dim sStemLength As String = EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, tw.UnsupportedLength)

			Dim infoBox_StemLength As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
			tempImageDraw, scaleFactor, "ThermowellInset_StemLengthInfo",
			sStemLength, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
			threeTwelveLineWidth,
			labelBox_StemLength.X + labelBox_StemLength.Width - inBetweenPadding,
			labelBox_StemLength.Y)

			Dim labelBox_ProcessConnection As RectangleShapeElement
			Dim infoBox_ProcessConnection As RectangleShapeElement

			Dim nextDrawX As Integer
			Dim nextDrawY As Integer

			''Draw Lag Extension Inset
			If tw.ThermowellType <> Assemblies.Thermowells.Thermowell.ThermowellTypes.LimitedSpace Then
				' The lag extension pair takes the third and fourth columns of the stem-length
				' row, between Stem Length and the process connection.
				Dim labelBox_LagExtension As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
				 tempImageDraw, scaleFactor, "ThermowellInset_LagExtensionLabel", "Lag Extension (T)",
				textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, 0)
				labelBox_LagExtension.X = infoBox_StemLength.X + infoBox_StemLength.Width - inBetweenPadding
				labelBox_LagExtension.Y = infoBox_StemLength.Y

				Dim _sNonApplicableString As String

				Select Case tw.ThermowellType
					Case Assemblies.Thermowells.Thermowell.ThermowellTypes.LimitedSpace
						_sNonApplicableString = "N/A"
					Case Else
						_sNonApplicableString = "None"
				End Select

				' A non-positive lag extension is shown as the placeholder text and not as a zero
				' dimension.
				Dim _sLagExtensionString As String = If(tw.LagExtension > 0.0,
														EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, tw.LagExtension),
														_sNonApplicableString)

				Dim infoBox_LagExtension As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
				tempImageDraw, scaleFactor, "ThermowellInset_LagExtensionInfo",
				_sLagExtensionString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
				threeTwelveLineWidth,
				labelBox_LagExtension.X + labelBox_LagExtension.Width - inBetweenPadding,
				labelBox_LagExtension.Y)

				' ''Draw Process Connection Boxes
				nextDrawX = infoBox_LagExtension.X + infoBox_LagExtension.Width - inBetweenPadding
				nextDrawY = infoBox_LagExtension.Y
			Else
				' Limited-space wells get one blank label box in place of the lag label and value
				' pair.
				Dim _sLagExtensionString As String = String.Empty

				' The width halfWidth + threeTwelveLineWidth - inBetweenPadding matches the span
				' of the label and value pair it replaces: 94 + 50 - 3 = 141, from 138 to 279, so
				' the process connection still starts at 276.
				Dim labelBox_LagExtension As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
				tempImageDraw, scaleFactor, "ThermowellInset_LagExtensionLabel", _sLagExtensionString,
				textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth + threeTwelveLineWidth - inBetweenPadding, 0)
				labelBox_LagExtension.X = infoBox_StemLength.X + infoBox_StemLength.Width - inBetweenPadding
				labelBox_LagExtension.Y = infoBox_StemLength.Y

				nextDrawX = labelBox_LagExtension.X + labelBox_LagExtension.Width - inBetweenPadding
				nextDrawY = labelBox_LagExtension.Y
			End If

			' ''Draw Process Connection Boxes
			labelBox_ProcessConnection = GetDrawingElement_AssemblyItem_Inset_LabelBox(
				 tempImageDraw, scaleFactor, "ThermowellInset_ProcessConnectionLabel", "Process Conn. Size",
				 textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, 0)
			' In either branch this lands at the same column (276 in the example), so the process
			' connection value spans to the right edge just as Material and Sensor Conn. do.
			labelBox_ProcessConnection.X = nextDrawX
			labelBox_ProcessConnection.Y = nextDrawY

			Dim sProcessConnectionString As String = Assemblies.Thermowells.Thermowell.GetStandardProcessConnectionSizeName(tw)

			' Only a DIN 2999 parallel pipe thread appends its thread length, giving "<size name>;
			' <length> (TL)".
			If tw.Thread.ThreadType = Assemblies.Thermowells.ThreadProperties.ThreadTypes.DIN_2999_Parallel_Pipe_Thread Then
				sProcessConnectionString = String.Concat(sProcessConnectionString, "; ",
														 EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, tw.Thread.ThreadLength), " (TL)")
			End If

			infoBox_ProcessConnection = GetDrawingElement_AssemblyItem_Inset_InfoBox(
			tempImageDraw, scaleFactor, "ThermowellInset_ProcessConnectionInfo",
			sProcessConnectionString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
			insetWidth - (labelBox_ProcessConnection.X + labelBox_ProcessConnection.Width - inBetweenPadding),
			labelBox_ProcessConnection.X + labelBox_ProcessConnection.Width - inBetweenPadding,
			labelBox_ProcessConnection.Y)

			''Draw Root Top Boxes
			Dim _labelBox_Root As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
			tempImageDraw, scaleFactor, "ThermowellInset_RootLabel", "Root (Q)",
			textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, currentY)

			Dim _sRootSizeString As String = EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, tw.RootDiameter)

			Dim _infoBox_Root As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
			tempImageDraw, scaleFactor, "ThermowellInset_RootInfo",
			_sRootSizeString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
			threeTwelveLineWidth,
			_labelBox_Root.X + _labelBox_Root.Width - inBetweenPadding,
			_labelBox_Root.Y)

			' These are the start of the area where Flange or Sanitary Info is drawn; unless the
			' tip thickness boxes replace them, they point just past the Root label, at the Root
			' value's X.
			Dim nextlabelBox_TopX As Integer = _labelBox_Root.X + _labelBox_Root.Width - inBetweenPadding
			Dim nextLabelBox_TopY As Integer = _labelBox_Root.Y

			' Coal pulverizing wells leave out both Tip Thickness and Step Length, so in their
			' Root and Tip OD rows only the first two columns are filled.
			If tw.ThermowellType <> Assemblies.Thermowells.Thermowell.ThermowellTypes.CoalPulverizing Then
				''Draw Tip Thickness Boxes
				Dim _labelBox_TipThickness As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
				tempImageDraw, scaleFactor, "ThermowellInset_TipThicknessLabel", "Tip Thickness (t)",
				textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, 0)
				_labelBox_TipThickness.X = _infoBox_Root.X + _infoBox_Root.Width - inBetweenPadding
				_labelBox_TipThickness.Y = _infoBox_Root.Y

				Dim sTipThicknessDisplay As String

				If tw.ThermowellType = Assemblies.Thermowells.Thermowell.ThermowellTypes.CoalPulverizing Then
					sTipThicknessDisplay = "N/A"
				Else
					sTipThicknessDisplay = EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, tw.TipThickness)
				End If

				Dim _infoBox_TipThickness As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
					tempImageDraw, scaleFactor, "ThermowellInset_TipThicknessInfo",
					sTipThicknessDisplay, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
					threeTwelveLineWidth,
					_labelBox_TipThickness.X + _labelBox_TipThickness.Width - inBetweenPadding,
					_labelBox_TipThickness.Y)

				' After the Tip Thickness value, the flange or sanitary block starts at the fifth
				' column (276 in the example), matching the process connection column above.
				nextlabelBox_TopX = _infoBox_TipThickness.X + _infoBox_TipThickness.Width - inBetweenPadding
				nextLabelBox_TopY = _infoBox_TipThickness.Y
			End If

			'Draw Tip Size Boxes
			Dim _labelBox_Tip As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
			tempImageDraw, scaleFactor, "ThermowellInset_TipLabel", "Tip OD (B)",
			textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, currentY)

			Dim _sRipSizeString As String = EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, tw.TipDiameter)

			Dim _infoBox_Rip As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
			tempImageDraw, scaleFactor, "ThermowellInset_RipInfo",
			_sRipSizeString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
			threeTwelveLineWidth,
			_labelBox_Tip.X + _labelBox_Tip.Width - inBetweenPadding,
			_labelBox_Tip.Y)

			If tw.ThermowellType <> Assemblies.Thermowells.Thermowell.ThermowellTypes.CoalPulverizing Then
				'Draw Step Length Boxes
				Dim labelBox_StepLength As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
					tempImageDraw, scaleFactor, "ThermowellInset_StepLengthLabel", "Step Length (Ls)",
					textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, 0)
				labelBox_StepLength.X = _infoBox_Rip.X + _infoBox_Rip.Width - inBetweenPadding
				labelBox_StepLength.Y = _infoBox_Rip.Y

				' A step length is shown only for the step shank style; any other style shows
				' "N/A".
				Dim _sStepLength As String = If(tw.ShankStyle = Assemblies.Thermowells.Thermowell.ShankStyles._Step,
												EngineeringUtil.GetDimensionString_Precise(displaySettings.DimensionUnits, tw.StepLength),
												"N/A")

				Dim infoBox_StepLength As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
					tempImageDraw, scaleFactor, "ThermowellInset_StepLengthInfo",
					_sStepLength, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter, fullLineHeight,
					threeTwelveLineWidth,
					labelBox_StepLength.X + labelBox_StepLength.Width - inBetweenPadding,
					labelBox_StepLength.Y)
			End If

			' A flanged well shows flange data even when IsSanitary is also true, because the
			' sanitary branch is reached only through ElseIf.
			If tw.ThermowellType = Assemblies.Thermowells.Thermowell.ThermowellTypes.Flanged Then
				' The gray label and its value are 2 * fullLineHeight - inBetweenPadding tall, so
				' they span the Root and Tip OD rows on the right side, with the same overlap used
				' between stacked rows.
				Dim _labelBox_Flange As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
				tempImageDraw, scaleFactor, "ThermowellInset_FlangeLabel", "Flange",
				textFontSize_Seven, inBetweenPadding, 2 * fullLineHeight - inBetweenPadding, halfWidth, 0)
				_labelBox_Flange.Fill.BackgroundColor = Drawing.Color.LightGray
				_labelBox_Flange.X = nextlabelBox_TopX
				_labelBox_Flange.Y = nextLabelBox_TopY

				' The flange description is formatted with displaySettings, so the same flange can
				' read differently under other display units.
				Dim _sFlangeString As String = tw.Flange.Description(displaySettings)

				Dim _infoBox_Flange As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
				tempImageDraw, scaleFactor, "ThermowellInset_FlangeInfo",
				_sFlangeString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter,
				2 * fullLineHeight - inBetweenPadding,
				insetWidth - (_labelBox_Flange.X + _labelBox_Flange.Width - inBetweenPadding),
				_labelBox_Flange.X + _labelBox_Flange.Width - inBetweenPadding,
				_labelBox_Flange.Y)
			ElseIf tw.IsSanitary Then
				' Same two-row layout as the flange block, placed at the same nextlabelBox
				' position, with the sanitary text in the value box.
				Dim _labelBox_Sanitary As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
					tempImageDraw, scaleFactor, "ThermowellInset_SanitaryLabel", "Sanitary Info",
					textFontSize_Seven, inBetweenPadding, 2 * fullLineHeight - inBetweenPadding, halfWidth, 0)
				_labelBox_Sanitary.Fill.BackgroundColor = Drawing.Color.LightGray
				_labelBox_Sanitary.X = nextlabelBox_TopX
				_labelBox_Sanitary.Y = nextLabelBox_TopY

				Dim _sSanitaryString As String = tw.Sanitary(displaySettings)

				Dim _infoBox_Sanitary As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
				tempImageDraw, scaleFactor, "ThermowellInset_SanitaryInfo",
				_sSanitaryString, textFontSize_Seven, inBetweenPadding, Drawing.ContentAlignment.MiddleCenter,
				2 * fullLineHeight - inBetweenPadding,
				insetWidth - (_labelBox_Sanitary.X + _labelBox_Sanitary.Width - inBetweenPadding),
				_labelBox_Sanitary.X + _labelBox_Sanitary.Width - inBetweenPadding,
				_labelBox_Sanitary.Y)
			Else
				If (tw.ThermowellType = Assemblies.Thermowells.Thermowell.ThermowellTypes.SwiftWell) Then
				End If
			End If

			''Draw Tagging Boxes
			If tw.TaggingProperties.HasTagType Or tw.TaggingProperties.HasSelectedTaggingOptions Then
				Dim labelBox_Tagging As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
				tempImageDraw, scaleFactor, "ThermowellInset_TaggingLabel", "Tagging",
				textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, currentY)

				Dim sTaggingString As String = tw.TaggingProperties.Description(displaySettings)

				' This overload takes no alignment, and its arguments run width then X: startX is
				' the width and remainingWidth is the X, so the value box fills the row from 91 to
				' 600 in the example.
				Dim infoBox_Tagging As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
				tempImageDraw, scaleFactor, "ThermowellInset_TaggingInfo",
				sTaggingString, textFontSize_Seven, inBetweenPadding, fullLineHeight,
				startX,
				remainingWidth,
				labelBox_Tagging.Y)
			End If

			''Draw SC # Boxes
			Dim _labelBox_PartNumber As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
			tempImageDraw, scaleFactor, "ThermowellInset_PartNumberLabel", "LANDAVEL Part #",
			textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, currentY)

			' The part number row is drawn for every thermowell, even when the number is empty.
			Dim _sValue As String = tw.LANDAVELPartNumber

			Dim _infoBox_PartNumber As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
			tempImageDraw, scaleFactor, "ThermowellInset_PartNumberInfo",
			_sValue, textFontSize_Seven, inBetweenPadding, fullLineHeight,
				startX,
				remainingWidth,
			   _labelBox_PartNumber.Y)

			' The note row appears if either a customer part number or notes exist, and only the
			' present parts are added to the list.
			If String.IsNullOrEmpty(tw.CustomerInfo.CustomerPartNumber) = False Or
					String.IsNullOrEmpty(tw.Notes) = False Then

				Dim _labelBox_Notes As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_LabelBox(
				tempImageDraw, scaleFactor, "ThermowellInset_NotesLabel", "Note",
				textFontSize_Seven, inBetweenPadding, fullLineHeight, halfWidth, currentY)

				' Entries are joined with "; ", so with both present the text reads "Cust. P/N:
				' <number>; Cust. Notes: <notes>".
				Dim _listNotes As List(Of String) = New List(Of String)
				If String.IsNullOrEmpty(tw.CustomerInfo.CustomerPartNumber) = False Then _listNotes.Add("Cust. P/N: " & tw.CustomerInfo.CustomerPartNumber)
				If String.IsNullOrEmpty(tw.Notes) = False Then _listNotes.Add("Cust. Notes: " & tw.Notes)

				Dim _infoBox_Notes As RectangleShapeElement = GetDrawingElement_AssemblyItem_Inset_InfoBox(
					tempImageDraw, scaleFactor, "ThermowellInset_NotesInfo",
					TextUtil.JoinFromListOfString(_listNotes, "; "), textFontSize_Seven, inBetweenPadding,
				fullLineHeight,
					startX,
					remainingWidth,
					_labelBox_Notes.Y)
			End If

			'This plus padding at the bottom of the final line. This is very important to keep 
			currentY = currentY + inBetweenPadding

			''Draw Thermowell Header Box
			Dim _drawingElement_FrameBox As RectangleShapeElement

			''Draw Thermowell Header Box
			_drawingElement_FrameBox = DrawingHelper.CreateStandardBoxElement(tempImageDraw,
																			   scaleFactor,
																			   "ThermowellInset_FrameBox",
																			   String.Empty,
																			   textFontSize_Three,
																			   currentY,
																			   insetWidth)
			' A transparent fill adds no color over the inset's area; only the frame's box shape
			' is added.
			_drawingElement_FrameBox.Fill.ForegroundColor = Drawing.Color.Transparent
			_drawingElement_FrameBox.Fill.BackgroundColor = Drawing.Color.Transparent

			' The canvas is cropped to currentY in height and to the full inset width, so any box
			' placed lower or further right than this is cut off.
			tempImageDraw.Canvas.Height = currentY
			tempImageDraw.Canvas.Width = lineWidth

			' The stream is not closed, because an image created by Image.FromStream keeps reading
			' from its stream; disposing ms here would break the image the caller receives.
			Dim ms As MemoryStream = New MemoryStream()

			tempImageDraw.Save(ms)

			Return Drawing.Image.FromStream(ms)
		End Function

#End Region

	End Class
End Namespace
