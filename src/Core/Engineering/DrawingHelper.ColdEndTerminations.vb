Imports System.Drawing
Imports System.Web

Imports Neodynamic.WebControls.ImageDraw
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors
Imports LANDAVEL.Apps.Common.Core.Engineering.Tubing

Imports LANDAVEL.Apps.Common.Core.Web


Namespace Core.Engineering
Partial Public NotInheritable Class DrawingHelper

#Region "Constants"
#End Region

    ''' <summary>
    ''' Builds the cable-end drawing for a plug, a jack or both. The elements list is replaced, not
    ''' appended to. centerlineY is always 0 on return. xMin ends at minus the sum of all overlaps
    ''' applied below.
    ''' </summary>
    Private Shared Function GetImage_Sensor_StandardSensor_ColdEndTermination_Connector_PlugJack(ByVal scaleFactor As Double, ByVal includeMarkup As Boolean, ByVal s As StandardSensor, ByVal displaySettings As DisplaySettings, ByRef centerlineY As Integer, ByRef elements As List(Of DrawingImageElement)) As Image
        Dim d As ImageDraw = GetImageDraw()

        elements = New List(Of DrawingImageElement)

        Dim xMax As Integer = 0
        Dim xMin As Integer = 0
        centerlineY = 0

        'Now the connector elements
        Dim elementTypeString As String = String.Empty
        Dim connectorTemplatePath As String = "~/common/images/templates_new/connectors/"

        Dim connectorTypeItem As CatalogOptionItem = ColdEndTermination.GetPlugCatalogOption(s.ColdEndTermination.PlugJackType)
        Dim jackTypeItem As CatalogOptionItem = ColdEndTermination.GetJackCatalogOption(s.ColdEndTermination.PlugJackType)

        Dim connectorElement As DrawingImageElement = Nothing
        Dim jackElement As DrawingImageElement = Nothing

        ' Jack-Plug Overlap
        Dim jackPlugOverlap As Integer = GetJackPlugOverlap(scaleFactor, s)

        ' Plug-Jack Overlap
        ' The new plug-jack pigtail element extends over the plug/jack
        Dim pigtailTemplateElement As DrawingImageElement = Nothing
        Dim plugJackPigtailOverlap As Integer = 0

        Dim stemDiameterString As String = GetStemDiameterString(s)

        ' Draw the pig tail flush to the cable armor/tubing
#Region "Plug-Jack Pigtail Template"
        ' Next is the new pigtail template drawn under the plug and jack.
        ' Quick connectors and the PT_6H will not be affected to avoid
        ' being forced to make new catalogs for each template. The barrel
        ' of the connector will hide it.
        If Not ((s.ColdEndTermination.PlugJackTypeIsQuickConnector) Or (s.ColdEndTermination.PlugJackTypeIsMiniature And s.ConnectorPlugProngCount = 3)) Then
            Dim plugJackPigtailTemplate As String
            If s.HasLeadWire Then
                If s.ColdEndTermination.PlugJackTypeIsMiniature Then
                    plugJackPigtailTemplate = String.Concat(connectorTemplatePath, "6HM")
                Else
                    If s.HasCableClampBushing Then
                        plugJackPigtailTemplate = String.Concat(connectorTemplatePath, "6HB")
                    Else
                        plugJackPigtailTemplate = String.Concat(connectorTemplatePath, "6H")
                    End If
                End If
            Else
                ' Example: miniature, no lead wire, dual element gives "6VM_" & stem & "_D" before
                ' ".png".
                plugJackPigtailTemplate = String.Concat(connectorTemplatePath, "6V", If(s.ColdEndTermination.PlugJackTypeIsMiniature, "M", String.Empty), "_", stemDiameterString, If(s.ElementType = ISensor.ElementTypes.Dual, "_D", "_S"))
            End If
            plugJackPigtailTemplate = String.Concat(plugJackPigtailTemplate, ".png")

            pigtailTemplateElement = CreateImageElement("PlugJackConnector", GetImage(plugJackPigtailTemplate, scaleFactor))

            ' Ensure it's underneath any plug/jack
            pigtailTemplateElement.Depth = 100

            ' Calculate the proper display overlap and adjust the display
            plugJackPigtailOverlap = If(s.HasLeadWire, GetCableClampOverlap(scaleFactor, s), GetTubeAdapterOverlap(scaleFactor, s))

            elements.Add(pigtailTemplateElement)
        End If
#End Region


        If s.ColdEndTermination.ConnectorHasPlug Then
            'Here we need to check to see if the "T" logic is needed
            'for the motored cable and cableclamp typeItems
            ' Do we have a plug? If yes, render it.
            elementTypeString = connectorTypeItem.CatalogSymbol
            Dim tempConnectorTemplate As String = String.Empty
            If s.ColdEndTermination.PlugJackType = ColdEndTermination.PlugJackTypes.Microphone Then
                If s.HasLeadWire Then
                    'If T Or W then WM  lead wire.
                    'If T then we don;t have cableclamp
                    tempConnectorTemplate = String.Concat(connectorTemplatePath, "WM")
                Else
                    tempConnectorTemplate = String.Concat(connectorTemplatePath, "WM_T")
                End If

            ElseIf s.ColdEndTermination.PlugJackType = ColdEndTermination.PlugJackTypes.Molded_Hermetic Then
                ' Plug-and-jack hermetic uses V_JF whatever the lead wire or armor.
                If s.ColdEndTermination.ConnectorType = ColdEndTermination.ConnectorTypes.PlugAndJack Then
                    'Force the shorter foot
                    tempConnectorTemplate = String.Concat(connectorTemplatePath, "V_JF")
                Else
                    ' And does not short-circuit, so s.Armor is read even without lead wire and
                    ' must not be Nothing.
                    If s.HasLeadWire And Not s.Armor.IsFlex Then
                        tempConnectorTemplate = String.Concat(connectorTemplatePath, "V")
                    Else
                        tempConnectorTemplate = String.Concat(connectorTemplatePath, "V_T_", stemDiameterString)
                    End If
                End If
            ElseIf s.ColdEndTermination.PlugJackType = ColdEndTermination.PlugJackTypes.M12Connector Then
                If s.HasLeadWire Then
                    'Just add the T
                    'YC20 has  leadwire
                    'If T Or W then Y  lead wire.
                    'If T then we don;t have cableclamp
                    tempConnectorTemplate = String.Concat(connectorTemplatePath, "Y")
                Else
                    tempConnectorTemplate = String.Concat(connectorTemplatePath, "Y_T_", stemDiameterString)
                End If
            Else
                ' Default plug file is the catalog symbol plus "_" and the prong count, e.g.
                ' symbol & "_3.png". Quick connectors take no count.
                tempConnectorTemplate = String.Concat(connectorTemplatePath,
                                                          elementTypeString,
                                                          If(Not s.ColdEndTermination.PlugJackTypeIsQuickConnector, String.Concat("_", CStr(s.ConnectorPlugProngCount)), String.Empty))
            End If
            tempConnectorTemplate = String.Concat(tempConnectorTemplate, ".png")
            connectorElement = CreateImageElement("Plug", GetImage(tempConnectorTemplate, scaleFactor))

            ' Ensure it's in front of the Plug Jack Pigtail
            connectorElement.Depth = 200

            ' Move the connector where appropriate
            If Not IsNothing(pigtailTemplateElement) Then
                With pigtailTemplateElement
                    ' Places the pigtail to the right of the plug, overlapping it. Example: plug
                    ' width 400, overlap 113 moves the pigtail to X + 287.
                    .X += (connectorElement.Width - plugJackPigtailOverlap)
                End With

                ' Update this size
                xMin = xMin - plugJackPigtailOverlap

                ' Level it
                ' Origin is bottom left corner
                ' Pigtail is flush
                ' Connector is on top of it
                If (s.ColdEndTermination.PlugJackType = ColdEndTermination.PlugJackTypes.Microphone) Or (s.HasLeadWire And Not s.ColdEndTermination.PlugJackTypeIsMiniature) Then
                    ' We want it underneath.
                    ' This is for the flexible pigtails and leadwire
                    ' Since they overlap the armor
                    connectorElement.Depth = pigtailTemplateElement.Depth - 5
                Else
                    ' Preserve the "flushness" of it.
                    connectorElement.Depth = pigtailTemplateElement.Depth + 5
                End If
            End If

            elements.Add(connectorElement)
        End If

        If s.ColdEndTermination.ConnectorHasJack Then
            ' Do we have a jack? If yes, render it.
            elementTypeString = jackTypeItem.CatalogSymbol
            Dim tempConnectorTemplate As String = String.Empty
            If s.ColdEndTermination.PlugJackType = ColdEndTermination.PlugJackTypes.Microphone Then
                ' With lead wire the jack-only case uses WF_JO. Without it, jack-only adds _T_JO
                ' and the paired case stays WF.
                If s.HasLeadWire Then
                    If s.ColdEndTermination.ConnectorType = ColdEndTermination.ConnectorTypes.Jack Then
                        tempConnectorTemplate = String.Concat(connectorTemplatePath, "WF_JO")
                    Else
                        tempConnectorTemplate = String.Concat(connectorTemplatePath, "WF")
                    End If
                Else
                    tempConnectorTemplate = String.Concat(connectorTemplatePath, "WF", If(s.ColdEndTermination.ConnectorType = ColdEndTermination.ConnectorTypes.Jack, "_T_JO", String.Empty))
                End If
            ElseIf s.ColdEndTermination.PlugJackType = ColdEndTermination.PlugJackTypes.Molded_Hermetic Then
                If s.HasLeadWire And Not s.Armor.IsFlex Then
                    tempConnectorTemplate = String.Concat(connectorTemplatePath, "VF")
                Else
                    tempConnectorTemplate = String.Concat(connectorTemplatePath, "VF_T_", stemDiameterString)
                End If

                ' Every hermetic jack ends in either _JO (jack only) or _JF (paired with a plug).
                If s.ColdEndTermination.ConnectorType = ColdEndTermination.ConnectorTypes.Jack Then
                    tempConnectorTemplate = String.Concat(tempConnectorTemplate, "_JO")
                Else
                    tempConnectorTemplate = String.Concat(tempConnectorTemplate, "_JF")
                End If
            ElseIf s.ColdEndTermination.PlugJackType = ColdEndTermination.PlugJackTypes.M12Connector Then
                ' The M12 jack file does not depend on lead wire or stem diameter.
                If s.ColdEndTermination.ConnectorType = ColdEndTermination.ConnectorTypes.Jack Then
                    tempConnectorTemplate = String.Concat(connectorTemplatePath, "YF_JO")
                Else
                    tempConnectorTemplate = String.Concat(connectorTemplatePath, "YF")
                End If

            Else
                ' The jack suffix comes from the wiring, not the plug prongs: 3 only for a 3-wire
                ' RTD, otherwise 2. "_JO" marks a jack with no plug.
                tempConnectorTemplate = String.Concat(connectorTemplatePath,
                                                          elementTypeString,
                                                          If(Not s.ColdEndTermination.PlugJackTypeIsQuickConnector, String.Concat("_", CStr(If(s.SensorType = ISensor.SensorTypes.RTD And s.WireCount = 3, 3, 2))), String.Empty),
                                                          If(s.ColdEndTermination.ConnectorType = ColdEndTermination.ConnectorTypes.Jack, "_JO", String.Empty))
            End If

            tempConnectorTemplate = String.Concat(tempConnectorTemplate, ".png")

            ' If it's just a jack, add it
            ' Else, if it's a full connector, raise the jack
            Dim bmpJack As Image = GetImage(tempConnectorTemplate, scaleFactor)

            jackElement = CreateImageElement("Jack", bmpJack)

            ' Ensure it's in front of the Plug element
            ' since it overlaps it
            jackElement.Depth = DRAWING_DPI

            If s.ColdEndTermination.ConnectorType = ColdEndTermination.ConnectorTypes.PlugAndJack Then
                If s.ColdEndTermination.PlugJackTypeIsQuickConnector And Not (s.ColdEndTermination.PlugJackType = ColdEndTermination.PlugJackTypes.M12Connector) And Not (s.ColdEndTermination.PlugJackType = ColdEndTermination.PlugJackTypes.Molded_Hermetic) Then
                    ' For PlugAndJack with a non-M12, non-hermetic quick connector, the jack drops
                    ' just behind the plug (195 against the plug's 200 when no pigtail exists).
                    jackElement.Depth = connectorElement.Depth - 5
                End If
            Else
                ' For legacy connectors, raise the elements up.
                ' Origin for element is bottom left
                If Not IsNothing(pigtailTemplateElement) Then
                    If (s.ColdEndTermination.PlugJackType = ColdEndTermination.PlugJackTypes.Microphone) Or (s.HasLeadWire And Not s.ColdEndTermination.PlugJackTypeIsMiniature) Then
                        ' We want it underneath.
                        ' This is for the flexible pigtails and leadwire
                        ' Since they overlap the armor
                        jackElement.Depth = pigtailTemplateElement.Depth - 5
                    Else
                        ' Typical
                        jackElement.Depth = pigtailTemplateElement.Depth + 5
                    End If
                End If

            End If

            If s.ColdEndTermination.ConnectorType = ColdEndTermination.ConnectorTypes.Jack Then
                ' In the case of a simple jack, get it flush.
                If Not IsNothing(pigtailTemplateElement) Then
                    ' Jack only: the pigtail starts where the jack ends, pulled back by the clamp
                    ' or tube adapter overlap.
                    With pigtailTemplateElement
                        .X += (bmpJack.Width - plugJackPigtailOverlap)
                    End With

                    ' Update this size
                    xMin = xMin - plugJackPigtailOverlap
                End If
            Else
                ' In the case of a Connector which combines both
                ' Flush the pigtail
                If Not IsNothing(pigtailTemplateElement) Then
                    ' Combined connector: the pigtail has already been shifted by the plug width,
                    ' so this adds the jack width on top. The pigtail ends up past both parts less
                    ' the plug/jack overlap.
                    With pigtailTemplateElement
                        .X += (bmpJack.Width - jackPlugOverlap)
                    End With
                End If

                ' Set the proper order regardless of overlap
                If s.ColdEndTermination.PlugJackTypeOrder = ColdEndTermination.PlugJackOrder.PlugFirst Then
                    connectorElement.X += (bmpJack.Width - jackPlugOverlap)
                Else
                    ' Example: plug width 400 and overlap 173 put the jack at X + 227, so the
                    ' jack's left part sits under or over the plug by exactly the overlap.
                    jackElement.X += (connectorElement.Width - jackPlugOverlap)
                End If
                ' Update this size
                xMin -= jackPlugOverlap
            End If

            elements.Add(jackElement)
        End If

        ' xMax is never raised here. Only xMin carries the overlaps subtracted above.
        Return GetDrawingImage(d, elements, xMax, xMin, centerlineY, "sensor_coldendtermination_plugjack")
    End Function


    Private Shared Function GetTubeAdapterOverlap(ByVal scaleFactor As Double, ByVal s As Sensors.Sensor) As Integer
        Dim result As Double
        result = 0.0

        Select Case s.ColdEndTermination.PlugJackType
            Case ColdEndTermination.PlugJackTypes.Microphone
                ' Does not use a tube adapter
                result = 0.5

            Case Else
                ' Tube adapter stem length is based on the stem diameter
                ' Diameter	_SS
                ' 2.41	    1/8"
                ' 4.7	    3/16"
                ' 2.36	    3/32"

                ' Stem length	_D
                ' 1.017	        1/8"
                ' 2.132	        3/16"
                ' 1.057	        3/32"
                ' _S
                ' 0.4629

                If ColdEndTermination.GetPlugJackTypeIsMiniatureConnector(s.ColdEndTermination.PlugJackType) Then
                    ' Miniature and Dual
                    Select Case s.ElementType
                        Case ISensor.ElementTypes._Single
                            result = 0.4629

                        Case ISensor.ElementTypes.Dual
                            result = 1.057
                    End Select
                Else
                    ' Single gives 0.4629 and Dual gives 1.057 inches. Any other element type
                    ' leaves 0, so the pigtail is not pulled back at all.
                    Select Case s.ElementType
                        Case ISensor.ElementTypes._Single
                            result = 0.4629

                        Case ISensor.ElementTypes.Dual
                            result = 1.057
                    End Select
                End If
        End Select

        ' Inches to pixels, implicitly converted to Integer. Example: scaleFactor 1.0, single
        ' element gives 0.4629 * 300 = 138.87, returned as 139.
        Return scaleFactor * DrawingHelper.DRAWING_DPI * result
    End Function

    Private Shared Function GetCableClampOverlap(ByVal scaleFactor As Double, ByVal s As Sensors.Sensor) As Integer
        ' The vaguely Y shaped assembly that the cable goes into
        ' and the plug goes on top
        Dim result As Double = 0.375

        ' Miniature plugs sink about twice as deep into the clamp: 0.76 against 0.375 inches.
        If s.ColdEndTermination.PlugJackTypeIsMiniature Then
            result = 0.76
        End If

        Return scaleFactor * DrawingHelper.DRAWING_DPI * result
    End Function

    Private Shared Function GetCableClampBushingSize(ByVal scaleFactor As Double, ByVal s As Sensors.Sensor) As Integer
        ' The grommet sticking out.
        Dim result As Double = 0.0

        ' Only connector terminations have a bushing size; everything else is 0 pixels.
        If s.ColdEndTermination.IsConnector Then
            result = 0.441
        End If

        Return scaleFactor * DrawingHelper.DRAWING_DPI * result
    End Function

    Private Shared Function GetJackPlugOverlap(ByVal scaleFactor As Double, ByVal s As StandardSensor) As Integer
        ' Standard Plug
        Dim result As Double = 0.0

        ' Plug/jack types not listed here give an overlap of 0.
        Select Case s.ColdEndTermination.PlugJackType
            Case Sensors.ColdEndTermination.PlugJackTypes.Standard
                ' Three-prong standard plugs overlap slightly less: 0.56 against 0.576 inches.
                result = If(s.ConnectorPlugProngCount = 3, 0.56, 0.576)
            Case Sensors.ColdEndTermination.PlugJackTypes.StandardHT
                result = 0.576
            Case Sensors.ColdEndTermination.PlugJackTypes.Miniature
                result = If(s.ConnectorPlugProngCount = 3, 0.4938, 0.476)
            Case Sensors.ColdEndTermination.PlugJackTypes.MiniatureHT
                result = If(s.ConnectorPlugProngCount = 3, 0.4938, 0.476)
            Case Sensors.ColdEndTermination.PlugJackTypes.Microphone
                result = 0.5
            Case Sensors.ColdEndTermination.PlugJackTypes.HeavyDuty
                result = 0.548

            Case Sensors.ColdEndTermination.PlugJackTypes.JabIn
                result = 0.5625

            Case Sensors.ColdEndTermination.PlugJackTypes.UltraHT_Glazed
                result = 0.5775
            Case Sensors.ColdEndTermination.PlugJackTypes.UltraHT_Unglazed
                result = 0.5775
            Case Sensors.ColdEndTermination.PlugJackTypes.LowNoise
                result = 0.5505

            Case Sensors.ColdEndTermination.PlugJackTypes.DIN_IEC
                result = 0.434
            Case Sensors.ColdEndTermination.PlugJackTypes.Molded_Hermetic
                result = 0.3175
            Case Sensors.ColdEndTermination.PlugJackTypes.M12Connector
                ' M12 with lead wire overlaps 0.3125 inches, otherwise 0.25.
                result = If(s.HasLeadWire, 0.3125, 0.25)
        End Select

        Return scaleFactor * DrawingHelper.DRAWING_DPI * result
    End Function

#Region "Fixed Components"
    Private Shared Function GetImage_Sensor_StandardSensor_ColdEndTermination_TerminalBlock(ByVal scaleFactor As Double, ByVal includeMarkup As Boolean, ByVal s As StandardSensor, ByRef centerlineY As Integer, ByRef elements As List(Of DrawingImageElement)) As Image
        Dim d As ImageDraw = GetImageDraw()

        elements = New List(Of DrawingImageElement)

        Dim xMax As Integer = 0
        Dim xMin As Integer = 0
        centerlineY = 0

        ' The default cable clamp is 3/4"
        Dim offsetOuterDiameter As Integer = CInt(scaleFactor * 75.0)
        Dim strainReliefMaxDiameter As Integer = CInt(scaleFactor * DrawingHelper.DRAWING_HEAD_HPADDING)

        ' Get the raw part
        Dim categoryItem As CatalogOptionItem = ColdEndTermination.GetTerminalBlockCatalogOption(s.ColdEndTermination.TerminalBlock)
        Dim terminalCatalogNumber As String = categoryItem.CatalogSymbol
        ' Both the standard 3/4 pigtail armor parts and the terminal block template files
        ' use the same naming convention.
        Dim terminalBlockTemplateFilePath As String = "~/common/images/templates_new/terminal_blocks/"
        ' File name is the catalog symbol as is, with no suffixes.
        Dim terminalBlockTemplateFile As String = String.Concat(terminalBlockTemplateFilePath, terminalCatalogNumber, ".png")

#Region "Lead wires, Pigtails, and Terminal Block Elements"
        Dim tbbElement As DrawingImageElement = CreateImageElement("TerminalBlockElement", GetImage(terminalBlockTemplateFile, scaleFactor))
        ' The only element, so its depth just needs to match the other single-part drawings.
        tbbElement.Depth = 100

        elements.Add(tbbElement)
#End Region
        ' xMin and xMax stay 0 because nothing is offset.
        Return GetDrawingImage(d, elements, xMax, xMin, centerlineY, "sensor_coldendtermination_terminalblock")
    End Function

    Private Shared Function GetImage_Sensor_StandardSensor_ColdEndTermination_Transmitter(ByVal scaleFactor As Double, ByVal includeMarkup As Boolean, ByVal s As StandardSensor, ByRef centerlineY As Integer, ByRef elements As List(Of DrawingImageElement)) As Image
        Dim d As ImageDraw = GetImageDraw()

        elements = New List(Of DrawingImageElement)

        Dim xMax As Integer = 0
        Dim xMin As Integer = 0
        centerlineY = 0

        ' The default cable clamp is 3/4"
        Dim offsetOuterDiameter As Integer = CInt(scaleFactor * 75.0)
        Dim strainReliefMaxDiameter As Integer = CInt(scaleFactor * DrawingHelper.DRAWING_HEAD_HPADDING)

        ' Get the raw part
        Dim categoryItem As CatalogOptionItem = s.ColdEndTermination.Transmitter.GetCatalogOptionItem()
        Dim terminalCatalogNumber As String = categoryItem.CatalogSymbol
        ' Both the standard 3/4 pigtail armor parts and the terminal block template files
        ' use the same naming convention.
        Dim terminalBlockTemplateFilePath As String = "~/common/images/templates_new/terminal_blocks/"
        ' Transmitters share the terminal-block folder and are told apart only by the "O_" prefix
        ' on the catalog symbol.
        Dim terminalBlockTemplateFile As String = String.Concat(terminalBlockTemplateFilePath, "O_", terminalCatalogNumber, ".png")

#Region "Lead wires, Pigtails, and Terminal Block Elements"
        Dim tbbElement As DrawingImageElement = CreateImageElement("TransmitterElement", GetImage(terminalBlockTemplateFile, scaleFactor))
        tbbElement.Depth = 100

        elements.Add(tbbElement)
#End Region
        Return GetDrawingImage(d, elements, xMax, xMin, centerlineY, "sensor_coldendtermination_tranmsitter")
    End Function

#End Region


End Class
End Namespace
