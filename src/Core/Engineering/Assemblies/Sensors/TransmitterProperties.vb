' Models the transmitter fitted to a sensor assembly: its brand, output signal, options and an
' optional factory span. It also supplies shared lookups that turn enum values into display lists,
' labels and minimum span ranges. The Brand value controls which other fields are used in several
' places: the Description text, the JSON graph, the catalog symbol and the hazardous-area HTML.
' ObjectGraph and FillFromObjectGraph use the same keys and apply the same brand branches, so a
' round trip restores the brand-relevant fields. Several type checks test the text of enum member
' names, so renaming a member changes how it is classified and how stored data parses.
Imports LANDAVEL.Apps.Common.Core.Engineering.Assemblies.Sensors.ColdEndTermination
Imports LANDAVEL.Apps.Common.Core.Engineering.Probes.ProbeTypes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies.Sensors
    ''' <summary>
    ''' Holds the transmitter choices for a sensor assembly. Brand decides which fields matter:
    ''' LANDAVEL uses signal type, software and intrinsic safety, other brands use model and part
    ''' number, and Other also uses BrandOther.
    ''' </summary>
    <Serializable()> Public Class TransmitterProperties
        Inherits EngineeringObject

        ''' <summary>
        ''' Indicating changes the short and long labels. It also sends in-house (Brands.LANDAVEL)
        ''' units to the HTML specification path and removes them from the numbered catalog symbols.
        ''' </summary>
        Private _isIndicating As Boolean
        Public Property IsIndicating() As Boolean
            Get
                Return _isIndicating
            End Get
            Set(value As Boolean)
                _isIndicating = value
            End Set
        End Property

        ''' <summary>
        ''' The numeric values are spaced so members can sort into groups. Only member names are
        ''' persisted by ObjectGraph and parsed back, so renaming a member breaks stored graphs,
        ''' while renumbering does not.
        ''' </summary>
        Public Enum Brands
            None = 0

#Region "LANDAVEL Brands"
            LANDAVEL = 1
#End Region

#Region "Commercial Brands"
            ABB = 100
            Emerson_Rosemount = 200
            Endress_Hauser = 300
            Honeywell = 400
            Siemens = 500
            Yokogawa = 600
