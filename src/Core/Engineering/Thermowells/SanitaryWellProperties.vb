' Holds the ordering options of a sanitary thermowell, namely cap size, cap style, surface polish
' and documentation, each kept as an enum with a plain property. Shared functions turn each enum
' value into long text, short text and a catalog symbol, giving 'X', an empty string or 'None'
' when nothing matches. Cap sizes carry their number in the member name: CapSizeValue,
' GetCapSizeString and GetCapSizeCatalogSymbol parse it back out of the name, while
' GetCapSizeFromValue maps a number to a member. A table built in the constructor holds the
' maximum root diameter per cap size, read through GetMaxRootDiameter.
Imports Shenker.Library.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Thermowells

    Public Class SanitaryWellProperties

#Region "Enums..."
        ''' <summary>in ANSI (BK Series) Sizes</summary>
        Public Enum CapSizes
            ''' <summary>
            ''' The number in each member name is parsed as the cap size, with P read as a decimal
            ''' point, so renaming a member changes the value and text derived from it. NA (0) is
            ''' the default and carries no size.
            ''' </summary>
            NA = 0
            _1 = 2
            _1P5 = 3
            _2 = 4
            _2P5 = 5
            _3 = 6
            _4 = 7
            _6 = 8
            _8 = 9
            _10 = 10
            _12 = 11
        End Enum

        Public Enum CapStyles
            ''' <summary>
            ''' Other (0) is the default style; it has no display text and catalogs as 'X'.
            ''' </summary>
            Other = 0
            TriClover_16AMP = 1
            BevelSeat_No13HNut = 2
            BevelSeat_13HNut = 3
            IClamp_16AI_14I = 4
            PVGasket_16APV_No13HNut = 5
            PVGasket_16APV_13HNut = 6
        End Enum

        Public Enum PolishOptions
            ''' <summary>
            ''' Highpolish is the first member and so has value 0, making it the polish a new
            ''' instance starts with.
            ''' </summary>
            Highpolish
            Electropolish
            Passivate
            Finepolish
            Ultrapolish
        End Enum

        Public Enum DocumentationOptions
            ''' <summary>
            ''' None (0) is the default; the string functions return the text 'None' for it and the
            ''' catalog function returns 'X'.
            ''' </summary>
            None
            MaterialTestReports
            DyePenetrantTesting
            InternalHydrostaticPressureTest
            ASME_PTC19_3
            XRayExam
            SurfaceFinishCertificate
            CertOfElectropolish
            CertOfNoPolishingCompounds
            CertOfCleanedForOxygenService
            CertOfNoADM
        End Enum
#End Region

#Region "Members..."
        Dim _capSize As CapSizes
        Dim _capStyle As CapStyles
        Dim _polish As PolishOptions
        Dim _documentation As DocumentationOptions
        ''' <summary>
        ''' Maps each cap size except NA to its maximum root diameter.
        ''' </summary>
        Dim _capMaxRootDiameters As Dictionary(Of CapSizes, Double)
        Dim _displayUnitStandard As EngineeringUtil.UnitStandards
#End Region

#Region "Properties..."
        Public Property DisplayUnitStandard As EngineeringUtil.UnitStandards
            Get
                Return _displayUnitStandard
            End Get
            Set(value As EngineeringUtil.UnitStandards)
                _displayUnitStandard = value
            End Set
        End Property

        Public Property CapSize As CapSizes
            Get
                Return _capSize
            End Get
            Set(ByVal value As CapSizes)
                _capSize = value
            End Set
        End Property

        Public ReadOnly Property CapSizeString As String
            Get
                ' Formatted through the one-argument overload, which always uses the English
                ' standard.
                Return GetCapSizeString(_capSize)
            End Get
        End Property

        Public ReadOnly Property CapSizeValue() As Double
            Get
                ' NA returns 0 directly. Other members are parsed from their name: _2P5 becomes
                ' '_2.5', the text after '_' is '2.5', and that parses to 2.5.
                If _capSize = SanitaryWellProperties.CapSizes.NA Then
                    Return 0
                Else
                    Return TextUtil.ParseDbl(TextUtil.RightFrom(TextUtil.Replace(_capSize.ToString(), "P", "."), "_"))
                End If
            End Get
        End Property

        Public Property CapStyle() As CapStyles
            Get
                Return _capStyle
            End Get
            Set(ByVal value As CapStyles)
                _capStyle = value
            End Set
        End Property

        Public ReadOnly Property CapStyleString() As String
            Get
                Return GetCapStyleString(_capStyle)
            End Get
        End Property

        Public Property Polish As PolishOptions
            Get
                Return _polish
            End Get
            Set
                _polish = Value
            End Set
        End Property

        Public Property Documentation As DocumentationOptions
            Get
                Return _documentation
            End Get
            Set
                _documentation = Value
            End Set
        End Property

        Public ReadOnly Property DocumentationString As String
            Get
                Return GetDocumentationString(_documentation)
            End Get
        End Property

        Public ReadOnly Property DocumentationShortString As String
            Get
                Return GetDocumentationShortString(_documentation)
            End Get
        End Property

        Public ReadOnly Property CapMaxRootDiameters() As Dictionary(Of CapSizes, Double)
            Get
                Return _capMaxRootDiameters
            End Get
        End Property
