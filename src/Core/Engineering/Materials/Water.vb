' Computes the state of water or steam from a temperature in kelvin and an absolute pressure in
' megapascals. The constructor stores both inputs and picks a thermodynamic region from boundary
' equations. It then evaluates that region's coefficient sums for specific volume, inverts the
' volume for density, and feeds the metric density into the viscosity product, caching each result
' in a field. Shared functions perform the same steps without an instance, and the getters fall
' back to them when a cached value is not positive. Each Pair holds an imperial value in First and
' a metric one in Second; Temperature holds degrees F and degrees C.
Imports System.Web.UI
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library

Namespace Core.Engineering.Materials

#Region "Steam Class"
    ''' <summary>
    ''' Adds no members, so a Steam behaves exactly like Water at the same temperature and pressure;
    ''' region selection alone decides whether liquid or vapour equations apply.
    ''' </summary>
    Public Class Steam
        Inherits Water

        Public Sub New()
            ' Uses the same 273.15 K and 0.1 MPa defaults as Water, routed through this class's
            ' two-argument constructor.
            MyClass.New(273.15, 0.1)
        End Sub


        Public Sub New(ByVal tempK As Double, ByVal absolutePressureMPA As Double)
            ' All calculation happens in the base constructor, so the object is fully populated
            ' when this returns.
            MyBase.New(tempK, absolutePressureMPA)
        End Sub


    End Class
#End Region

    ''' <summary>
    ''' No member changes _tempK or _absolutePressureMPa after construction, so the cached results
    ''' always match the inputs they were computed from.
    ''' </summary>
    Public Class Water
        Inherits ObjectBase

#Region "Public Properties"



        Public ReadOnly Property Temperature As Pair
            Get
                Dim ret As New Pair()
                ' First is degrees Fahrenheit and Second degrees Celsius, both converted from the
                ' stored kelvin on every read; 273.15 K gives 32 and 0.
                ret.First = EngineeringUtil.ConvertTemp(_tempK, TemperatureUnits.Kelvin, TemperatureUnits.DegF)
                ret.Second = EngineeringUtil.ConvertTemp(_tempK, TemperatureUnits.Kelvin, TemperatureUnits.DegC)
                Return ret
            End Get
        End Property

        Public ReadOnly Property Temperature_Kelvin As Double
            Get
                Return _tempK
            End Get
        End Property

        Public ReadOnly Property AbsolutePressure As Pair
            Get
                Dim ret As New Pair()
                ' First is psi, converted on each read; Second is the stored megapascal value
                ' unchanged.
                ret.First = EngineeringUtil.ConvertPressure(_absolutePressureMPa, PressureUnits.MPa, PressureUnits.Psi)
                ret.Second = _absolutePressureMPa
                Return ret
            End Get
        End Property


        Public ReadOnly Property SpecificVolume As Pair
            Get
                ' The cached pair from the constructor is used when its First value is positive;
                ' otherwise the volume is recomputed through the region getter on every read.
                ' First is in cubic feet per pound and Second in cubic metres per kilogram.
                If _specificVolume.First > 0 Then
                    Return _specificVolume
                Else
                    Return GetSpecificVolume(_tempK, _absolutePressureMPa, Me.ThermodynamicRegion)
                End If

            End Get
        End Property

        Public ReadOnly Property Density As Pair
            Get
                ' Same caching rule as SpecificVolume; First is pounds per cubic foot and Second
                ' kilograms per cubic metre.
                If _density.First > 0 Then
                    Return _density
                Else
                    Return GetDensity(_tempK, _absolutePressureMPa, ThermodynamicRegion)
                End If

            End Get
        End Property


#End Region