#End Region

            ''' <summary>
            ''' Other is the only brand that also reads and writes BrandOther as free text.
            ''' </summary>
            Other = 100000
        End Enum

        ''' <summary>
        ''' The gate for most behaviour below. None suppresses the description, the catalog item and
        ''' every brand-specific JSON key.
        ''' </summary>
        Private _brand As Brands
        Public Property Brand() As Brands
            Get
                Return _brand
            End Get
            Set(value As Brands)
                _brand = value
            End Set
        End Property

#Region "Brand-specific Shared Methods"
        ''' <summary>
        ''' Convenience checks so callers need not compare against the enum directly.
        ''' </summary>
        Public ReadOnly Property BrandIsNone() As Boolean
            Get
                Return _brand = Brands.None
            End Get
        End Property

        Public ReadOnly Property BrandIsLANDAVEL() As Boolean
            Get
                Return _brand = Brands.LANDAVEL
            End Get
        End Property

        ''' <summary>
        ''' Builds the brand picker for a given head. Every enum member, including None and Other,
        ''' is listed in value order; the one exception is the Emerson_Rosemount member, which can
        ''' be dropped.
        ''' </summary>
        Public Shared Function GetBrandsList(head As Heads) As List(Of GenericObject)
            Dim list As New List(Of GenericObject)

            ' System.Enum.GetValues returns members sorted by value, so the list order follows the
            ' numbering in Brands.
            For Each brandValue As Brands In System.Enum.GetValues(GetType(Brands))
                'We only support backend gives the option to select Emerson Rosemount transmitters for extended sensor probe housings
                'Thermocouple cast iron strain-relief heads can also contain Emerson Rosemount transmitters
                Dim include As Boolean = True
                ' The Emerson_Rosemount member is kept only when the head's member name contains
                ' the tested suffix, or when the head is ExpProof_CastIron. For every other head
                ' that brand is left out of the list.
                If brandValue = Brands.Emerson_Rosemount And Not (head.ToString().Contains("_Rosemount") Or head = Heads.ExpProof_CastIron) Then
                    include = False
                End If
                'hide option for choices as it's done in the UI
                If include Then
                    ' Id holds the enum name, which is the same text ObjectGraph writes, so a
                    ' selected Id can be parsed back with the enum parser.
                    Dim catalogOption As CatalogOptionItem = GetBrandCatalogOption(brandValue)
                    list.Add(New GenericObject() With {.Id = brandValue.ToString(), .Name = catalogOption.Name, .Description = catalogOption.Description})
                End If
            Next

            Return list
        End Function

        ''' <summary>
        ''' Bundles the long and short names and descriptions so callers can choose a form without
        ''' calling the separate lookups.
        ''' </summary>
        Public Shared Function GetBrandCatalogOption(brand As Brands) As CatalogOptionItem
            Dim coi As New CatalogOptionItem With {.Code = brand.ToString(), .Name = GetBrandName(brand, False), .ShortName = GetBrandName(brand, True), .Description = GetBrandDescription(brand, False), .ShortDescription = GetBrandDescription(brand, True)}
            Return coi
        End Function

        ''' <summary>
        ''' Maps a brand to display text. Short form is for compact labels, long form for full
        ''' descriptions.
        ''' </summary>
        Public Shared Function GetBrandName(brand As Brands, shortForm As Boolean) As String
            Dim brandName As String

            Select Case brand
                Case Brands.None : brandName = If(shortForm, "None", "(No Transmitter)")
                Case Brands.LANDAVEL : brandName = If(shortForm, "LANDAVEL", "LANDAVEL Southeast")
                Case Brands.ABB : brandName = If(shortForm, "ABB", "ABB")
                Case Brands.Emerson_Rosemount : brandName = If(shortForm, "Rosemount", "Emerson Rosemount")
                Case Brands.Endress_Hauser : brandName = If(shortForm, "E+H", "Endress & Hauser")
                Case Brands.Honeywell : brandName = If(shortForm, "Honeywell", "Honeywell")
                Case Brands.Siemens : brandName = If(shortForm, "Siemens", "Siemens")
                Case Brands.Yokogawa : brandName = If(shortForm, "Yokogawa", "Yokogawa")
                ' Short form for Other is empty on purpose. Description then skips the label, so
                ' only BrandOther, the model and the part number identify the unit.
                Case Brands.Other : brandName = If(shortForm, String.Empty, "(Other)")
                ' Reached only by an integer cast to Brands that matches no member; the raw
                ' ToString text is returned.
                Case Else : brandName = brand.ToString()
            End Select

            Return brandName
        End Function

        'If a brand has a specific, additional qualification worth calling out
        Public Shared Function GetBrandDescription(brand As Brands, shortForm As Boolean) As String
            ' The shortForm flag is currently ignored. Every brand except the Emerson_Rosemount
            ' member gets an empty string.
            Dim desc As String = String.Empty

            Select Case brand
                Case Brands.Emerson_Rosemount : desc = "644 or 3144P only"
            End Select

            Return desc
        End Function

        ''' <summary>
        ''' Read and written only when Brand is Other. For any other brand it is ignored and not
        ''' serialized.
        ''' </summary>
        Private _brandOther As String
        Public Property BrandOther() As String
            Get
                Return _brandOther
            End Get
            Set(value As String)
                _brandOther = value
            End Set
        End Property

        ''' <summary>
        ''' Model and PartNumber describe transmitters from brands other than the in-house one.
        ''' ObjectGraph writes them only for those brands, and FillFromObjectGraph trims them on
        ''' read.
        ''' </summary>
        Private _model As String
        Public Property Model() As String
            Get
                Return _model
            End Get
            Set(value As String)
                _model = value
            End Set
        End Property

        Private _partNumber As String
        Public Property PartNumber() As String
            Get
                Return _partNumber
            End Get
            Set(value As String)
                _partNumber = value
            End Set
        End Property

        ''' <summary>
        ''' When true, Description adds the span text and ObjectGraph writes a nested Span object.
        ''' When false, Span and its units are kept in memory but not serialized.
        ''' </summary>
        Private _spanAtFactory As Boolean
        Public Property SpanAtFactory() As Boolean
            Get
                Return _spanAtFactory
            End Get
            Set(value As Boolean)
                _spanAtFactory = value
            End Set
        End Property

        ''' <summary>
        ''' Applies to both span endpoints. Used only when formatting and serializing the span.
        ''' </summary>
        Private _spanTemperatureUnits As EngineeringUtil.TemperatureUnits
        Public Property SpanTemperatureUnits() As EngineeringUtil.TemperatureUnits
            Get
                Return Me._spanTemperatureUnits
            End Get
            Set(value As EngineeringUtil.TemperatureUnits)
                Me._spanTemperatureUnits = value
            End Set
        End Property

        ''' <summary>
        ''' Item1 is the span start and Item2 is the end. Both begin as Nothing, so an unset span
        ''' reads as incomplete rather than zero.
        ''' </summary>
        Private _span As Tuple(Of Double?, Double?) = New Tuple(Of Double?, Double?)(Nothing, Nothing)
        Public Property Span() As Tuple(Of Double?, Double?)
            Get
                Return _span
            End Get
            Set(value As Tuple(Of Double?, Double?))
                _span = value
            End Set
        End Property
        ''' <summary>
        ''' Needs both endpoints. A span with only one value set counts as incomplete.
        ''' </summary>
        Public ReadOnly Property SpanIsComplete() As Boolean
            Get
                Return _span.Item1.HasValue And _span.Item2.HasValue
            End Get
        End Property
        ''' <summary>
        ''' End minus start, so a start of 32 and an end of 212 give 180. An incomplete span gives
        ''' 0, and an end below the start gives a negative number.
        ''' </summary>
        Public ReadOnly Property SpanRange() As Double
            Get
                Return If(SpanIsComplete, _span.Item2.Value - _span.Item1.Value, 0)
            End Get
        End Property

        ''' <summary>
        ''' Minimum span per transmitter catalog symbol for one thermocouple type. The keys are the
        ''' same symbols that GetCatalogSymbol produces. Each call builds a new dictionary, so
        ''' callers may change it freely.
        ''' </summary>
        Public Shared Function GetMinSpanRangesForThermocouple(tcType As TCType.Types) As Dictionary(Of String, Double)
            Dim dict As New Dictionary(Of String, Double)

            ' A type with no case here returns an empty dictionary.
            Select Case tcType
                Case Probes.ProbeTypes.TCType.Types.B
                    dict.Add("8R", 1142)
                    dict.Add("8H", 1142)
                    dict.Add("8N", 1142)
                    dict.Add("8I", 180)
                    dict.Add("8E", 180)
                    dict.Add("8D", 180)

                Case Probes.ProbeTypes.TCType.Types.C
                    dict.Add("8R", 243)
                    dict.Add("8H", 243)
                    dict.Add("8N", 243)
                    dict.Add("8I", 180)
                    dict.Add("8E", 180)
                    dict.Add("8D", 180)

                Case Probes.ProbeTypes.TCType.Types.E
                    dict.Add("8R", 60)
                    dict.Add("8H", 60)
                    dict.Add("8N", 60)
                    dict.Add("8I", 90)
                    dict.Add("8E", 90)
                    dict.Add("8D", 90)

                Case Probes.ProbeTypes.TCType.Types.J
                    dict.Add("8R", 70)
                    dict.Add("8H", 70)
                    dict.Add("8N", 70)
                    dict.Add("8I", 90)
                    dict.Add("8E", 90)
                    dict.Add("8D", 90)

                Case Probes.ProbeTypes.TCType.Types.K
                    dict.Add("8R", 89)
                    dict.Add("8H", 89)
                    dict.Add("8N", 89)
                    dict.Add("8I", 90)
                    dict.Add("8E", 90)
                    dict.Add("8D", 90)

                Case Probes.ProbeTypes.TCType.Types.N
                    dict.Add("8R", 133)
                    dict.Add("8H", 133)
                    dict.Add("8N", 133)
                    dict.Add("8I", 90)
                    dict.Add("8E", 90)
                    dict.Add("8D", 90)

                Case Probes.ProbeTypes.TCType.Types.R
                    dict.Add("8R", 465)
                    dict.Add("8H", 465)
                    dict.Add("8N", 465)
                    dict.Add("8I", 180)
                    dict.Add("8E", 180)
                    dict.Add("8D", 180)

                Case Probes.ProbeTypes.TCType.Types.S
                    dict.Add("8R", 476)
                    dict.Add("8H", 476)
                    dict.Add("8N", 476)
                    dict.Add("8I", 180)
                    dict.Add("8E", 180)
                    dict.Add("8D", 180)

                Case Probes.ProbeTypes.TCType.Types.T
                    dict.Add("8R", 89)
                    dict.Add("8H", 89)
                    dict.Add("8N", 89)
                    dict.Add("8I", 90)
                    dict.Add("8E", 90)
                    dict.Add("8D", 90)

            End Select

            Return dict
        End Function

        ''' <summary>
        ''' Looks up one symbol. For example, type K with "8I" gives 90, and type B with "8R" gives
        ''' 1142.
        ''' </summary>
        Public Shared Function GetMinSpanRangeForThermocouple(tcType As TCType.Types, transmitterCatalogSymbol As String) As Double
            Dim dict As Dictionary(Of String, Double) = GetMinSpanRangesForThermocouple(tcType)

            ' When the symbol is not a key, the result depends on how TextUtil.ParseDictionaryVal
            ' handles a missing key, then on CDbl of that value.
            Return CDbl(TextUtil.ParseDictionaryVal(dict, transmitterCatalogSymbol))
        End Function

        ''' <summary>
        ''' For RTDs the minimum span does not depend on the type. Every symbol maps to 18.
        ''' </summary>
        Public Shared Function GetMinSpanRangesForRTD(rtdType As RTDProperties.RTDTypes) As Dictionary(Of String, Double)
            Dim dict As New Dictionary(Of String, Double)

            ' Only Case Else exists, so every RTDType takes this branch and gets the full six-key
            ' dictionary.
            Select Case rtdType
                Case Else
                    dict.Add("8R", 18)
                    dict.Add("8H", 18)
                    dict.Add("8N", 18)
                    dict.Add("8I", 18)
                    dict.Add("8E", 18)
                    dict.Add("8D", 18)

            End Select

            Return dict
        End Function

        ''' <summary>
        ''' The RTD counterpart of GetMinSpanRangeForThermocouple; it uses the same lookup and CDbl
        ''' conversion.
        ''' </summary>
        Public Shared Function GetMinSpanRangeForRTD(rtdType As RTDProperties.RTDTypes, transmitterCatalogSymbol As String) As Double
            Dim dict As Dictionary(Of String, Double) = GetMinSpanRangesForRTD(rtdType)

            Return CDbl(TextUtil.ParseDictionaryVal(dict, transmitterCatalogSymbol))
        End Function

        ''' <summary>
        ''' Formats a complete span with the unit symbol after each endpoint. For example, 0 and 500
        ''' give "0&lt;unit&gt; to 500&lt;unit&gt;".
        ''' </summary>
        Public Shared Function GetSpanString(tp As TransmitterProperties) As String
            If tp.Span.Item1.HasValue And tp.Span.Item2.HasValue Then
                Dim unit As String = EngineeringUtil.GetTemperatureUnitSymbolString(tp.SpanTemperatureUnits, True)
                ' The numbers are joined through implicit string conversion, so their format
                ' follows the current culture's Double formatting.
                Return tp.Span.Item1.Value & unit & " to " & tp.Span.Item2.Value & unit
            Else
                ' An incomplete span gives an empty string. Description then still adds "Span: "
                ' followed by nothing.
                Return String.Empty
            End If
        End Function