#End Region

#Region "Constructors..."
        Public Sub New()
            ' The root diameter table must exist before GetMaxRootDiameter runs, since that method
            ' indexes it directly.
            InitializeCapMaxRootDiameters()
        End Sub
#End Region

#Region "Private Functions..."
        Private Sub InitializeCapMaxRootDiameters()
            _capMaxRootDiameters = New Dictionary(Of CapSizes, Double)
            ' Each maximum root diameter is the cap size minus 0.14, e.g. 1.5 gives 1.36 and 12
            ' gives 11.86.
            _capMaxRootDiameters.Add(CapSizes._1, 0.86) 'pipe size = 1.0
            _capMaxRootDiameters.Add(CapSizes._1P5, 1.36) 'pipe size = 1.5
            _capMaxRootDiameters.Add(CapSizes._2, 1.86) 'pipe size = 2
            _capMaxRootDiameters.Add(CapSizes._2P5, 2.36) 'pipe size = 2.5
            _capMaxRootDiameters.Add(CapSizes._3, 2.86) 'pipe size = 3
            _capMaxRootDiameters.Add(CapSizes._4, 3.86) 'pipe size = 4
            _capMaxRootDiameters.Add(CapSizes._6, 5.86) 'pipe size = 6
            _capMaxRootDiameters.Add(CapSizes._8, 7.86) 'pipe size = 8
            _capMaxRootDiameters.Add(CapSizes._10, 9.86) 'pipe size = 10
            _capMaxRootDiameters.Add(CapSizes._12, 11.86)
        End Sub
#End Region

