' Builds the lead-wire, armor and transition pictures of a standard sensor drawing and supplies
' the pixel offsets (overlaps, spreads, tag shifts) used to line parts up. Each picture builder
' composes a PNG template file name from catalog symbols and sensor options, loads it scaled by
' scaleFactor into DrawingImageElement parts, and places the parts by adjusting their X, Y and
' Depth before rendering them on an ImageDraw canvas. Measurement helpers keep their constants in
' inches and convert to pixels by multiplying by scaleFactor and DRAWING_DPI. Their Double results
' are narrowed to Integer on return, which rounds to the nearest integer.
#Region " Imports "

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Collections.Generic
Imports System.IO
Imports Neodynamic.WebControls.ImageDraw
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Web
Imports System.Web.Caching
Imports Shenker.Library.BrowserPageBase
Imports System.Collections.Generic.List(Of LANDAVEL.Apps.Common.Core.Engineering.DrawingImageElement)
Imports LANDAVEL.Apps.Common.Core.Engineering.Library
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.EnglishMetric
Imports System.Web.UI

#End Region

Namespace Core.Engineering

	Partial Public NotInheritable Class DrawingHelper

#Region " Private Enums "

		Public Enum ArrowOrientation
			Left
			Right
			Up
			Down
		End Enum

		Private Enum Orientations
			Horizontal
			Vertical
		End Enum

#End Region