#End Region

        ''' <summary>
        ''' LANDAVEL or non-LANDAVEL transmitter output signal options.
        ''' </summary>
        ''' <remarks>All non-LANDAVEL transmitters have an adjustable VDC display that outputs 4-20mA.</remarks>
        Public Enum SignalTypes
            ''' <summary>
            ''' Unknown is skipped by the signal picker and by Description. It still counts as
            ''' isolated, and EnableSoftware returns true for it.
            ''' </summary>
            Unknown = 0

#Region "Current Signals"
            MA_4_20_Hart = 10
            MA_4_20 = 11
            MA_4_20_NonIsolated = 12
#End Region

#Region "Voltage Signals"
            VDC_1_5_Hart = 20
            VDC_1_5 = 21
            VDC_1_5_NonIsolated = 22
#End Region

#Region "Digital Sensor Signals"
            FoundationFieldbus = 30
            Profibus = 40
#End Region
        End Enum

        ''' <summary>
        ''' Read by the Is*Transmitter properties, EnableSoftware, GetCatalogSymbol and Description.
        ''' It is serialized only for the in-house brand.
        ''' </summary>
        Private _signalType As SignalTypes
        Public Property SignalType() As SignalTypes
            Get
                Return _signalType
            End Get
            Set(value As SignalTypes)
                _signalType = value
            End Set
        End Property

        ''' <summary>
        ''' True if the transmitter is likely powered by 24V (requires power wiring), and includes a "controller" for Max/Min functionality
        ''' </summary>
        ReadOnly Property IsHartTransmitter() As Boolean
            Get
                Return GetIsHartTransmitter(_signalType)
            End Get
        End Property

        ''' <summary>
        ''' True if the transmitter is likely powered by 24V (requires power wiring), and includes a "controller" for Max/Min functionality
        ''' </summary>
        Public Shared Function GetIsHartTransmitter(outputType As SignalTypes) As Boolean
            ' Classification depends on the member name. Only MA_4_20_Hart and VDC_1_5_Hart
            ' contain the "_Hart" text, so only those two return true.
            Return outputType.ToString().Contains("_Hart")
        End Function

        ReadOnly Property Is4To20mATransmitter() As Boolean
            Get
                Return GetIs4To20mATransmitter(_signalType)
            End Get
        End Property

        ''' <summary>
        ''' True for the three members whose names start with MA_4_20, including the HART and
        ''' non-isolated variants.
        ''' </summary>
        Public Shared Function GetIs4To20mATransmitter(outputType As SignalTypes) As Boolean
            Return outputType.ToString().Contains("MA_4_20")
        End Function
        ReadOnly Property Is1To5VDCTransmitter() As Boolean
            Get
                Return GetIs1To5VDCTransmitter(_signalType)
            End Get
        End Property

        ''' <summary>
        ''' True for the three VDC_1_5 members, which mirror the current-signal group.
        ''' </summary>
        Public Shared Function GetIs1To5VDCTransmitter(outputType As SignalTypes) As Boolean
            Return outputType.ToString().Contains("VDC_1_5")
        End Function

        ReadOnly Property IsIsolatedTransmitter() As Boolean
            Get
                Return GetIsIsolatedTransmitter(_signalType)
            End Get
        End Property

        ''' <summary>
        ''' Any name without "_NonIsolated" counts as isolated. That includes Unknown,
        ''' FoundationFieldbus and Profibus.
        ''' </summary>
        Public Shared Function GetIsIsolatedTransmitter(outputType As SignalTypes) As Boolean
            Return Not outputType.ToString().Contains("_NonIsolated")
        End Function

        ''' <summary>
        ''' Maps each non-isolated signal to its isolated counterpart and returns every other value
        ''' unchanged. For example, MA_4_20_NonIsolated gives MA_4_20, and MA_4_20_Hart gives
        ''' itself.
        ''' </summary>
        Public Shared Function GetIsolatedVersion(outputType As SignalTypes) As SignalTypes
            Select Case outputType
                Case SignalTypes.MA_4_20_NonIsolated : outputType = SignalTypes.MA_4_20
                Case SignalTypes.VDC_1_5_NonIsolated : outputType = SignalTypes.VDC_1_5
            End Select

            Return outputType
        End Function

        ''' <summary>
        ''' Builds the signal picker. It returns eight entries, or six when disableNonIsolated
        ''' removes the two non-isolated signals.
        ''' </summary>
        Public Shared Function GetSignalTypesList(disableNonIsolated As Boolean) As List(Of GenericObject)
            Dim list As New List(Of GenericObject)

            ' The values come in ascending numeric order, so the current signals come first, then
            ' voltage, then the digital buses.
            For Each sigType As SignalTypes In System.Enum.GetValues(GetType(SignalTypes)).Cast(Of SignalTypes)().ToList()
                If sigType <> SignalTypes.Unknown Then
                    ' Non-isolated signals are left out only when the flag is set. Every isolated
                    ' type is always offered.
                    Dim disable As Boolean = disableNonIsolated And Not GetIsIsolatedTransmitter(sigType)
                    If Not disable Then
                        Dim signalId As String = sigType.ToString()
                        Dim signalName As String = GetSignalTypeString(sigType)
                        Dim desc As String = String.Empty

                        list.Add(New GenericObject() With {.Id = signalId, .Name = signalName, .Description = desc})
                    End If
                End If
            Next

            Return list
        End Function

        ''' <summary>
        ''' Display text for each signal. These strings also appear in the Description elements for
        ''' the in-house brand.
        ''' </summary>
        Public Shared Function GetSignalTypeString(outputType As SignalTypes) As String
            Select Case outputType
                Case SignalTypes.MA_4_20_Hart : Return "HART 4-20 mA"
                Case SignalTypes.MA_4_20 : Return "4-20 mA"
                Case SignalTypes.MA_4_20_NonIsolated : Return "4-20 mA (non-isolated)"
                Case SignalTypes.VDC_1_5_Hart : Return "HART 1-5 VDC"
                Case SignalTypes.VDC_1_5 : Return "1-5 VDC"
                Case SignalTypes.VDC_1_5_NonIsolated : Return "1-5 VDC (non-isolated)"
                Case SignalTypes.FoundationFieldbus : Return "Foundation Fieldbus"
                Case SignalTypes.Profibus : Return "Profibus"
            End Select

            ' Only Unknown, or a value cast from an undefined number, reaches this line and gives
            ' an empty string.
            Return String.Empty
        End Function

        ''' <summary>
        ''' Serialized only for the in-house brand. Setting it does not check EnableSoftware.
        ''' </summary>
        Private _includeSoftware As Boolean
        Public Property IncludeSoftware() As Boolean
            Get
                Return Me._includeSoftware
            End Get
            Set(value As Boolean)
                Me._includeSoftware = value
            End Set
        End Property

        ''' <summary>
        ''' False for the two HART signals and for Profibus. True for every other value, including
        ''' Unknown. IncludeSoftware is not changed here, so callers must apply this flag
        ''' themselves.
        ''' </summary>
        ReadOnly Property EnableSoftware() As Boolean
            Get
                Select Case Me._signalType
                    Case SignalTypes.MA_4_20_Hart, SignalTypes.VDC_1_5_Hart, SignalTypes.Profibus : Return False
                End Select

                Return True
            End Get
        End Property

        ''' <summary>
        ''' Changes the in-house catalog symbol (8E/8D versus 8H/8I) and adds an element to the
        ''' in-house description.
        ''' </summary>
        Private _intrinsicallySafe As Boolean
        Public Property IntrinsicallySafe() As Boolean
            Get
                Return _intrinsicallySafe
            End Get
            Set(value As Boolean)
                _intrinsicallySafe = value
            End Set
        End Property

        ''' <summary>
        ''' Builds an HTML bullet list of specifications for the hazardous-area rating. It does so
        ''' only for an indicating in-house transmitter on one of four explosion-proof indicating
        ''' heads.
        ''' </summary>
        Public Shared Function GetExRatingDescription(tp As TransmitterProperties, headType As Heads) As String
            Dim desc As New System.Text.StringBuilder()
            'For intrinsically safe - this option offers a plantwide solution, allowing to monitor abnormally high temperatures even in hazardous areas. Our intrinsically safe double temperature transmitters are approved by IECEx, cFMus, Cenelec, and other regulatory agencies, and can be easily configured as non-intrinsically safe if needed
            'For non-intrinsically safe applications you have the choice between a function and service screw terminal. The service screw terminal is ideal for configuration of the transmitter, as all common wire type can be used
            If tp.Brand = Brands.LANDAVEL And tp.IsIndicating Then
                ' The first pair of heads gets one fixed specification list and the heads ending
                ' in _ABB get another. Any other head adds nothing, so the result is empty.
                Select Case headType
                    Case Heads.ExpProof_316SS_Indicating, Heads.ExpProof_Aluminum_Indicating
                        desc.Append("<ul style=""margin-bottom: 4px;"">")
                        desc.Append("<li style=""margin-top:0px"">HART 5 & 7</li>")
                        desc.Append("<li style=""margin-top:0px"">Isolation 1.5kV AC / 50 VAC</li>")
                        desc.Append("<li style=""margin-top:0px"">Ex ia, Intrinsically  Safe 10… 30 VDC max, Class I, II, III Div. 1 Groups ABCDEFG (12… 30) with backlight</li>")
                        desc.Append("<li style=""margin-top:0px"">Non-Incendive 10… 35 VDC max, Class I, II, III, Div. 2 Groups ABCDFG (12…35) with backlight</li>")
                        desc.Append("<li style=""margin-top:0px"">Ex Approvals: ATEX 2014/34/EU, IECEx, cFMus, cCSAus, INMETRO, NEPSI, EAC Ex TR-CU 012/2011</li>")
                        desc.Append("<li style=""margin-top:0px"">Functional Safety: Assessed for use in SIL 2 applications.  FMEDA report available.</li>")
                        desc.Append("<li style=""margin-top:0px"">Marine Approval: EU RO Mutual Recognition Type Approval</li>")
                        desc.Append("<li style=""margin-top:0px"">Protection IP54 / IP66/ IP68/ type 4X</li>")
                        desc.Append("<li style=""margin-top:0px"">Response time (programmable (1… 60 seconds)</li>")
                        desc.Append("<li style=""margin-top:0px"">Long term stability 0.1% of span / year</li>")
                        desc.Append("<li style=""margin-top:0px"">Rc ambient temperature -20C to 75C; permissible: -40C to 85C (silicone o-ring required for operation below -20C).</li>")
                        desc.Append("<li style=""margin-top:0px"">Warranty: 5 years.</li>")
                        desc.Append("</ul>")
                    Case Heads.ExpProof_316SS_Indicating_ABB, Heads.ExpProof_Aluminum_Indicating_ABB
                        desc.Append("<ul style=""margin-bottom: 4px;"">")
                        desc.Append("<li style=""margin-top:0px"">HART 5 & 7; HART Manufacturer ID: 0x1A; Device ID HART 5: 0x000B HART 7: 0x1A0B</li>")
                        desc.Append("<li style=""margin-top:0px"">Isolation 2500 VAC, Supply Voltage 11 to 30 VDC</li>")
                        desc.Append("<li style=""margin-top:0px"">TTH300 Functional Safety: Assessed for use in SIL 2 applications. SIL 3 capable with use of redundant transmitters  FMEDA available.</li>")
                        desc.Append("<li style=""margin-top:0px"">TTH300 FM Certified to Class 1. Div 2 groups A, B, C, D</li>")
                        desc.Append("<li style=""margin-top:0px"">Windowed Enclosure: NEMA 4X, IP 66, FM, CSA, ATEX, IECEx certified Class I, II & III, Groups B-G  </li>")
                        desc.Append("<li style=""margin-top:0px"">Recommended Ambient Temperature Range: -20 to 70 °C</li>")
                        desc.Append("<li style=""margin-top:0px"">Input functionality capable of accepting up to 2 sensors (thermocouples or 2 or 3 wire RTDs) enabling:")
                        desc.Append("<ul>")
                        desc.Append("<li style=""margin-top:0px"">Mean measurement,</li>")
                        desc.Append("<li style=""margin-top:0px"">Differential measurement,</li>")
                        desc.Append("<li style=""margin-top:0px"">Sensor redundancy</li>")
                        desc.Append("<li style=""margin-top:0px"">Sensor Drift Monitoring</li>")
                        desc.Append("</ul>")
                        desc.Append("</li>")
                        desc.Append("<li style=""margin-top:0px"">Sensor error adjustment available upon request by:")
                        desc.Append("<ul>")
                        desc.Append("<li style=""margin-top:0px"">Callendar-Van Dusen coefficients,</li>")
                        desc.Append("<li style=""margin-top:0px"">Value Table (up to 32 support points)</li>")
                        desc.Append("<li style=""margin-top:0px"">Single or two point offset adjustment</li>")
                        desc.Append("</ul>")
                        desc.Append("</li>")
                        desc.Append("</ul>")
                End Select
            End If

            ' Both branches return the builder's text, which is empty when no head matched.
            If desc.Length > 0 Then
                Return desc.ToString()
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Turns the current selection into a catalog entry whose code comes from GetCatalogSymbol.
        ''' </summary>
        Public Function GetCatalogOptionItem() As CatalogOptionItem
            If Brand <> Brands.None Then
                Dim tpDesc As String = String.Empty
                ' tpDesc is filled only by the symbol paths that do not return at once. For a 4-20
                ' mA in-house selection it stays empty, and the description is just "Transm.= ".
                Dim catalogSymbol As String = GetCatalogSymbol(Me, tpDesc)

                Return New CatalogOptionItem(String.Empty, String.Empty, catalogSymbol) With {.Description = "Transm.= " & tpDesc}
            End If

            ' With no brand the result is a default CatalogOptionItem, not one with an "X" code.
            Return New CatalogOptionItem
        End Function