#Region "Private Properties"

        ''' <summary>
        ''' Retrieves values of the thermodynamic coefficients
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Private Shared Sub InitializeThermodynamicCoefficients(tdRegion As ThermodynamicRegions)

            ' initialize the default values

            'declare the coefficient lists
            I = New List(Of Integer)
            ' New lists are built on every call, so one region's entries never mix with another's;
            ' an Unknown region leaves all three empty, and the index-0 loops then run zero times.
            J = New List(Of Integer)
            n = New List(Of Double)
            ' I, J and n are parallel lists read at the same index k, with I.Count driving every
            ' loop; each case must add the same number of entries to all three, or a shorter list
            ' is indexed past its end.
            Select Case tdRegion
                ' 34 entries in each list.
                Case ThermodynamicRegions.Region1
                    'retrieve the appropriate coefficients

                    'Region 1
                    'I Coefficients
                    I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2)
                    I.Add(3) : I.Add(3) : I.Add(3) : I.Add(4) : I.Add(4) : I.Add(4) : I.Add(5) : I.Add(8) : I.Add(8) : I.Add(21) : I.Add(23) : I.Add(29) : I.Add(30) : I.Add(31) : I.Add(32)
                    'J Coefficients
                    J.Add(-2) : J.Add(-1) : J.Add(0) : J.Add(1) : J.Add(2) : J.Add(3) : J.Add(4) : J.Add(5) : J.Add(-9) : J.Add(-7) : J.Add(-1) : J.Add(0) : J.Add(1) : J.Add(3) : J.Add(-3) : J.Add(0) : J.Add(1) : J.Add(3) : J.Add(17) : J.Add(-4) : J.Add(0) : J.Add(6) : J.Add(-5) : J.Add(-2) : J.Add(10)
                    J.Add(-8) : J.Add(-11) : J.Add(-6) : J.Add(-29) : J.Add(-31) : J.Add(-38) : J.Add(-39) : J.Add(-40) : J.Add(-41)

                    'n Coefficients
                    n.Add(0.14632971213167) : n.Add(-0.84548187169114) : n.Add(-3.756360367204) : n.Add(3.3855169168385) : n.Add(-0.95791963387872) : n.Add(0.15772038513228) : n.Add(-0.016616417199501) : n.Add(0.00081214629983568) : n.Add(0.00028319080123804) : n.Add(-0.00060706301565874) : n.Add(-0.018990068218419) : n.Add(-0.032529748770505)
                    n.Add(-0.021841717175414) : n.Add(-5.283835796993E-05) : n.Add(-0.00047184321073267) : n.Add(-0.00030001780793026) : n.Add(4.7661393906987E-05) : n.Add(-4.4141845330846E-06) : n.Add(-7.2694996297594E-16) : n.Add(-3.1679644845054E-05) : n.Add(-2.8270797985312E-06)
                    n.Add(-8.5205128120103E-10) : n.Add(-2.2425281908E-06) : n.Add(-6.5171222895601E-07) : n.Add(-1.4341729937924E-13) : n.Add(-4.0516996860117E-07) : n.Add(-1.2734301741641E-09) : n.Add(-1.7424871230634E-10) : n.Add(-6.8762131295531E-19) : n.Add(1.4478307828521E-20)
                    n.Add(2.6335781662795E-23) : n.Add(-1.1947622640071E-23) : n.Add(1.8228094581404E-24) : n.Add(-9.3537087292458E-26)

                ' 43 entries in each list; GetSpecificVolume adds these terms to a separately
                ' handled 1/p term.
                Case ThermodynamicRegions.Region2
                    'I Coefficients
                    I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(4) : I.Add(4) : I.Add(4) : I.Add(5) : I.Add(6)
                    I.Add(6) : I.Add(6) : I.Add(7) : I.Add(7) : I.Add(7) : I.Add(8) : I.Add(8) : I.Add(9) : I.Add(10) : I.Add(10) : I.Add(10) : I.Add(16) : I.Add(16) : I.Add(18) : I.Add(20) : I.Add(20) : I.Add(20) : I.Add(21) : I.Add(22) : I.Add(23) : I.Add(24) : I.Add(24) : I.Add(24)

                    'J Coefficients
                    J.Add(0) : J.Add(1) : J.Add(2) : J.Add(3) : J.Add(6) : J.Add(1) : J.Add(2) : J.Add(4) : J.Add(7) : J.Add(36) : J.Add(0) : J.Add(1) : J.Add(3) : J.Add(6) : J.Add(35) : J.Add(1) : J.Add(2) : J.Add(3) : J.Add(7) : J.Add(3) : J.Add(16) : J.Add(35) : J.Add(0) : J.Add(11) : J.Add(25) : J.Add(8)
                    J.Add(36) : J.Add(13) : J.Add(4) : J.Add(10) : J.Add(14) : J.Add(29) : J.Add(50) : J.Add(57) : J.Add(20) : J.Add(35) : J.Add(48) : J.Add(21) : J.Add(53) : J.Add(39) : J.Add(26) : J.Add(40) : J.Add(58)

                    'n Coefficients
                    n.Add(-0.0017731742473213) : n.Add(-0.017834862292358) : n.Add(-0.045996013696365) : n.Add(-0.057581259083432) : n.Add(-0.05032527872793) : n.Add(-3.3032641670203E-05) : n.Add(-0.00018948987516315) : n.Add(-0.0039392777243355) : n.Add(-0.043797295650573) : n.Add(-2.6674547914087E-05)
                    n.Add(2.0481737692309E-08) : n.Add(4.3870667284435E-07) : n.Add(-3.227767723857E-05) : n.Add(-0.0015033924542148) : n.Add(-0.040668253562649) : n.Add(-7.8847309559367E-10) : n.Add(1.2790717852285E-08) : n.Add(4.8225372718507E-07) : n.Add(2.2922076337661E-06)
                    n.Add(-1.6714766451061E-11) : n.Add(-0.0021171472321355) : n.Add(-23.895741934104) : n.Add(-5.905956432427E-18) : n.Add(-1.2621808899101E-06) : n.Add(-0.038946842435739) : n.Add(1.1256211360459E-11) : n.Add(-8.2311340897998) : n.Add(1.9809712802088E-08) : n.Add(1.0406965210174E-19)
                    n.Add(-1.0234747095929E-13) : n.Add(-1.0018179379511E-09) : n.Add(-8.0882908646985E-11) : n.Add(0.10693031879409) : n.Add(-0.33662250574171) : n.Add(8.9185845355421E-25) : n.Add(3.0629316876232E-13) : n.Add(-4.2002467698208E-06)
                    n.Add(-5.9056029685639E-26) : n.Add(3.7826947613457E-06) : n.Add(-1.2768608934681E-15) : n.Add(7.3087610595061E-29) : n.Add(5.5414715350778E-17) : n.Add(-9.436970724121E-07)

                ' 40 entries in each list. n(0) is applied on its own as n(0)/pseudoVolume and the
                ' pressure sums start at index 1, so I(0) and J(0) are never read.
                Case ThermodynamicRegions.Region3
                    'I Coefficients
                    I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(4) : I.Add(4) : I.Add(4) : I.Add(4) : I.Add(5) : I.Add(5) : I.Add(5) : I.Add(6)
                    I.Add(6) : I.Add(6) : I.Add(7) : I.Add(8) : I.Add(9) : I.Add(9) : I.Add(10) : I.Add(10) : I.Add(11)

                    'J Coefficients
                    J.Add(0) : J.Add(0) : J.Add(1) : J.Add(2) : J.Add(7) : J.Add(10) : J.Add(12) : J.Add(23) : J.Add(2) : J.Add(6) : J.Add(15) : J.Add(17) : J.Add(0) : J.Add(2) : J.Add(6) : J.Add(7) : J.Add(22) : J.Add(26) : J.Add(0) : J.Add(2) : J.Add(4) : J.Add(16) : J.Add(26) : J.Add(0) : J.Add(2)
                    J.Add(4) : J.Add(26) : J.Add(1) : J.Add(3) : J.Add(26) : J.Add(0) : J.Add(2) : J.Add(26) : J.Add(2) : J.Add(26) : J.Add(2) : J.Add(26) : J.Add(0) : J.Add(1) : J.Add(26)

                    'n Coefficients
                    n.Add(1.0658070028513) : n.Add(-15.732845290239) : n.Add(20.944396974307) : n.Add(-7.6867707878716) : n.Add(2.6185947787954) : n.Add(-2.808078114862) : n.Add(1.2053369696517) : n.Add(-0.0084566812812502) : n.Add(-1.2654315477714) : n.Add(-1.1524407806681) : n.Add(0.88521043984318) : n.Add(-0.64207765181607) : n.Add(0.38493460186671) : n.Add(-0.85214708824206) : n.Add(4.8972281541877)
                    n.Add(-3.0502617256965) : n.Add(0.039420536879154) : n.Add(0.12558408424308) : n.Add(-0.2799932969871) : n.Add(1.389979956946) : n.Add(-2.018991502357) : n.Add(-0.0082147637173963)
                    n.Add(-0.47596035734923) : n.Add(0.0439840744735) : n.Add(-0.44476435428739) : n.Add(0.90572070719733) : n.Add(0.70522450087967) : n.Add(0.10770512626332) : n.Add(-0.32913623258954) : n.Add(-0.50871062041158) : n.Add(-0.022175400873096)
                    n.Add(0.094260751665092) : n.Add(0.16436278447961) : n.Add(-0.013503372241348) : n.Add(-0.014834345352472) : n.Add(0.00057922953628084) : n.Add(0.0032308904703711) : n.Add(8.0964802996215E-05) : n.Add(-0.00016557679795037) : n.Add(-4.4923899061815E-05)

                ' 5 entries in each list; as in Region2, the sum is added to a separate 1/p term.
                Case ThermodynamicRegions.Region5
                    'I Coefficients
                    I.Add(1) : I.Add(1) : I.Add(1) : I.Add(2) : I.Add(3)
                    'J Coefficients
                    J.Add(0) : J.Add(1) : J.Add(3) : J.Add(9) : J.Add(3)
                    'n Coefficients
                    n.Add(-0.00012563183589592) : n.Add(0.0021774678714571) : n.Add(-0.004594282089991) : n.Add(-3.9724828359569E-06) : n.Add(1.2919228289784E-07)
            End Select

        End Sub