#Region " Private Methods "

		''' <summary>
		''' Draws the lead wire, plus one lug per wire when the cold end termination has lugs, and
		''' returns it as an Image. centerlineY is reset to 0 and never changed here. The wire
		''' template name is the bare-ends catalog symbol, "_", the sensor type code, "_" and the
		''' wire count, then an optional "L" and an optional "_FISH" or "_BARE" suffix. For example,
		''' a 3-wire sensor with a long lead wire and no suffix gives
		''' "&lt;symbol&gt;_&lt;code&gt;_3L.png".
		''' </summary>
		Private Shared Function GetImage_Sensor_StandardSensor_LeadWire(ByVal scaleFactor As Double, _
																												ByVal includeMarkup As Boolean, _
																												ByVal s As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.StandardSensor, _
																												ByVal displaySettings As DisplaySettings, _
																												ByRef centerlineY As Integer) As Image

			Dim img As ImageDraw = GetImageDraw()
			Dim elements As New List(Of DrawingImageElement)
			Dim drawHeight As Integer = 0
			Dim drawWidth As Integer = 0
			centerlineY = 0

			Dim wireElement As DrawingImageElement = Nothing

			Dim rootPath As String = "~/common/images/templates_new/lead_wire/"
			Dim wirePath As String = rootPath

			Dim wireCount As Integer
			' A wire count of zero or less falls back to two wires, so both the file name and the
			' lug loop get a count of at least 2.
			wireCount = If(s.WireCount > 0, s.WireCount, 2)

			Dim bareEndsCode As String = String.Empty

			bareEndsCode = ColdEndTermination.GetBareEndsCatalogOption.CatalogSymbol

			Dim sensorTypeCode As String = Sensor.GetSensorTypeCode(s.SensorType)

			' Beaded thermocouples and bimetal sensors share the thermocouple templates, so both
			' the wire and lug file names use "TC" for them.
			If s.SensorType = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ISensor.SensorTypes.BeadedThermocouple Or s.SensorType = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ISensor.SensorTypes.Bimetal Then
				sensorTypeCode = "TC"
			End If

			wirePath &= bareEndsCode & "_" & sensorTypeCode & "_" & wireCount

			If s.UseLongLeadWire Then
				wirePath &= "L"
			End If

			' The fish-spine suffix applies only to beaded thermocouples with mullite fish-spine
			' bead insulation. The bare suffix applies only to sensors that are not beaded
			' thermocouples and whose bare wire is not armored.
			If s.SensorType = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ISensor.SensorTypes.BeadedThermocouple Then
				Select Case s.BeadedThermocouple.LeadWireInsulationType
					Case BeadedThermocoupleProperties.LeadWireInsulationTypes.MulliteFishSpineBeads
						wirePath &= "_FISH"
				End Select
			ElseIf s.LeadWire.IsBareWire And Not s.HasArmor Then
				wirePath &= "_BARE"
			End If

			wirePath &= ".png"

			wireElement = CreateImageElement("LeadWire", GetImage(wirePath, scaleFactor))

			wireElement.SetAtttribute("WireCount", wireCount)

			elements.Add(wireElement)

			drawHeight = wireElement.Height
			drawWidth = wireElement.Width

			' Lugs are drawn to the left of the wire's bare ends, so the wire and the canvas are
			' shifted to make room for them.
			If Not wireElement Is Nothing And s.ColdEndTermination.HasLug Then

				Dim lugThickness As Integer = GetLeadWire_BareEndThickness(scaleFactor)
				Dim bareEndLength As Integer = GetLeadWire_BareEndLength(scaleFactor)
				Dim bareEndOffset As Integer = GetLeadWire_BareEndOffset(scaleFactor, s)

				Dim lugPath As String = rootPath & ColdEndTermination.GetLugCatalogOption(s.ColdEndTermination.LugType).CatalogSymbol & "_" & sensorTypeCode & ".png"

				Dim lugElement As DrawingImageElement = CreateImageElement("LugElement", GetImage(lugPath, scaleFactor))

				' The wire moves right by the lug width less the bare end length, so each lug
				' covers the last part of the bare ends. For example, with a 60 px lug and a 25 px
				' bare end the wire moves 35 px and the canvas grows 35 px.
				wireElement.X += lugElement.Width - bareEndLength

				drawWidth += lugElement.Width - bareEndLength

				' This centers the wire's bare ends on the lug. With a 50 px lug height, a 4 px
				' thickness and a 1 px offset, the result is 46 / 2 - 1 = 22. The wire drops 22 px
				' and the canvas grows 44 px, leaving equal margins above and below.
				Dim offsetHeight As Integer = Math.Round(lugElement.Height - lugThickness) / 2 - bareEndOffset

				wireElement.Y += offsetHeight
				drawHeight += 2 * offsetHeight

				' Unlike the inch-based helpers, this spread is not multiplied by DRAWING_DPI, so
				' DRAWING_LEADWIRE_SPREAD is taken here as pixels at scale 1.
				Dim ySpread As Integer = scaleFactor * DRAWING_LEADWIRE_SPREAD

				For wireIndex As Integer = 1 To wireCount

					' Each wire gets its own clone. The template lug itself is never added to the
					' drawing.
					Dim newLug As DrawingImageElement = lugElement.Clone()

					newLug.Name = newLug.Name & "_" & wireIndex

					' Even counts skip the middle slot, so 4 wires land at 0, 1, 3 and 4 spreads.
					' Odd counts fill slots in order, so 3 wires land at 0, 1 and 2. This matches
					' the span that GetLeadWireSpread reports.
					If wireCount Mod 2 = 0 Then
						If wireIndex <= wireCount / 2 Then
							newLug.Y = (wireIndex - 1) * ySpread
						Else
							newLug.Y = wireIndex * ySpread
						End If
					Else
						newLug.Y = (wireIndex - 1) * ySpread
					End If

					elements.Add(newLug)

				Next

			End If

			For Each elem As DrawingImageElement In elements
				img.Elements.Add(elem)
			Next

			img.Canvas.Height = drawHeight
			img.Canvas.Width = drawWidth

			Dim outstream As New MemoryStream()

			' In debug mode a copy of the render is also written under the folder named by the
			' DataTempStoragePath app setting.
			If Mode_Debug Then
				img.Save(System.Web.Hosting.HostingEnvironment.MapPath("~" & System.Configuration.ConfigurationManager.AppSettings("DataTempStoragePath") & "sensor_coldendtermination_leadwire.png"))
			End If

			img.Save(outstream)

			Return System.Drawing.Image.FromStream(outstream)

		End Function

		''' <summary>
		''' Draws the armor assembly (armor or coil cord, an optional adapter or bell spring, and an
		''' optional flex extension). The part list is handed back through the ByRef elements
		''' argument, replaced by a new list on every call.
		''' </summary>
		Private Shared Function GetImage_Sensor_StandardSensor_Armor(ByVal scaleFactor As Double, _
																										 ByVal includeMarkup As Boolean, _
																										 ByVal s As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.StandardSensor, _
																										 ByVal displaySettings As DisplaySettings, _
																										 ByRef centerlineY As Integer, _
																										 ByRef elements As List(Of DrawingImageElement)) As Image

			Dim img As ImageDraw = GetImageDraw()
			elements = New List(Of DrawingImageElement)
			Dim drawHeight As Integer = 0
			Dim drawWidth As Integer = 0
			centerlineY = 0

			Dim armorElement As DrawingImageElement = Nothing
			Dim flexExtElement As DrawingImageElement = Nothing
			Dim bellSpringElement As DrawingImageElement = Nothing
			Dim adapterElement As DrawingImageElement = Nothing

			Dim rootPath As String = "~/common/images/templates_new/armor/"
			Dim armorPath As String = rootPath

			' Remote-mount sensors always use a count suffix of 1. All other sensors use their
			' lead wire count.
			Dim flexExtValue As String = "_" & If(s.ConfigurationType <> LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.StandardSensor.ConfigurationTypes.RemoteMount, s.LeadWireCount, 1)

			' A PVC coil cord is drawn from the lead wire catalog symbol instead of the armor
			' symbol, and always gets the count suffix. Armor gets the suffix and an "L" only when
			' it is not flex.
			If s.LeadWire.IsPVCCoilCord Then
				armorPath &= LeadWireProperties.GetTypeCatalogOption(s.LeadWire.LeadWireType, s.SensorType).CatalogSymbol & flexExtValue
			Else
				armorPath &= ArmorProperties.GetTypeCatalogOption(s.Armor.ArmorType, New DisplaySettings()).CatalogSymbol & If(s.Armor.IsFlex = False, flexExtValue, String.Empty)
			End If

			If Not s.Armor.IsFlex And Not s.LeadWire.IsPVCCoilCord Then
				armorPath &= "L"
			End If

			armorPath &= ".png"

			armorElement = CreateImageElement("Armor", GetImage(armorPath, scaleFactor))
			elements.Add(armorElement)

			' The adapter takes priority when both options are set, so an adapter and a bell
			' spring are never drawn together.
			If s.ArmorHasAdapter Then
				adapterElement = CreateImageElement("ArmorAdapter", GetImage(rootPath & "/6AA.png", scaleFactor))
				adapterElement.X += armorElement.Width
				elements.Add(adapterElement)

			ElseIf s.ArmorHasBellSpring Then
				' OD_2500 transitions use the "M" variant of the bell spring template.
				bellSpringElement = CreateImageElement("BellSpring", GetImage(rootPath & "/6BSP" & If(s.Transition.TransitionType = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.TransitionProperties.TransitionTypes.OD_2500, "M", String.Empty) & ".png", scaleFactor))
				' The bell spring's depth is five more than the armor's, so the two overlapping
				' parts never share a stacking depth.
				bellSpringElement.Depth = armorElement.Depth + 5

				'The bell spring begins overlapping the end of the armor before
				'the actual point where the armor depth value is applied.
				Dim bellSpringOverlap As Double = GetBellSpringOverlap(scaleFactor)

				' Both the bell spring's position and the canvas width shrink by the 1/32-inch
				' overlap.
				bellSpringElement.X += armorElement.Width - bellSpringOverlap
				drawWidth -= bellSpringOverlap

				elements.Add(bellSpringElement)
			End If

			' A flex extension is added only for flex armor on a non-RTD, non-remote-mount sensor
			' that has more than one lead wire or bare ends. The extension sits at the left, and
			' the armor and its attached part are pushed right by its width.
			If s.Armor.IsFlex And Not s.SensorType = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ISensor.SensorTypes.RTD And Not s.ConfigurationType = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.StandardSensor.ConfigurationTypes.RemoteMount And (s.LeadWireCount > 1 Or s.ColdEndTermination.IsBareEnds) Then
				Dim flexExtensionPath As String = rootPath
				flexExtensionPath &= "H_" & s.LeadWireCount

				' The "L" suffix is added whenever the cold end is not bare ends.
				If Not s.ColdEndTermination.IsBareEnds And Not s.ConfigurationType = LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.StandardSensor.ConfigurationTypes.RemoteMount Then
					flexExtensionPath &= "L"
				End If

				flexExtensionPath &= ".png"

				flexExtElement = CreateImageElement("FlexExtension", GetImage(flexExtensionPath, scaleFactor))

				armorElement.X += flexExtElement.Width

				If s.ArmorHasAdapter Then
					adapterElement.X += flexExtElement.Width
				ElseIf s.ArmorHasBellSpring Then
					bellSpringElement.X += flexExtElement.Width
				End If

				elements.Add(flexExtElement)
			End If

			Return GetDrawingImage(img, elements, drawHeight, drawWidth, centerlineY, "sensor_armorassembly")

		End Function

		''' <summary>
		''' The result is non-zero (0.559 inch) only for a connector that is not a quick connector,
		''' with flex armor and exactly one lead wire. In every other case it returns 0.
		''' </summary>
		Private Shared Function GetFlexOverlap(ByVal scaleFactor As Double, ByVal s As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.StandardSensor) As Integer
			Dim flexOverlapInches As Double = 0.000
			If s.ColdEndTermination.IsConnector Then
				If Not s.ColdEndTermination.PlugJackTypeIsQuickConnector Then
					If s.Armor.IsFlex And s.LeadWireCount = 1 Then
						flexOverlapInches = 0.559
					End If
				End If
			End If
			Return scaleFactor * DRAWING_DPI * flexOverlapInches
		End Function

		''' <summary>
		''' Even lead wire counts double the spread. A 2-wire coil cord gives 1.1566 inch and a
		''' 3-wire non-bare lead gives 1.5 inch. No armor, a single lead, or bare wire gives 0.
		''' </summary>
		Private Shared Function GetArmorSpread(ByVal scaleFactor As Double, ByVal s As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.StandardSensor) As Integer
			Dim armorSpreadInches As Double = 0.00
			If s.HasArmor And s.LeadWireCount > 1 Then
				If s.LeadWire.IsPVCCoilCord Then
					armorSpreadInches = 0.5783 * If(s.LeadWireCount Mod 2 = 0, 2, 1)
				ElseIf Not s.LeadWire.IsBareWire Then
					armorSpreadInches = 1.5 * If(s.LeadWireCount Mod 2 = 0, 2, 1)
				End If
			End If
			Return scaleFactor * DRAWING_DPI * armorSpreadInches
		End Function

		''' <summary>
		''' Even counts span count × spread and odd counts span (count - 1) × spread, which is the
		''' distance from the first lug slot to the last. For example, 4 wires span 4 spreads and 3
		''' wires span 2. No DPI factor is applied.
		''' </summary>
		Private Shared Function GetLeadWireSpread(ByVal scaleFactor As Double, ByVal wireCount As Integer) As Integer
			Dim wireSpreadInches As Double = 0.00
			If wireCount Mod 2 = 0 Then
				wireSpreadInches = DRAWING_LEADWIRE_SPREAD * wireCount
			Else
				wireSpreadInches = DRAWING_LEADWIRE_SPREAD * (wireCount - 1)
			End If
			Return scaleFactor * wireSpreadInches
		End Function

		Private Shared Function GetLeadWire_BareEndThickness(ByVal scaleFactor As Double) As Integer
			Dim bareEndThickness As Double = 0.04
			Return scaleFactor * DRAWING_DPI * bareEndThickness
		End Function

		Private Shared Function GetLeadWire_BareEndLength(ByVal scaleFactor As Double) As Integer
			Dim bareEndLength As Double = 0.25
			Return scaleFactor * DRAWING_DPI * bareEndLength
		End Function

		''' <summary>
		''' Bare wire uses a smaller offset (1/300 inch) than insulated wire (0.01 inch).
		''' </summary>
		Private Shared Function GetLeadWire_BareEndOffset(ByVal scaleFactor As Double, ByVal s As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.StandardSensor) As Integer
			Dim bareEndOffset As Double = 0.01
			If s.LeadWire.IsBareWire Then
				bareEndOffset = 0.0033333333333333335 'Unsure what this value is based on, but whatever.
			End If
			Return scaleFactor * DRAWING_DPI * bareEndOffset
		End Function

		''' <summary>
		''' Draws the transition as one template, named by the transition catalog symbol and the
		''' stem diameter string. centerlineY is reset to 0 before the image is built.
		''' </summary>
		Private Shared Function GetImage_Sensor_StandardSensor_Transition(ByVal scaleFactor As Double, _
																																			ByVal includeMarkup As Boolean, _
																																			ByVal s As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.StandardSensor, _
																																			ByVal displaySettings As DisplaySettings, _
																																			ByRef centerlineY As Integer) As Image

			Dim img As ImageDraw = GetImageDraw()
			Dim elements As New List(Of DrawingImageElement)
			Dim drawHeight As Integer = 0
			Dim drawWidth As Integer = 0
			centerlineY = 0

			Dim transitionElement As DrawingImageElement = Nothing
			Dim fillerElement As DrawingImageElement = Nothing
			Dim bellSpringElement As DrawingImageElement = Nothing

			Dim rootPath As String = "~/common/images/templates_new/transitions/"
			Dim transitionPath As String = rootPath
			Dim bellSpringWidth As Integer = 0

			transitionPath &= TransitionProperties.GetTypeCatalogOption(s.Transition.TransitionType, New DisplaySettings()).CatalogSymbol & "_" & GetStemDiameterString(s) & ".png"

			transitionElement = CreateImageElement("Transition", GetImage(transitionPath, scaleFactor))
			bellSpringWidth = transitionElement.Width

			elements.Add(transitionElement)

			Return GetDrawingImage(img, elements, drawHeight, drawWidth, centerlineY, "sensor_transition")

		End Function


		Private Shared Function GetBellSpringOverlap(ByVal scaleFactor As Double) As Integer
			Dim bellSpringOverlapInches As Double = 1 / 32
			Return scaleFactor * DRAWING_DPI * bellSpringOverlapInches
		End Function

		''' <summary>
		''' In case the front-edge of the tag and its centerline are different, we need to handle drawing it to line up the bottom of the tag.
		''' </summary>
		''' <param name="scaleFactor"></param>
		''' <param name="s"></param>
		''' <param name="tagElementWidth">Since the element isn't as wide as the image (which was drawn backwards), assign a proper width</param>
		Private Shared Function GetTagLoopShift(ByVal scaleFactor As Double, ByVal s As LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.StandardSensor, ByVal tagElementWidth As Integer) As Pair

			' Both fields are worked in inches: pixel terms such as tagElementWidth are divided by
			' scale first, and everything is converted back to pixels at the end. A tag type not
			' listed below leaves the shift at (0, 0).
			Dim tagLoopShift As New Pair(0, 0)

			Dim scale As Double = scaleFactor * DRAWING_DPI

			Select Case s.TaggingProperties.TagType
				Case LANDAVEL.Apps.Common.Core.Engineering.Assemblies.AssemblyItemTaggingProperties.TagTypes.Sensor_SSTag
					tagLoopShift.First = (0 - tagElementWidth) / scale
					tagLoopShift.Second = 0.080

					If s.LeadWire.IsPVCCoilCord Then
						' For a coil cord, the shift is half the tag width plus
						' DRAWING_TEXT_FONTSIZE_3 pixels, to the left.
						tagLoopShift.First = -((tagElementWidth * 0.5#) + DRAWING_TEXT_FONTSIZE_3) / scale
					ElseIf s.HasArmor Then
						' Flex armor moves the tag a further 1/8 inch left and sets the vertical
						' shift by armor type. Rigid armor moves it 1/8 inch right instead.
						If s.Armor.IsFlex Then
							tagLoopShift.First -= 0.125
							Select Case s.Armor.ArmorType
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_125
									tagLoopShift.Second = 0.15
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_1875
									tagLoopShift.Second = 0.18
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_1875_Teflon_BLK
									tagLoopShift.Second = 0.225
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_1875_Teflon_WHT
									tagLoopShift.Second = 0.225
							End Select
						Else
							tagLoopShift.First += 0.125
						End If
					End If

				Case LANDAVEL.Apps.Common.Core.Engineering.Assemblies.AssemblyItemTaggingProperties.TagTypes.Sensor_PaperTag
					tagLoopShift.First = (0 - tagElementWidth) * (2 / 3) / scale
					tagLoopShift.Second = 0.080

					If s.LeadWire.IsPVCCoilCord Then
						' The padding is 30 px when ElementTypeNumber is above 1, and 40 px
						' otherwise.
						tagLoopShift.First = ((tagElementWidth * 0.5#) + If(s.ElementTypeNumber > 1, 30, 40)) / -scale
						tagLoopShift.Second = 0.11
					ElseIf s.HasArmor Then
						' With armor and element type 1, the full tag width replaces the
						' two-thirds width used by default.
						If s.ElementTypeNumber = 1 Then
							tagLoopShift.First = (0 - tagElementWidth) / scale
						End If
						If s.Armor.IsFlex Then
							tagLoopShift.First = (0 - tagElementWidth) / scale
							' The extra 1/8 inch applies only when there is no transition and the
							' transition type is not Cuttable.
							If Not s.HasTransition And Not s.Transition.TransitionType = TransitionProperties.TransitionTypes.Cuttable Then
								tagLoopShift.First += 0.125
							End If
							Select Case s.Armor.ArmorType
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_125
									tagLoopShift.Second = 0.13
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_1875
									tagLoopShift.Second = 0.16
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_1875_Teflon_BLK
									tagLoopShift.Second = 0.18
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_1875_Teflon_WHT
									tagLoopShift.Second = 0.18
							End Select
						Else
							tagLoopShift.Second = 0.11
						End If
					End If

				Case LANDAVEL.Apps.Common.Core.Engineering.Assemblies.AssemblyItemTaggingProperties.TagTypes.Sensor_PlasticTag
					' Plastic tags start two tag widths to the left, with a 0.10-inch vertical
					' shift.
					tagLoopShift.First = (0 - tagElementWidth * 2) / scale
					tagLoopShift.Second = 0.10

					If s.LeadWire.IsPVCCoilCord Then
						tagLoopShift.First = ((tagElementWidth * 0.5#) + If(s.ElementTypeNumber > 1, 30, 60)) / -scale
						tagLoopShift.Second = 0.11
					ElseIf s.HasArmor Then
						If s.Armor.IsFlex Then
							Select Case s.Armor.ArmorType
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_125
									tagLoopShift.Second = 0.125
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_1875
									tagLoopShift.Second = 0.15
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_1875_Teflon_BLK
									tagLoopShift.Second = 0.18
								Case ArmorProperties.ArmorTypes.FlexArmor_SS_1875_Teflon_WHT
									tagLoopShift.Second = 0.18
							End Select
						End If
					End If
			End Select

			' Math.Round defaults to rounding halves to even. For example, a non-armored SS tag's
			' 0.080 inch becomes Round(0.080 × scale) px.
			tagLoopShift.First = Math.Round(scale * tagLoopShift.First)
			tagLoopShift.Second = Math.Round(scale * tagLoopShift.Second)

			Return tagLoopShift

		End Function

		''' <summary>
		''' Looks up the thread overlap by exact match on the nominal thread size in inches. For
		''' example, 0.5 gives 0.3909 inch, multiplied by scaleFactor and DRAWING_DPI. A size not
		''' listed, such as 7.0, gives an overlap of 0.
		''' </summary>
		Private Shared Function GetThreadOverlap(ByVal scaleFactor As Double, ByVal threadSize As Double) As Integer

			Dim threadOverlapInches As Double = 0.00

			Select Case threadSize
				Case 0.0625 '1/16
					threadOverlapInches = 0.187
				Case 0.125 '1/8
					threadOverlapInches = 0.1898
				Case 0.25 '1/4
					threadOverlapInches = 0.2907
				Case 0.375 '3/8
					threadOverlapInches = 0.2967
				Case 0.5 '1/2
					threadOverlapInches = 0.3909
				Case 0.75 '3/4
					threadOverlapInches = 0.4029
				Case 1.0
					threadOverlapInches = 0.5089
				Case 1.25
					threadOverlapInches = 0.5325
				Case 1.5
					threadOverlapInches = 0.5496
				Case 2.0
					threadOverlapInches = 0.5826
				Case 2.5
					threadOverlapInches = 0.8875
				Case 3.0
					threadOverlapInches = 0.95
				Case 3.5
					threadOverlapInches = 1.0
				Case 4.0
					threadOverlapInches = 1.05
				Case 5.0
					threadOverlapInches = 1.1563
				Case 6.0
					threadOverlapInches = 1.2625
				Case 8.0
					threadOverlapInches = 1.4625
				Case 10.0
					threadOverlapInches = 1.675
				Case 12.0
					threadOverlapInches = 1.875
				Case 14.0
					threadOverlapInches = 2.0
				Case 16.0
					threadOverlapInches = 2.2
				Case 18.0
					threadOverlapInches = 2.4
				Case 20.0
					threadOverlapInches = 2.6
				Case 24.0
					threadOverlapInches = 3.0
			End Select

			Return scaleFactor * DRAWING_DPI * threadOverlapInches

		End Function

#End Region

	End Class

End Namespace