#Region "Private Methods"
        ''' <summary>
        ''' Symbol rules apply only to a LANDAVEL transmitter that is not indicating and has a 4-20
        ''' mA signal. Isolated gives 8E when intrinsically safe and 8H otherwise, HART gives 8D or
        ''' 8I, and non-isolated always gives 8N. Every other brand, indicating unit, voltage or
        ''' digital signal falls through to "X". None gives an empty string.
        ''' </summary>
        Private Shared Function GetCatalogSymbol(tp As TransmitterProperties, ByRef symbolDescription As String) As String
            ' symbolDescription is written only on paths that go on to return "X". The direct
            ' 8E/8H/8D/8I/8N returns leave it untouched.
            If tp.Brand <> Brands.None Then

                If tp.Brand = Brands.LANDAVEL Then
                    If Not tp.IsIndicating Then

                        ' The current signals return at once. The voltage signals reuse the same
                        ' symbol pattern, but only as descriptive text next to the "X" code.
                        Select Case tp.SignalType
                            Case SignalTypes.MA_4_20
                                Return If(tp.IntrinsicallySafe, "8E", "8H")
                            Case SignalTypes.MA_4_20_Hart
                                Return If(tp.IntrinsicallySafe, "8D", "8I")
                            Case SignalTypes.MA_4_20_NonIsolated
                                Return "8N"

                            ' For example, an intrinsically safe VDC_1_5 gives the text "8E 1-5
                            ' VDC" and the code "X".
                            Case SignalTypes.VDC_1_5
                                symbolDescription = String.Concat(If(tp.IntrinsicallySafe, "8E", "8H"), " 1-5 VDC")
                            Case SignalTypes.VDC_1_5_Hart
                                symbolDescription = String.Concat(If(tp.IntrinsicallySafe, "8D", "8I"), " 1-5 VDC")
                            Case SignalTypes.VDC_1_5_NonIsolated
                                symbolDescription = "8N 1-5 VDC"

                            ' For Unknown or a digital signal, the text is this object's short
                            ' Description, joined with ", ", through the default indexed property.
                            Case Else
                                symbolDescription = tp(New DisplaySettings, True, ", ")
                        End Select
                    End If
                End If

                ' Reached by every brand that is not None and has no direct return above. That
                ' covers other brands, indicating in-house units and non-current signals.
                Return "X"
            End If

            Return String.Empty
        End Function
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Default one-argument form. It gives the long form with "; " as the delimiter.
        ''' </summary>
        Default Public Overrides ReadOnly Property [Description](displaySettings As DisplaySettings) As String
            Get
                Return Me.Description(displaySettings, False, String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Builds a delimited summary. The first element is the brand label, followed by
        ''' brand-specific fields and then the span. For example, Brand Other in short form with
        ''' Model "M1", PartNumber "P2" and delimiter ", " gives "Model: M1, P/N: P2".
        ''' </summary>
        Default Public Overloads ReadOnly Property [Description](displaySettings As DisplaySettings, shortForm As Boolean, delimiter As String) As String
            Get
                Dim elements As New List(Of String)()

                ' An empty delimiter is treated as "don't care" and replaced with "; ", so callers
                ' cannot ask for no separator.
                If (delimiter = String.Empty) Then
                    delimiter = "; "
                End If

                ' With no brand, the element list stays empty, so the result is an empty string
                ' even if a span is set.
                If Me._brand <> Brands.None Then
                    Dim catalogOption As CatalogOptionItem = GetBrandCatalogOption(Me._brand)
                    Dim brandParams As New List(Of String)

                    ' Both name forms come from GetBrandName, so an unnamed Other in short form
                    ' adds no label.
                    Dim label As String = If(shortForm, catalogOption.ShortName, catalogOption.Name)
                    If Not String.IsNullOrEmpty(label) Then
                        brandParams.Add(label)
                    End If

                    If Me.IsIndicating Then
                        brandParams.Add(If(shortForm, "Ind.", "Indicating"))
                    End If

                    ' Long form always appends "Transmitter", e.g. "LANDAVEL Southeast Indicating
                    ' Transmitter". Short form gives "LANDAVEL Ind." and can be empty for Other.
                    If Not shortForm Then
                        brandParams.Add("Transmitter")
                    End If

                    ' Long form always has at least "Transmitter". Only short form can leave
                    ' brandParams empty, in which case the label element is omitted.
                    If brandParams.Count > 0 Then
                        elements.Add(Trim(TextUtil.JoinFromListOfString(brandParams, " ")))
                    End If


                    ' Field selection matches ObjectGraph: signal and intrinsic safety for
                    ' LANDAVEL, BrandOther, model and part number otherwise.
                    If Me._brand = Brands.LANDAVEL Then
                        ' Unknown adds no signal element, so an in-house unit without a signal
                        ' shows only its label and the safety flag.
                        If Me._signalType <> SignalTypes.Unknown Then
                            elements.Add(GetSignalTypeString(Me._signalType))
                        End If

                        If Me._intrinsicallySafe Then
                            elements.Add(If(shortForm, "Intr Safe", "Intrinsically Safe"))
                        End If
                    Else
                        ' BrandOther is included only for Other. A value left over from an earlier
                        ' brand choice is ignored.
                        If Me._brand = Brands.Other Then
                            If Not String.IsNullOrEmpty(Me._brandOther) Then
                                elements.Add(Me._brandOther)
                            End If
                        End If

                        If Not String.IsNullOrEmpty(Me._model) Then
                            elements.Add("Model: " & Me._model)
                        End If

                        If Not String.IsNullOrEmpty(Me._partNumber) Then
                            elements.Add(If(shortForm, "P/N: ", "Part #: ") & Me._partNumber)
                        End If
                    End If

                    ' Added after the brand fields whatever the brand, and it depends only on
                    ' SpanAtFactory, not on whether the span is complete.
                    If Me._spanAtFactory Then
                        elements.Add("Span: " & GetSpanString(Me))
                    End If

                End If

                ' The elements are joined with the chosen delimiter, so no element appears twice.
                Return TextUtil.JoinFromListOfString(elements, delimiter)
            End Get
        End Property