#End Region

#Region "utility methods"


        ''' <summary>
        ''' Values match the region numbers, and Unknown is 0 so it converts to False in the
        ''' ThermodynamicRegion getter; no member stands for 4, so a state exactly on the saturation
        ''' curve ends up as Region2.
        ''' </summary>
        Public Enum ThermodynamicRegions
            Unknown = 0
            Region1 = 1
            Region2 = 2
            Region3 = 3
            Region5 = 5
        End Enum

        ''' <summary>
        ''' Gets the thermodynamic region based on temperature and pressure
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ThermodynamicRegion As ThermodynamicRegions
            Get
                ' A nonzero region converts to True and is returned from the cache; Unknown is 0,
                ' converts to False and forces a fresh lookup on every read.
                If _tdRegion Then Return _tdRegion
                Return GetThermodynamicRegion(_tempK, _absolutePressureMPa)
            End Get
        End Property

        ''' <summary>
        ''' Calculates the temperature on the saturation curve for a given pressure
        ''' </summary>
        ''' <param name="tempK">Temperature in kelvin</param>
        ''' <returns>Temperature on saturation curve</returns>
        ''' <remarks></remarks>
        Public Shared Function GetSaturationTempR2_R3Boundary(ByVal tempK As Double) As Decimal
            ' Evaluates the boundary pressure at the given temperature and then inverts the same
            ' quadratic. Above 14 MPa the result therefore comes back near the input: 623.15 K
            ' gives about 16.53 MPa, whose inverse is again about 623.15 K.
            Dim pStar As Decimal = GetSaturationPressureAlongR2_R3Boundary(tempK)
            Dim p As Double : p = pStar
            ' The offset 13.9188 is below 14, so the square-root argument stays positive in this
            ' branch; otherwise a fixed 273.5 is returned.
            If p > 14 Then
                Return 572.54459862746 + ((p - 13.91883977887) / 0.0010192970039326) ^ 0.5
            Else
                Return 273.5
            End If
        End Function

        Public Shared Function GetSaturationPressureAlongR2_R3Boundary(ByVal tempK As Double) As Decimal
            ' Quadratic in kelvin returning megapascals; 623.15 K gives about 16.53 MPa and 650 K
            ' about 20.03 MPa.
            Return 348.05185628969 - (1.1671859879975 * tempK) + (0.0010192970039326 * tempK ^ 2)
        End Function

        ''' <summary>
        ''' Evaluates the saturation pressure
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetSaturationPressureAlongR1_R2Boundary(ByVal tempK As Double) As Double
            ' Saturation pressure in megapascals. A, B and C are quadratics in Theta, the pressure
            ' is a root of the quadratic they define, and that root is raised to the fourth power.
            ' At 373.15 K the result is about 0.1014 MPa, and at 273.15 K about 0.0006 MPa.
            Dim aTerm As Double = A(tempK)
            Dim bTerm As Double = B(tempK)
            Dim cTerm As Double = C(tempK)

            ' The root is written as 2C over (-B + sqrt(B^2 - 4AC)), an algebraically equivalent
            ' form of the quadratic formula.
            Return (2 * cTerm / (-bTerm + ((bTerm ^ 2 - 4 * aTerm * cTerm) ^ 0.5))) ^ 4
        End Function

        ''' <summary>
        ''' Gets A-term in IAPWS conversion equation forward regressions
        ''' </summary>
        ''' <param name="tempK"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property A(ByVal tempK As Double) As Decimal
            Get

                ' Theta is recomputed for each term rather than stored, and the Decimal results
                ' are widened back to Double by the caller.
                Return (Theta(tempK) ^ 2) + (1167.052 * Theta(tempK)) - 724213.167

            End Get
        End Property

        Public Shared ReadOnly Property B(ByVal tempK As Double) As Decimal
            Get

                Return (-17.074 * Theta(tempK) ^ 2) + (12020.825 * Theta(tempK)) - 3232555.032

            End Get
        End Property

        Public Shared ReadOnly Property C(ByVal tempK As Double) As Decimal
            Get

                Return (14.915 * Theta(tempK) ^ 2) + (-4823.266 * Theta(tempK)) + 405113.405

            End Get
        End Property

        Public Shared ReadOnly Property Theta(ByVal tempK As Double) As Decimal
            Get

                ' Shifts the temperature by -0.239/(T - 650.175). At 373.15 K that adds about
                ' 0.00086 K, and the shift grows without bound as T approaches 650.175 K.
                Return tempK + (-0.239 / (tempK - 650.175))

            End Get
        End Property


        ''' <summary>
        ''' Gets the thermodynamic region for the given temperature and pressure parameters
        ''' </summary>
        ''' <param name="tempK">Temperature in kelvin</param>
        ''' <param name="absolutePressureMPa">Absolute pressure in megapascals</param>
        ''' <returns>Thermodynamic region</returns>
        ''' <remarks></remarks>
        Public Shared Function GetThermodynamicRegion(tempK As Double, ByVal absolutePressureMPa As Double) As ThermodynamicRegions

            ' The Region1 test checks the temperature before its boundary function runs, while And
            ' in the Region3 test evaluates every operand. The tests run in order and the first
            ' match wins.
            If tempK < 623.15 AndAlso absolutePressureMPa > GetSaturationPressureAlongR1_R2Boundary(tempK) Then Return ThermodynamicRegions.Region1
            ' Region3 needs at least 623.15 K and a pressure above the quadratic boundary, which
            ' is about 20.03 MPa at 650 K. The first condition compares the temperature with the
            ' inverse of that same boundary, which returns about the input temperature.
            If tempK <= GetSaturationTempR2_R3Boundary(tempK) And tempK >= 623.15 And absolutePressureMPa > GetSaturationPressureAlongR2_R3Boundary(tempK) Then Return ThermodynamicRegions.Region3
            ' Region5 covers only pressures below 10 MPa between 1073.15 K and 2273.15 K.
            If absolutePressureMPa < 10 And tempK > 1073.15 And tempK <= 2273.15 Then Return ThermodynamicRegions.Region5
            ' Every remaining state at or below 1073.15 K lands here. For example, 400 K at 0.1
            ' MPa is below the roughly 0.246 MPa saturation pressure, so it fails the Region1 test
            ' and becomes Region2.
            If tempK <= 1073.15 Then Return ThermodynamicRegions.Region2
            ' Above 2273.15 K, or above 1073.15 K at 10 MPa or more, no region applies, and
            ' GetSpecificVolume then returns an empty Pair.
            Return ThermodynamicRegions.Unknown
        End Function