#Region "Public Functions..."
        Public Function GetMaxRootDiameter() As Double
            ' NA, or any cap value not in the table, yields 0 instead of throwing.
            If _capMaxRootDiameters.ContainsKey(_capSize) = True Then
                Return _capMaxRootDiameters(_capSize)
            Else
                Return 0
            End If
        End Function

        Public Overloads Shared Function GetCapSizeString(ByVal size As CapSizes) As String
            ' Uses the English standard by default.
            Return GetCapSizeString(EngineeringUtil.UnitStandards.English, size)
        End Function

        Public Overloads Shared Function GetCapSizeString(unitStandard As EngineeringUtil.UnitStandards, size As CapSizes) As String
            ' Uses the same name parsing as CapSizeValue, then formats in the given standard; e.g.
            ' _1P5 becomes the dimension string of 1.5. NA gives 'N/A'.
            If size <> CapSizes.NA Then
                Dim numeric As Double = TextUtil.ParseDbl(TextUtil.RightFrom(TextUtil.Replace(size.ToString(), "P", "."), "_"))
                Return EngineeringUtil.GetDimensionString(unitStandard, numeric)
            Else
                Return "N/A"
            End If
        End Function

        Public Overloads Shared Function GetCapSizeCatalogSymbol(ByVal size As CapSizes) As String
            ' _2P5 is mapped explicitly because the general rule would keep its 'P'. Other sizes
            ' take the text after the underscore and append '0', e.g. _4 becomes '40' and _10
            ' becomes '100'. NA gives 'X'.
            Select Case size
                Case CapSizes._1
                    Return "15"
                Case CapSizes._1P5
                    Return "15"
                Case CapSizes._2P5
                    Return "25"
                Case Else
                    If size <> CapSizes.NA Then
                        Return TextUtil.RightFrom(size.ToString(), "_") & "0"
                    Else
                        Return "X"
                    End If
            End Select
        End Function

        Public Overloads Shared Function GetCapSizeFromValue(size As Double) As CapSizes
            ' Treats the value as English units.
            Return GetCapSizeFromValue(EngineeringUtil.UnitStandards.English, size)
        End Function

        Public Overloads Shared Function GetCapSizeFromValue(unitStandard As EngineeringUtil.UnitStandards, size As Double) As CapSizes
            ' Metric input is taken as millimetres: divided by 1000 to metres, converted to feet,
            ' times 12, then rounded to two places. E.g. 38.1 gives 1.5 and maps to _1P5.
            Dim capDepth As Double = size
            If unitStandard = EngineeringUtil.UnitStandards.Metric Then
                capDepth = Math.Round(EngineeringUtil.ConvertLength(size / 1000, EngineeringUtil.LengthUnits.Meter, EngineeringUtil.LengthUnits.Foot) * 12, 2)
            End If

            ' The value must equal a listed size exactly, so 1.4, or 40 mm (rounded to 1.57),
            ' gives NA.
            Select Case capDepth
                Case 1
                    Return CapSizes._1
                Case 1.5
                    Return CapSizes._1P5
                Case 2
                    Return CapSizes._2
                Case 2.5
                    Return CapSizes._2P5
                Case 3
                    Return CapSizes._3
                Case 4
                    Return CapSizes._4
                Case 6
                    Return CapSizes._6
                Case 8
                    Return CapSizes._8
                Case 10
                    Return CapSizes._10
                Case 12
                    Return CapSizes._12
                Case Else
                    Return CapSizes.NA
            End Select
        End Function

        Public Overloads Shared Function GetCapStyleString(ByVal style As CapStyles) As String
            ' Long labels for display; Other and any unmatched value give an empty string.
            Select Case style
                Case CapStyles.BevelSeat_13HNut
                    Return "Bevel Seat w/ 13H Nut"
                Case CapStyles.BevelSeat_No13HNut
                    Return "Bevel Seat w/o 13H Nut"
                Case CapStyles.IClamp_16AI_14I
                    Return "I Clamp (16AI-14I)"
                Case CapStyles.PVGasket_16APV_13HNut
                    Return "PV Gasket (16APV) w/ 13H Nut"
                Case CapStyles.PVGasket_16APV_No13HNut
                    Return "PV Gasket (16APV) w/o 13H Nut"
                Case CapStyles.TriClover_16AMP
                    Return "Tri-Clover (16 AMP)"
                Case Else
                    Return String.Empty
            End Select
        End Function

        Public Overloads Shared Function GetCapStyleShortString(ByVal style As CapStyles) As String
            ' Short labels keep only the fitting kind and whether the 13H nut is included; Other
            ' gives an empty string.
            Select Case style
                Case CapStyles.BevelSeat_13HNut
                    Return "Bevel Seat (13H Nut)"
                Case CapStyles.BevelSeat_No13HNut
                    Return "Bevel Seat"
                Case CapStyles.IClamp_16AI_14I
                    Return "I Clamp"
                Case CapStyles.PVGasket_16APV_13HNut
                    Return "PV Gasket (13H Nut)"
                Case CapStyles.PVGasket_16APV_No13HNut
                    Return "PV Gasket"
                Case CapStyles.TriClover_16AMP
                    Return "Tri-Clover"
                Case Else
                    Return String.Empty
            End Select
        End Function

        Public Overloads Shared Function GetCapStyleCatalogSymbol(ByVal style As CapStyles) As String
            ' The 13H nut variants add H to their base letter (B to BH, P to PH); Other gives 'X'.
            Select Case style
                Case CapStyles.BevelSeat_13HNut
                    Return "BH"
                Case CapStyles.BevelSeat_No13HNut
                    Return "B"
                Case CapStyles.IClamp_16AI_14I
                    Return "I"
                Case CapStyles.PVGasket_16APV_13HNut
                    Return "PH"
                Case CapStyles.PVGasket_16APV_No13HNut
                    Return "P"
                Case CapStyles.TriClover_16AMP
                    Return "T"
                Case Else
                    Return "X"
            End Select
        End Function

        Public Overloads Shared Function GetPolishString(ByVal polish As PolishOptions) As String
            ' Each label states the finish limit in microinches; unmatched values give 'X'.
            Select Case polish
                Case PolishOptions.Electropolish
                    Return "Electropolish after #4 Finish (<= 32 Microinches)"


                Case PolishOptions.Highpolish
                    Return "High Polish #4 Finish (<= 32 Microinches)"


                Case PolishOptions.Passivate
                    Return "Passivate after #4 Finish (<= 32 Microinches)"


                Case PolishOptions.Ultrapolish
                    Return "Ultra Polish 8G Finish (<= 8 Microinches)"
                Case PolishOptions.Finepolish
                    Return "Fine Polish (<= 20 Microinches)"
                Case Else
                    Return "X"

            End Select
        End Function

        Public Overloads Shared Function GetPolishShortString(ByVal polish As PolishOptions) As String
            ' The text is derived from the enum member name by a title-case parse rather than a
            ' table, so it follows any rename.
            Return TextUtil.GetParsedOnTitleCase(polish.ToString())
        End Function

        Public Overloads Shared Function GetPolishCatalogSymbol(ByVal polish As PolishOptions) As String
            ' One letter per polish option, with Ultrapolish mapped to 'V'; unmatched values give
            ' 'X'.
            Select Case polish
                Case PolishOptions.Electropolish
                    Return "E"
                Case PolishOptions.Highpolish
                    Return "H"
                Case PolishOptions.Passivate
                    Return "P"
                Case PolishOptions.Ultrapolish
                    Return "V"
                Case PolishOptions.Finepolish
                    Return "F"
                Case Else
                    Return "X"

            End Select
        End Function

        Public Overloads Shared Function GetDocumentationString(ByVal documentation As DocumentationOptions) As String
            ' None and any unmatched value fall to Else and return the member name 'None'.
            Select Case documentation
                Case DocumentationOptions.ASME_PTC19_3
                    Return "ASME PTC 19.3 Calculation (Murdock Calculation)"
                Case DocumentationOptions.CertOfCleanedForOxygenService
                    Return "Certificate of Cleaned for Oxygen Service"
                Case DocumentationOptions.CertOfElectropolish
                    Return "Certificate of Electropolish"
                Case DocumentationOptions.CertOfNoADM
                    Return "Certificate of No Animal Derived Material (ADM)"
                Case DocumentationOptions.CertOfNoPolishingCompounds
                    Return "Certificate of No Polishing Compounds"
                Case DocumentationOptions.DyePenetrantTesting
                    Return "Dye Penetrant Testing"
                Case DocumentationOptions.InternalHydrostaticPressureTest
                    Return "Internal Hydrostatic Pressure Test"
                Case DocumentationOptions.MaterialTestReports
                    Return "Material Test Reports (MTR)"
                Case DocumentationOptions.SurfaceFinishCertificate
                    Return "Surface Finish Certificate"
                Case DocumentationOptions.XRayExam
                    Return "X-Ray Exam"
                Case Else
                    Return DocumentationOptions.None.ToString()
            End Select
        End Function

        Public Overloads Shared Function GetDocumentationShortString(ByVal documentation As DocumentationOptions) As String
            ' The oxygen entry contains HTML subscript tags, which show literally unless the text
            ' is rendered as HTML. None and unmatched values return 'None'.
            Select Case documentation
                Case DocumentationOptions.ASME_PTC19_3
                    Return "ASME PTC 19.3 Calc."
                Case DocumentationOptions.CertOfCleanedForOxygenService
                    Return "Cert: Cleaned for O<sub>2</sub> Svc."
                Case DocumentationOptions.CertOfElectropolish
                    Return "Cert: Electropolish"
                Case DocumentationOptions.CertOfNoADM
                    Return "Cert: No ADM"
                Case DocumentationOptions.CertOfNoPolishingCompounds
                    Return "Cert: No Polish Compounds"
                Case DocumentationOptions.DyePenetrantTesting
                    Return "Dye Penetrant Test"
                Case DocumentationOptions.InternalHydrostaticPressureTest
                    Return "Int. Hydrostatic Pres. Test"
                Case DocumentationOptions.MaterialTestReports
                    Return "Mat. Test Reports (MTR)"
                Case DocumentationOptions.SurfaceFinishCertificate
                    Return "Surface Finish Cert."
                Case DocumentationOptions.XRayExam
                    Return "X-Ray Exam"
                Case Else
                    Return DocumentationOptions.None.ToString()
            End Select
        End Function

        Public Overloads Shared Function GetDocumentationCatalogSymbol(ByVal documentation As DocumentationOptions) As String
            ' One letter per document type, e.g. 'W' for the ASME calculation and 'U' for the
            ' X-ray exam; None and unmatched values give 'X'.
            Select Case documentation
                Case DocumentationOptions.ASME_PTC19_3
                    Return "W"
                Case DocumentationOptions.CertOfCleanedForOxygenService
                    Return "O"
                Case DocumentationOptions.CertOfElectropolish
                    Return "E"
                Case DocumentationOptions.CertOfNoADM
                    Return "A"
                Case DocumentationOptions.CertOfNoPolishingCompounds
                    Return "N"
                Case DocumentationOptions.DyePenetrantTesting
                    Return "D"
                Case DocumentationOptions.InternalHydrostaticPressureTest
                    Return "P"
                Case DocumentationOptions.MaterialTestReports
                    Return "M"
                Case DocumentationOptions.SurfaceFinishCertificate
                    Return "S"
                Case DocumentationOptions.XRayExam
                    Return "U"
                Case Else
                    Return "X"
            End Select
        End Function
#End Region

    End Class


End Namespace