#Region "Serialization/Deserialization Methods"
        ''' <summary>
        ''' Parameterless form with no key prefix.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph() As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Builds on the base graph and then removes the base identity and display keys, so the
        ''' JSON holds only transmitter choices. keyPrefix lets the graph sit inside a parent object
        ''' without key clashes.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectGraph(keyPrefix As String) As JObject
            Get
                Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)

                ' Removal uses the same prefix that the base graph was asked to use. A different
                ' prefix would leave those keys in place.
                jObj.Remove(keyPrefix & "Id")
                jObj.Remove(keyPrefix & "TypeClass")
                jObj.Remove(keyPrefix & "Name")
                jObj.Remove(keyPrefix & "UserId")
                jObj.Remove(keyPrefix & "DisplaySettings")

                Dim catalogOption As CatalogOptionItem = GetBrandCatalogOption(Me.Brand)

                ' Brand and Indicating are always written. The other keys depend on the brand, in
                ' the same way FillFromObjectGraph reads them.
                jObj(keyPrefix & "Brand") = Me.Brand.ToString
                If Me.Brand = Brands.Other Then jObj(keyPrefix & "OtherBrand") = Me.BrandOther
                jObj(keyPrefix & "Indicating") = Me.IsIndicating
                ' A None brand writes no signal or model keys at all.
                If Me.Brand <> Brands.None Then
                    If Me.Brand = Brands.LANDAVEL Then
                        jObj(keyPrefix & "SignalType") = Me.SignalType.ToString
                        jObj(keyPrefix & "IncludeSoftware") = Me.IncludeSoftware
                        jObj(keyPrefix & "IntrinsicallySafe") = Me.IntrinsicallySafe
                    Else
                        jObj(keyPrefix & "Model") = Me.Model
                        jObj(keyPrefix & "PartNumber") = Me.PartNumber
                    End If
                End If

                ' The span goes into a nested object that FillFromObjectGraph parses from its
                ' string form. Its inner keys carry keyPrefix too, and the reader expects that.
                If Me.SpanAtFactory Then
                    Dim jSpan As New JObject

                    ' Units are stored by enum name. Start and End may be null when the endpoints
                    ' are unset.
                    jSpan(keyPrefix & "TemperatureUnits") = Me.SpanTemperatureUnits.ToString
                    jSpan(keyPrefix & "Start") = Me.Span.Item1
                    jSpan(keyPrefix & "End") = Me.Span.Item2
                    jObj(keyPrefix & "Span") = jSpan
                End If

                Return jObj
            End Get
        End Property

        ''' <summary>
        ''' Parameterless form with no key prefix.
        ''' </summary>
        Public Overrides Sub FillFromObjectGraph(jObj As JObject)
            Me.FillFromObjectGraph(jObj, String.Empty)
        End Sub

        ''' <summary>
        ''' Restores the fields that ObjectGraph wrote. Brand is parsed first because it decides
        ''' which keys are read. Fields from the branch not taken keep whatever values this object
        ''' already had.
        ''' </summary>
        Public Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)

            ' A missing or unrecognised brand name falls back to None, which then skips every
            ' brand-specific key.
            Me.Brand = CType(Helper.ParseEnum(GetType(Brands), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Brand"), Brands.None), Brands)
            Me.IsIndicating = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Indicating", False))
            ' Mirrors the branches in ObjectGraph, so a graph written for one brand restores the
            ' same set of fields.
            If Me.Brand <> Brands.None Then
                If Me.Brand = Brands.LANDAVEL Then
                    Me.SignalType = CType(Helper.ParseEnum(GetType(SignalTypes), AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "SignalType"), SignalTypes.Unknown), SignalTypes)
                    Me.IncludeSoftware = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "IncludeSoftware", False))
                    Me.IntrinsicallySafe = TextUtil.ParseBool(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "IntrinsicallySafe", False))
                Else
                    ' Free-text fields are trimmed, so leading or trailing spaces in stored values
                    ' do not survive a round trip.
                    If Me.Brand = Brands.Other Then Me.BrandOther = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "OtherBrand", String.Empty))
                    Me.Model = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Model", String.Empty))
                    Me.PartNumber = Trim(AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "PartNumber", String.Empty))
                End If
            End If

            'Span needs to be handled slightly differently...
            Me.SpanAtFactory = False

            ' The nested Span object is read as a string and parsed again below. An empty result
            ' means no factory span, and SpanAtFactory stays false.
            Dim strSpan As String = AppHelper.ParseJSONObjectValue(jObj, keyPrefix & "Span")

            If Not String.IsNullOrEmpty(strSpan) Then
                ' This cast assumes the stored text is a JSON object, which is what ObjectGraph
                ' writes.
                Dim jSpan As JObject = DirectCast(JsonConvert.DeserializeObject(strSpan), JObject)

                ' Missing or unknown units default to DegF, so an old graph without units is read
                ' as Fahrenheit.
                Me.SpanTemperatureUnits = CType(Helper.ParseEnum(GetType(EngineeringUtil.TemperatureUnits), AppHelper.ParseJSONObjectValue(jSpan, keyPrefix & "TemperatureUnits"), EngineeringUtil.TemperatureUnits.DegF), EngineeringUtil.TemperatureUnits)
                Dim strFrom As String = AppHelper.ParseJSONObjectValue(jSpan, keyPrefix & "Start", String.Empty)
                Dim strTo As String = AppHelper.ParseJSONObjectValue(jSpan, keyPrefix & "End", String.Empty)

                ' NaN is passed as the fallback value, so the NaN checks below are what separate a
                ' parsed endpoint from a failed one.
                Me.Span = New Tuple(Of Double?, Double?)(TextUtil.ParseDbl(strFrom, Double.NaN), TextUtil.ParseDbl(strTo, Double.NaN))

                ' A usable Start marks the span as factory-set. Failing that, a usable End does so
                ' too.
                If Me.Span.Item1.HasValue AndAlso Not Double.IsNaN(Me.Span.Item1.Value) Then
                    Me.SpanAtFactory = True
                ElseIf Me._span.Item2.HasValue AndAlso Not Double.IsNaN(Me.Span.Item2.Value) Then
                    Me.SpanAtFactory = True
                End If
            End If
        End Sub
#End Region
#End Region
    End Class
End Namespace