#End Region

#Region "Thermodynamic Properties"


        'temperature in kelvin
        Private _tempK As Double

        'absolute pressure in megapascals
        Private _absolutePressureMPa As Double


        'thermodynamic properties
        Private _specificVolume As Pair
        ''' <summary>
        ''' Filled from the reciprocals of the cached specific volume, so both values stay unset
        ''' whenever that volume is not positive.
        ''' </summary>
        Private _density As Pair


        ''' <summary>
        ''' Stays Unknown until CalculateThermodynamicProperties stores the looked-up region.
        ''' </summary>
        Private _tdRegion As ThermodynamicRegions
        ''' <summary>
        ''' R in kJ/(kg*K) times kelvin, divided by megapascals, gives thousandths of a cubic metre
        ''' per kilogram, which is why each volume formula ends with / 1000.
        ''' </summary>
        Private Const R As Double = 0.461526# '(kJ)/(kg*K)
        ''' <summary>
        ''' I, J and n are per thread. GetSpecificVolume, and so GetDensity, loads them for the
        ''' region it is given before reading them, so concurrent callers do not share a load.
        ''' </summary>
        <ThreadStatic> Private Shared I, J As List(Of Integer)
        <ThreadStatic> Private Shared n As List(Of Double)


        ''' <summary>
        ''' GetSpecificVolume loads the coefficients of the region stored here.
        ''' </summary>
        Private Sub CalculateThermodynamicProperties()

            ' The region is cached first because GetSpecificVolume needs it to choose both the
            ' coefficient set and the formula.
            _tdRegion = GetThermodynamicRegion(_tempK, _absolutePressureMPa)

            _specificVolume = GetSpecificVolume(_tempK, _absolutePressureMPa, _tdRegion)

            ' Each unit of density is the reciprocal of the matching volume: 1/(ft³/lb) gives
            ' lb/ft³ and 1/(m³/kg) gives kg/m³. The positive check keeps an unset or zero volume
            ' out of the division.
            If _specificVolume.First > 0 Then
                'calculate density
                _density.First = 1 / _specificVolume.First
                _density.Second = 1 / _specificVolume.Second
            End If

        End Sub


        ''' <summary>
        ''' For the given region, reloads this thread's I, J and n and evaluates a sum of
        ''' n·I·(pressure term)^(I-1)·(temperature term)^J scaled by R·T. Region3 instead searches
        ''' for the density whose computed pressure reaches the target.
        ''' </summary>
        Public Shared Function GetSpecificVolume(ByVal tempK As Double, ByVal absolutePressureMPa As Double, ByVal thermodynamicRegion As ThermodynamicRegions) As Pair
            ' Accumulated as Decimal; when no case matches it stays 0 and the returned Pair is
            ' left empty.
            Dim specificVolume As Decimal = 0 '(m^3)/kg
            Dim ret As New Pair()
            Dim k As Integer

            'initialize the coefficients
            InitializeThermodynamicCoefficients(thermodynamicRegion)

            Select Case thermodynamicRegion
                Case ThermodynamicRegions.Region1
                    'specific volume
                    Dim dimlessSpecificVolume As Double = 0
                    ' Pressure enters as 7.1 - p/16.53 and temperature as 1386/T - 1.222, and
                    ' terms with I = 0 vanish because each is multiplied by I. At 273.15 K and 0.1
                    ' MPa the two bases are about 7.094 and 3.852.
                    For k = 0 To I.Count - 1  'v_star
                        ' Each term is subtracted, so the variable accumulates the negated sum.
                        dimlessSpecificVolume = dimlessSpecificVolume - (n(k) * I(k)) * ((7.1 - absolutePressureMPa / 16.53) ^ (I(k) - 1)) * ((1386 / tempK - 1.222) ^ J(k))
                    Next
                    ' Scales by R·T/16.53, using the same 16.53 that divides the pressure above,
                    ' then divides by 1000 for m³/kg.
                    specificVolume = ((R * tempK) / 16.53) * dimlessSpecificVolume / 1000 '(m^3)/kg

                Case ThermodynamicRegions.Region2
                    'specific volume
                    Dim dimlessSpecificVolume As Double = 0
                    For k = 0 To I.Count - 1  'v_star
                        ' Pressure is used directly, and temperature enters as 540/T - 0.5.
                        dimlessSpecificVolume = dimlessSpecificVolume + (n(k) * I(k) * (absolutePressureMPa ^ (I(k) - 1)) * ((540 / tempK - 0.5) ^ J(k)))
                    Next
                    ' The 1/p term is added outside the sum. As pressure falls it dominates the
                    ' bounded sum terms, so the result approaches R·T/p/1000.
                    specificVolume = (R * tempK * (dimlessSpecificVolume + (1 / absolutePressureMPa))) / 1000 '(m^3)/kg


                Case ThermodynamicRegions.Region3
                    'specific volume
                    'approximate solution (within 0.05%) is presented (does not use any iteration procedures)
                    'from D-Avgerinos and Kalitzin "A Fast PC Algoritm for computing the
                    'thermodynamic properties of Ordinary Water and Steam"
                    'Could not validate, however.  Using an iterative solution provided here
                    Dim pseudoVolume As Double = 0.001 'm^3 - initial pseudo volume (water is much more dense than steam)
                    ' The final 1/(322 * pseudoVolume) shows this value acts as a ratio to 322
                    ' kg/m³, so the default start of 0.001 is 0.322 kg/m³, a vapour-like density.
                    Dim pseudoVolDelta As Double = 0.001 'm^3
                    ' Below the critical temperature a pressure above saturation means liquid. Its
                    ' search starts at x = 1, the critical density, past the vapor branch of the
                    ' isotherm, which also reaches pressures a little above saturation.
                    If tempK < 647.096 AndAlso absolutePressureMPa > GetSaturationPressureAlongR1_R2Boundary(tempK) Then pseudoVolume = 1

                    ' n(0) is applied here on its own, which is why the sums below start at index
                    ' 1.
                    Dim pseudoVolReducedDensity As Decimal = n(0) / pseudoVolume

                    Dim pseudoVolpseudoFunc As Double = 0
                    Dim pseudoPressure As Decimal
                    For k = 1 To I.Count - 1  'phi_star_delta
                        ' Temperature enters as 647.096/T.
                        pseudoVolpseudoFunc = pseudoVolpseudoFunc + n(k) * I(k) * (pseudoVolume ^ (I(k) - 1)) * ((647.096 / tempK) ^ J(k))
                    Next
                    ' Pressure in megapascals from pseudoVolume² · 322 · R · T times the sum; the
                    ' /1000 turns kilopascals into megapascals.
                    pseudoPressure = ((pseudoVolume ^ 2 * tempK * R * (pseudoVolpseudoFunc + pseudoVolReducedDensity) * 322 / 1000)) 'D-Avgerinos and Kalitzin #6

                    'iterate for pseudovolume: iterate until pseudo pressure converges to absolute pressure
                    Do While pseudoPressure < absolutePressureMPa
                        'iterate for pseudo volume by small increments
                        If pseudoVolume > 1 Then pseudoVolDelta = 0.002


                        ' Steps upward until the computed pressure first reaches the target. Each
                        ' step is 0.001 in the ratio, or 0.002 once it passes 1, which is 0.322 or
                        ' 0.644 kg/m³ and bounds the resolution of the result.
                        pseudoVolume = pseudoVolume + pseudoVolDelta
                        ' Caps the search at a ratio of 10000, so a pressure that is never reached
                        ' still ends the loop.
                        If pseudoVolume > 10000 Then
                            'max volume
                            'someone calculating a proper volume up here would have to be doing some awful calculations (800 psi, 1200f and up)
                            Exit Do
                        End If

                        ' The whole pressure is rebuilt at each new ratio, repeating the
                        ' evaluation done before the loop.
                        pseudoVolReducedDensity = n(0) / pseudoVolume
                        pseudoVolpseudoFunc = 0
                        For k = 1 To I.Count - 1  'phi_star_delta
                            pseudoVolpseudoFunc = pseudoVolpseudoFunc + n(k) * I(k) * (pseudoVolume ^ (I(k) - 1)) * ((647.096 / tempK) ^ J(k))
                        Next
                        ' Converting an out-of-range Double into the Decimal pseudoPressure
                        ' throws, and the catch ends the search at the current ratio instead of
                        ' failing the call.
                        Try
                            pseudoPressure = ((pseudoVolume ^ 2 * tempK * R * (pseudoVolpseudoFunc + pseudoVolReducedDensity) * 322 / 1000)) 'D-Avgerinos and Kalitzin #6

                        Catch ex As Exception

                            Exit Do
                        End Try

                    Loop
                    'post-iteration adjustment
                    pseudoVolume = pseudoVolume - pseudoVolDelta

                    ' When the loop ran at least once, stepping back leaves the last ratio whose
                    ' pressure stayed below the target. A ratio of 1, for example, gives 1/322,
                    ' about 0.003106 m³/kg.
                    specificVolume = 1 / (322 * pseudoVolume) '(m^3)/kg

                Case ThermodynamicRegions.Region5
                    'specific volume
                    Dim tmp As Decimal = 0
                    For k = 0 To I.Count - 1  'v_star phi_star
                        ' Uses pressure directly and temperature as 1000/T, summed in the same
                        ' shape as Region2.
                        tmp = tmp + (n(k) * I(k) * ((absolutePressureMPa ^ (I(k) - 1))) * ((1000 / tempK) ^ J(k)))
                    Next
                    ' Adds the 1/p term and scales by R·T/1000, as in Region2.
                    specificVolume = (R * tempK * (((1 / absolutePressureMPa) + tmp))) / 1000 '(m^3)/kg
            End Select

            ' A non-positive result, including the 0 left for an Unknown region, returns a Pair
            ' with neither value set.
            If specificVolume > 0 Then
                ret.Second = specificVolume
                'calculate density
                ret.First = 1 / ConvertDensity(1 / specificVolume, DensityUnits.KilogramPerCubicMeter, DensityUnits.PoundPerCubicFoot)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Recomputes the volume, takes 1/First for lb/ft³, and converts that value to kg/m³ for
        ''' Second rather than inverting the metric volume.
        ''' </summary>
        Public Shared Function GetDensity(ByVal tempK As Double, ByVal absolutePressureMPa As Double, ByVal thermodynamicRegion As ThermodynamicRegions) As Pair
            Dim ret As New Pair
            Dim sv = GetSpecificVolume(tempK, absolutePressureMPa, thermodynamicRegion)

            If sv.First > 0 Then
                'calculate density
                ret.First = 1 / sv.First
                ret.Second = ConvertDensity(CDbl(ret.First), DensityUnits.PoundPerCubicFoot, DensityUnits.KilogramPerCubicMeter)
            End If
            Return ret
        End Function


#End Region


#Region "Transport Properties"
        ' values for the calculation of viscosity
        Private _viscosity As Pair


        ''' <summary>
        ''' These lists are filled once, by InitializeTransportCoefficients from the shared
        ''' constructor, so Mu_0 and Mu_1 can be called before any instance exists.
        ''' </summary>
        Private Shared H_i As List(Of Double) = Nothing
        Private Shared H_ij As List(Of Double) = Nothing
        Private Shared i_i As List(Of Integer) = Nothing
        Private Shared j_i As List(Of Integer) = Nothing

        Shared Sub New()
            InitializeTransportCoefficients()
        End Sub

        Private Shared Sub InitializeTransportCoefficients()

            'initialize values
            H_i = New List(Of Double)
            ' Four coefficients for Mu_0, applied as H_i(k)/Theta^k for k = 0 to 3.
            H_i.Add(1)
            H_i.Add(0.978197)
            H_i.Add(0.579829)
            H_i.Add(-0.202354)

            ' i_i, j_i and H_ij are parallel lists of 19 entries each, read at the same index by
            ' Mu_1. Each index pairs a coefficient with the exponents applied to (1/Theta - 1) and
            ' (density ratio - 1).
            i_i = New List(Of Integer)
            j_i = New List(Of Integer)
            H_ij = New List(Of Double)

            'i
            i_i.Add(0) : i_i.Add(1) : i_i.Add(4) : i_i.Add(5)
            i_i.Add(0) : i_i.Add(1) : i_i.Add(2) : i_i.Add(3)
            i_i.Add(0) : i_i.Add(1) : i_i.Add(2)
            i_i.Add(0) : i_i.Add(1) : i_i.Add(2) : i_i.Add(3)
            i_i.Add(0) : i_i.Add(3)
            i_i.Add(1)
            i_i.Add(3)

            'j
            j_i.Add(0) : j_i.Add(0) : j_i.Add(0) : j_i.Add(0)
            j_i.Add(1) : j_i.Add(1) : j_i.Add(1) : j_i.Add(1)
            j_i.Add(2) : j_i.Add(2) : j_i.Add(2)
            j_i.Add(3) : j_i.Add(3) : j_i.Add(3) : j_i.Add(3)
            j_i.Add(4) : j_i.Add(4)
            j_i.Add(5)
            j_i.Add(6)

            'h_ij
            H_ij.Add(0.5132047) : H_ij.Add(0.3205656) : H_ij.Add(-0.7782567) : H_ij.Add(0.1885447)
            H_ij.Add(0.2151778) : H_ij.Add(0.7317883) : H_ij.Add(1.241044) : H_ij.Add(1.476783)
            H_ij.Add(-0.2818107) : H_ij.Add(-1.070786) : H_ij.Add(-1.263184)
            H_ij.Add(0.1778064) : H_ij.Add(0.460504) : H_ij.Add(0.2340379) : H_ij.Add(-0.4924179)
            H_ij.Add(-0.0417661)
            H_ij.Add(0.1600435)
            H_ij.Add(-0.01578386)
            H_ij.Add(-0.003629481)

        End Sub

        Public Sub CalculateTransportProperties()
            ' Reads the metric density, so CalculateThermodynamicProperties must run first to
            ' avoid a recalculation. An empty density becomes 0 through CDbl, leaving only the
            ' Mu_0 factor.
            _viscosity = Water.GetViscocity(_tempK, CDbl(Density.Second))

        End Sub


        ''' <summary>
        ''' Temperature-only factor: sqrt(Theta) divided by the sum of H_i/Theta^k. At 647.226 K
        ''' Theta is 1, the sum is 2.355672 and the result is about 0.4245.
        ''' </summary>
        Public Shared ReadOnly Property Mu_0(ByVal tempK As Double) As Decimal
            Get
                'mu(rho, T) = mu_0(T) * mu_1(T, rho) * mu_2(rho, T)
                'mu_2 = 1 for industrial purposes
                'see IAPWS formulation 2008

                Dim Theta As Decimal = tempK / 647.226#

                Dim Term1 As Double = 0
                For k As Integer = 0 To H_i.Count - 1
                    Term1 = Term1 + (H_i(k) / (Theta ^ k))
                Next

                Return (Theta ^ 0.5) / Term1
            End Get
        End Property

        ''' <summary>
        ''' Returns exp of the sum of ratio·H_ij·(1/Theta - 1)^i·(ratio - 1)^j, where the ratio is
        ''' density/317.763. Since every term is multiplied by the ratio, a density of 0 gives
        ''' exactly 1.
        ''' </summary>
        Public Shared ReadOnly Property Mu_1(ByVal tempK As Double, ByVal densityMetric As Double) As Decimal
            Get
                Dim Theta As Decimal = tempK / 647.226#
                Dim Density As Decimal = densityMetric / 317.763
                Dim Term1 As Double = 0
                For k As Integer = 0 To H_ij.Count - 1
                    Term1 = Term1 + (CDbl(Density) * H_ij(k) * ((1 / Theta - 1) ^ i_i(k)) * ((Density - 1) ^ j_i(k)))
                Next
                Return Math.Exp(Term1)
            End Get

        End Property

        Public Shared Function GetViscocity(ByVal tempK As Double, ByVal densityMetric As Double) As Pair
            Dim ret As New Pair()
            ' Second is in centipoise, as its conversion to lbf·s/ft² for First shows. At 647.226
            ' K and zero density this gives about 0.4245 × 0.055071 ≈ 0.02338 cP.
            ret.Second = Mu_0(tempK) * Mu_1(tempK, densityMetric) * 0.055070999999999995
            ret.First = ConvertViscosity(CDbl(ret.Second), ViscosityUnits.cP, ViscosityUnits.PoundForceSecondPerSquareFoot)
            Return ret
        End Function

        Public ReadOnly Property Viscosity As Pair
            Get
                ' Same caching rule as SpecificVolume: a non-positive cached First leads to a
                ' fresh calculation from the current metric density.
                If _viscosity.First > 0 Then
                    Return _viscosity
                Else
                    Return GetViscocity(_tempK, CDbl(Density.Second))
                End If

            End Get
        End Property


#End Region


        ''' <summary>
        ''' Default Constructor.  Provides default values for temp (273.15 K) and pressure (0.1 MPa)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' 0.1 MPa is well above the roughly 0.0006 MPa saturation pressure at 273.15 K, so the
            ' default state falls in Region1.
            Me.New(273.15, 0.1)

        End Sub

        ''' <summary>
        ''' Initializes the material and calculates its properties
        ''' </summary>
        ''' <param name="tempK">Temperature of the steam or water in kelvin</param>
        ''' <param name="absolutePressureMPA">Absolute pressure of the steam or water in megapascals</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal tempK As Double, ByVal absolutePressureMPA As Double)
            _tempK = tempK
            _absolutePressureMPa = absolutePressureMPA
            ' The Pair fields must exist before CalculateProperties runs, because the calculations
            ' assign to _density.First and the getters read First on each cached pair.
            _density = New Pair
            _specificVolume = New Pair
            _tdRegion = ThermodynamicRegions.Unknown
            _viscosity = New Pair


            CalculateProperties()
        End Sub



        Private Sub CalculateProperties()
            ' Thermodynamic properties come first because the transport step reads the cached
            ' density; in the other order it would trigger a separate density calculation.
            CalculateThermodynamicProperties()
            CalculateTransportProperties()
        End Sub

    End Class

End Namespace
