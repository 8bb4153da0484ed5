' Computes the specific volume and dynamic viscosity of water from absolute temperature and
' pressure, using the IAPWS-IF97 region equations. Each constructor lets the base class set the
' state and then calls CalculateThermodynamicProperties. That method picks a region from the
' boundary functions, then loads that region's coefficients into thread-static lists. Next it
' loads the viscosity coefficients and solves for specific volume. Last, it converts density and
' viscosity into imperial units and stores them. The shared calculation functions read the lists
' only, so on any thread the two Initialize methods must run before them.
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities


Namespace Core.Engineering.Substances.Fluids


    Public Class Water
        Inherits LANDAVEL.Apps.Common.Core.Engineering.Substances.Fluids.Fluid

#Region " Enums "
        ''' <summary>
        ''' Each member's numeric value equals its region number. There is no Region4 member, so no
        ''' input is classed as lying on the saturation line itself.
        ''' </summary>
        Public Enum ThermodynamicRegions As Integer
            Unknown = 0
            Region1 = 1
            Region2 = 2
            Region3 = 3
            Region5 = 5
        End Enum

#End Region

#Region " Constants "
        ''' <summary>
        ''' In kJ/(kg·K). With pressure in MPa, R·T/p comes out in kJ/(kg·MPa), which is 1e-3 m³/kg.
        ''' That is why every volume formula below divides by 1000.
        ''' </summary>
        Private Const SPECIFIC_GAS_CONSTANT As Decimal = 0.461526D  '(kJ/kg.K) 

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Delegates to New(True), so a parameterless Water is built the same way as New(True).
        ''' </summary>
        Public Sub New()
            MyClass.New(True)
        End Sub

        ''' <summary>
        ''' The base constructor runs first. The calculation then reads AbsoluteTemperature_Kelvin
        ''' and AbsolutePressure_MPa from the state it set.
        ''' </summary>
        Public Sub New(atSTP As Boolean)
            MyBase.New(atSTP)
            CalculateThermodynamicProperties()
        End Sub

        ''' <summary>
        ''' If either value is still Nothing after the base constructor,
        ''' CalculateThermodynamicProperties computes and stores nothing.
        ''' </summary>
        Public Sub New(absoluteTemperature As Nullable(Of Decimal),
                       absolutePressure As Nullable(Of Decimal))
            MyBase.New(absoluteTemperature, absolutePressure)
            CalculateThermodynamicProperties()
        End Sub


#End Region


#Region " Methods "

#Region "IAPWS Thermodynamic properties of water"
        ''' <summary>
        ''' I, J and n are parallel lists: one index gives one term's two exponents and its
        ''' coefficient. Each region's three lists must stay the same length (34, 43, 40 and 5
        ''' entries). They are per thread, so each holds the region its own thread loaded last and
        ''' concurrent instances do not rebuild each other's lists.
        ''' </summary>
        <ThreadStatic> Private Shared I As List(Of Integer)
        <ThreadStatic> Private Shared J As List(Of Integer)
        <ThreadStatic> Private Shared n As List(Of Double)

        ''' <summary>
        ''' Replaces all three lists with new ones on every call, so terms from a region loaded
        ''' earlier never carry over. For Unknown, no case matches and the lists stay empty.
        ''' </summary>
        Private Sub InitializeThermodynamicCoefficients(tdRegion As ThermodynamicRegions)
            I = New List(Of Integer)
            J = New List(Of Integer)
            n = New List(Of Double)

            Select Case tdRegion
                Case ThermodynamicRegions.Region1
                    '---------------------------------------
                    'Initialize thermodynamic coefficients
                    '---------------------------------------
                    'IAPWS IF97 Table 2 and Table 3 (Region 1)
                    I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1)
                    I.Add(1) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(4) : I.Add(4) : I.Add(4) : I.Add(5)
                    I.Add(8) : I.Add(8) : I.Add(21) : I.Add(23) : I.Add(29) : I.Add(30) : I.Add(31) : I.Add(32)
                    J.Add(-2) : J.Add(-1) : J.Add(0) : J.Add(1) : J.Add(2) : J.Add(3) : J.Add(4) : J.Add(5) : J.Add(-9) : J.Add(-7) : J.Add(-1) : J.Add(0) : J.Add(1) : J.Add(3)
                    J.Add(-3) : J.Add(0) : J.Add(1) : J.Add(3) : J.Add(17) : J.Add(-4) : J.Add(0) : J.Add(6) : J.Add(-5) : J.Add(-2) : J.Add(10) : J.Add(-8) : J.Add(-11)
                    J.Add(-6) : J.Add(-29) : J.Add(-31) : J.Add(-38) : J.Add(-39) : J.Add(-40) : J.Add(-41)
                    n.Add(0.14632971213167D) : n.Add(-0.84548187169114D) : n.Add(-3.756360367204D) : n.Add(3.3855169168385D) : n.Add(-0.95791963387872D)
                    n.Add(0.15772038513228D) : n.Add(-0.016616417199501D) : n.Add(0.00081214629983568D) : n.Add(0.00028319080123804D) : n.Add(-0.00060706301565874D)
                    n.Add(-0.018990068218419D) : n.Add(-0.032529748770505D) : n.Add(-0.021841717175414D) : n.Add(-5.283835796993E-05D) : n.Add(-0.00047184321073267D)
                    n.Add(-0.00030001780793026D) : n.Add(4.7661393906987E-05D) : n.Add(-4.4141845330846E-06D) : n.Add(-7.269499629759E-16D) : n.Add(-3.1679644845054E-05D)
                    n.Add(-2.8270797985312E-06D) : n.Add(-8.5205128120103E-10D) : n.Add(-2.2425281908E-06D) : n.Add(-6.5171222895601E-07D) : n.Add(-1.4341729937924E-13D)
                    n.Add(-4.0516996860117E-07D) : n.Add(-1.2734301741641E-09D) : n.Add(-1.7424871230634E-10D) : n.Add(-6.8762131295531E-19) : n.Add(1.4478307828521E-20)
                    n.Add(2.6335781662795E-23) : n.Add(-1.1947622640071E-23) : n.Add(1.8228094581404E-24) : n.Add(-9.3537087292458E-26)

                Case ThermodynamicRegions.Region2
                    'IAPWS IF97 Table 8 & Table 9 (Region 2)
                    I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2)
                    I.Add(3) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(4) : I.Add(4) : I.Add(4) : I.Add(5) : I.Add(6)
                    I.Add(6) : I.Add(6) : I.Add(7) : I.Add(7) : I.Add(7) : I.Add(8) : I.Add(8) : I.Add(9) : I.Add(10) : I.Add(10)
                    I.Add(10) : I.Add(16) : I.Add(16) : I.Add(18) : I.Add(20) : I.Add(20) : I.Add(20) : I.Add(21) : I.Add(22)
                    I.Add(23) : I.Add(24) : I.Add(24) : I.Add(24)
                    J.Add(0) : J.Add(1) : J.Add(2) : J.Add(3) : J.Add(6) : J.Add(1) : J.Add(2) : J.Add(4) : J.Add(7) : J.Add(36) : J.Add(0) : J.Add(1)
                    J.Add(3) : J.Add(6) : J.Add(35) : J.Add(1) : J.Add(2) : J.Add(3) : J.Add(7) : J.Add(3) : J.Add(16) : J.Add(35) : J.Add(0) : J.Add(11)
                    J.Add(25) : J.Add(8) : J.Add(36) : J.Add(13) : J.Add(4) : J.Add(10) : J.Add(14) : J.Add(29) : J.Add(50) : J.Add(57) : J.Add(20)
                    J.Add(35) : J.Add(48) : J.Add(21) : J.Add(53) : J.Add(39) : J.Add(26) : J.Add(40) : J.Add(58)
                    n.Add(-0.0017731742473213D) : n.Add(-0.017834862292358D) : n.Add(-0.045996013696365D) : n.Add(-0.057581259083432D) : n.Add(-0.05032527872793D)
                    n.Add(-3.3032641670203E-05D) : n.Add(-0.00018948987516315D) : n.Add(-0.0039392777243355D) : n.Add(-0.043797295650573D) : n.Add(-2.6674547914087E-05D)
                    n.Add(2.0481737692309E-08D) : n.Add(4.3870667284435E-07D) : n.Add(-3.227767723857E-05D) : n.Add(-0.0015033924542148D) : n.Add(-0.040668253562649D)
                    n.Add(-7.8847309559367E-10D) : n.Add(1.2790717852285E-08D) : n.Add(4.8225372718507E-07D) : n.Add(2.2922076337661E-06D) : n.Add(-1.6714766451061E-11D)
                    n.Add(-0.0021171472321355D) : n.Add(-23.895741934104D) : n.Add(-5.905956432427E-18) : n.Add(-1.2621808899101E-06D) : n.Add(-0.038946842435739D)
                    n.Add(1.1256211360459E-11D) : n.Add(-8.2311340897998D) : n.Add(1.9809712802088E-08D) : n.Add(1.0406965210174E-19) : n.Add(-1.0234747095929E-13D)
                    n.Add(-1.0018179379511E-09D) : n.Add(-8.0882908646985E-11D) : n.Add(0.10693031879409D) : n.Add(-0.33662250574171D) : n.Add(8.9185845355421E-25)
                    n.Add(3.0629316876232E-13D) : n.Add(-4.2002467698208E-06D) : n.Add(-5.9056029685639E-26) : n.Add(3.7826947613457E-06D) : n.Add(-1.2768608934681E-15D)
                    n.Add(7.3087610595061E-29) : n.Add(5.54147153508E-17D) : n.Add(-9.436970724121E-07D)

                Case ThermodynamicRegions.Region3
                    'IAPWS IF97 Table 25 & Table 26 (Region 3)
                    I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(0) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(1) : I.Add(2) : I.Add(2)
                    I.Add(2) : I.Add(2) : I.Add(2) : I.Add(2) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(3) : I.Add(4) : I.Add(4) : I.Add(4) : I.Add(4) : I.Add(5)
                    I.Add(5) : I.Add(5) : I.Add(6) : I.Add(6) : I.Add(6) : I.Add(7) : I.Add(8) : I.Add(9) : I.Add(9) : I.Add(10) : I.Add(10) : I.Add(11)
                    J.Add(0) : J.Add(0) : J.Add(1) : J.Add(2) : J.Add(7) : J.Add(10) : J.Add(12) : J.Add(23) : J.Add(2) : J.Add(6) : J.Add(15) : J.Add(17) : J.Add(0) : J.Add(2)
                    J.Add(6) : J.Add(7) : J.Add(22) : J.Add(26) : J.Add(0) : J.Add(2) : J.Add(4) : J.Add(16) : J.Add(26) : J.Add(0) : J.Add(2) : J.Add(4) : J.Add(26)
                    J.Add(1) : J.Add(3) : J.Add(26) : J.Add(0) : J.Add(2) : J.Add(26) : J.Add(2) : J.Add(26) : J.Add(2) : J.Add(26) : J.Add(0) : J.Add(1) : J.Add(26)
                    n.Add(1.0658070028513D) : n.Add(-15.732845290239D) : n.Add(20.944396974307D) : n.Add(-7.6867707878716D) : n.Add(2.6185947787954D)
                    n.Add(-2.808078114862D) : n.Add(1.2053369696517D) : n.Add(-0.0084566812812502D) : n.Add(-1.2654315477714D) : n.Add(-1.1524407806681D)
                    n.Add(0.88521043984318D) : n.Add(-0.64207765181607D) : n.Add(0.38493460186671D) : n.Add(-0.85214708824206D) : n.Add(4.8972281541877D)
                    n.Add(-3.0502617256965D) : n.Add(0.039420536879154D) : n.Add(0.12558408424308D) : n.Add(-0.2799932969871D) : n.Add(1.389979956946D)
                    n.Add(-2.018991502357D) : n.Add(-0.0082147637173963D) : n.Add(-0.47596035734923D) : n.Add(0.0439840744735D) : n.Add(-0.44476435428739D)
                    n.Add(0.90572070719733D) : n.Add(0.70522450087967D) : n.Add(0.10770512626332D) : n.Add(-0.32913623258954D) : n.Add(-0.50871062041158D)
                    n.Add(-0.022175400873096D) : n.Add(0.094260751665092D) : n.Add(0.16436278447961D) : n.Add(-0.013503372241348D) : n.Add(-0.014834345352472D)
                    n.Add(0.00057922953628084D) : n.Add(0.0032308904703711D) : n.Add(8.0964802996215E-05D) : n.Add(-0.00016557679795037D) : n.Add(-4.4923899061815E-05D)

                Case ThermodynamicRegions.Region5
                    'Table 41 & Table 42 (Region 5)
                    I.Add(1) : I.Add(1) : I.Add(1) : I.Add(2) : I.Add(3)
                    J.Add(0) : J.Add(1) : J.Add(3) : J.Add(9) : J.Add(3)
                    n.Add(-0.00012563183589592D) : n.Add(0.0021774678714571D) : n.Add(-0.004594282089991) : n.Add(-3.9724828359569E-06D) : n.Add(1.2919228289784E-07D)
            End Select
        End Sub

        ''' <summary>
        ''' Maps tempK to a pressure on the R2/R3 boundary and, when it exceeds 14 MPa, maps that
        ''' pressure back with the inverse of the quadratic. For example, 623.15 K gives about 16.53
        ''' MPa, which maps back to roughly 623.2 K. At or below 14 MPa it returns the fixed 273.5.
        ''' </summary>
        Private Shared Function GetSaturationTempR2_R3Boundary(tempK As Decimal) As Decimal
            Dim sp_MPa = GetSaturationPressureAlongR2_R3Boundary(tempK)
            If (sp_MPa > 14) Then
                Return 572.54459862746 + ((sp_MPa - 13.91883977887) / 0.0010192970039326) ^ 0.5
            Else
                Return 273.5D
            End If
        End Function

        ''' <summary>
        ''' Quadratic in temperature, result in MPa. Worked example: at 623.15 K it gives 348.052 −
        ''' 727.327 + 395.809 ≈ 16.53 MPa.
        ''' </summary>
        Private Shared Function GetSaturationPressureAlongR2_R3Boundary(tempK As Decimal) As Decimal
            Return 348.05185628969 - 1.1671859879975 * tempK + 0.0010192970039326 * tempK ^ 2
        End Function

        ''' <summary>
        ''' Solves the quadratic A·x² + B·x + C = 0 with θ = get_Theta(tempK) and raises the root to
        ''' the fourth power. At 373.15 K this gives A ≈ −149485, B ≈ −1124384 and C ≈ 682096, so
        ''' (2C/(−B+√(B²−4AC)))⁴ ≈ 0.564⁴ ≈ 0.101 MPa.
        ''' </summary>
        Private Shared Function GetSaturationPressureAlongR1_R2Boundary(tempK As Decimal) As Decimal
            Dim A = get_A(tempK)
            Dim B = get_B(tempK)
            Dim C = get_C(tempK)
            Return ((2 * C / (-B + (B ^ 2 - 4 * A * C) ^ 0.5)) ^ 4)
        End Function

        ''' <summary>
        ''' A, B and C each recompute θ twice from tempK rather than sharing one value.
        ''' </summary>
        Private Shared Function get_A(tempK As Decimal) As Decimal
            Return (get_Theta(tempK) ^ 2 + 1167.052D * get_Theta(tempK) - 724213.167D)
        End Function

        Private Shared Function get_B(tempK As Decimal) As Decimal
            Return (-17.074D * get_Theta(tempK) ^ 2 + 12020.825D * get_Theta(tempK) - 3232555.03D)
        End Function

        Private Shared Function get_C(tempK As Decimal) As Decimal
            Return (14.915D * get_Theta(tempK) ^ 2 - 4823.266D * get_Theta(tempK) + 405113.405D)
        End Function

        ''' <summary>
        ''' Shifts tempK by a small term. Near 373 K that term is under 0.001 K, but it grows as
        ''' tempK nears 650.175.
        ''' </summary>
        Private Shared Function get_Theta(tempK As Decimal) As Decimal
            Return (tempK + (-0.239 / (tempK - 650.175)))
        End Function

        ''' <summary>
        ''' Checks run in order and the first match wins. The Region 1 check uses AndAlso, so the
        ''' R1/R2 saturation pressure is only computed below 623.15 K; the other boundary
        ''' functions run for every temperature.
        ''' </summary>
        Private Shared Function GetThermodynamicRegion(tempK As Decimal, absolutePressureMPa As Decimal) As ThermodynamicRegions
            ' Worked example: at 300 K and 0.101325 MPa, tempK is below 623.15 and the saturation
            ' pressure is about 0.0035 MPa, so the result is Region1. At 400 K and 0.1 MPa the
            ' saturation pressure is about 0.25 MPa, so this check fails and the input falls
            ' through to Region2.
            If (tempK < 273.15 + 350.0) AndAlso
               (absolutePressureMPa > GetSaturationPressureAlongR1_R2Boundary(tempK)) Then
                Return ThermodynamicRegions.Region1
            ElseIf (tempK <= GetSaturationTempR2_R3Boundary(tempK)) And
               (tempK >= 273.15 + 350.0) And
               (absolutePressureMPa > GetSaturationPressureAlongR2_R3Boundary(tempK)) Then
                Return ThermodynamicRegions.Region3
            ElseIf (absolutePressureMPa < 10.0D) And
               (tempK > 800.0 + 273.15) And
               (tempK <= 2000.0 + 273.15) Then
                Return ThermodynamicRegions.Region5
            ElseIf (tempK <= 800.0 + 273.15) Then
                Return ThermodynamicRegions.Region2
            End If
            Return ThermodynamicRegions.Unknown
        End Function

        Private Sub CalculateThermodynamicProperties()
            Dim tempK = Me.AbsoluteTemperature_Kelvin
            Dim absolutePressure_MPa = Me.AbsolutePressure_MPa
            If (tempK IsNot Nothing) And (absolutePressure_MPa IsNot Nothing) Then
                Dim thermodynamicRegion = GetThermodynamicRegion(tempK, absolutePressure_MPa)
                ' Must run before GetSpecificVolume, whose sums read I, J and n as this thread
                ' last loaded them.
                InitializeThermodynamicCoefficients(thermodynamicRegion)
                ' Fills the viscosity lists that get_Mu_0 and get_Mu_1 read on this thread.
                InitializeTransportCoefficients()
                Dim specificVolume_m3PerKg = GetSpecificVolume(tempK, absolutePressure_MPa, thermodynamicRegion)
                ' Nothing here means the region was Unknown, so SpecificVolume and Viscosity keep
                ' whatever values they had.
                If (specificVolume_m3PerKg IsNot Nothing) Then
                    ' Density in kg/m³ is kept in metric because the viscosity functions expect it
                    ' that way.
                    Dim density_Kg_m3 = 1 / specificVolume_m3PerKg
                    ' Converts the density to lb/ft³ and takes the reciprocal, so SpecificVolume
                    ' is stored in ft³/lb.
                    Me.SpecificVolume = 1 / EngineeringUtil.ConvertDensity(density_Kg_m3,
                                                                               EngineeringUtil.DensityUnits.KilogramPerCubicMeter,
                                                                               EngineeringUtil.DensityUnits.PoundPerCubicFoot)
                    ' GetViscocity returns cP, which is converted here to lbf·s/ft².
                    Me.Viscosity = EngineeringUtil.ConvertViscosity(GetViscocity(tempK, density_Kg_m3),
                                                                EngineeringUtil.ViscosityUnits.cP,
                                                                EngineeringUtil.ViscosityUnits.PoundForceSecondPerSquareFoot)

                End If

            End If
        End Sub

        Private Shared Function GetSpecificVolume(tempK As Decimal,
                                                  absolutePressureMPa As Decimal,
                                                  thermodynamicRegion As ThermodynamicRegions) As Nullable(Of Decimal)
            ' Working the region out again from the same inputs gives the same answer. An Unknown
            ' passed by CalculateThermodynamicProperties therefore stays Unknown, no case below
            ' matches, and Nothing is returned.
            If (thermodynamicRegion = ThermodynamicRegions.Unknown) Then
                thermodynamicRegion = GetThermodynamicRegion(tempK, absolutePressureMPa)
            End If

            Dim result As Nullable(Of Decimal)
            Select Case thermodynamicRegion
                Case ThermodynamicRegions.Region1 'IAPWS IF97 Table 3 (Region 1)
                    Dim sum As Decimal
                    ' Each term uses π = p/16.53 and τ = 1386/T. The sum is subtracted, so sum
                    ' holds the negative of the pressure derivative.
                    For index = 0 To I.Count - 1
                        sum -= n(index) * I(index) * (7.1 - (absolutePressureMPa / 16.53)) ^ (I(index) - 1) * (1386.0D / tempK - 1.222) ^ J(index)
                    Next
                    ' Because π/p equals 1/16.53, R·T·π·γπ/p reduces to R·T·sum/16.53. The /1000
                    ' turns kJ/(kg·MPa) into m³/kg.
                    result = SPECIFIC_GAS_CONSTANT * tempK / 16.53 * sum / 1000
                Case ThermodynamicRegions.Region2 'IAPWS IF97 Table 10 (Region 2)
                    Dim sum As Decimal
                    For index = 0 To I.Count - 1
                        ' The reducing pressure here is 1 MPa, so the pressure enters the sum
                        ' unscaled and τ = 540/T.
                        sum += n(index) * I(index) * (absolutePressureMPa) ^ (I(index) - 1) * (540.0D / tempK - 0.5) ^ J(index)
                    Next
                    ' The 1/p term is the ideal-gas part of the volume, and sum is the residual
                    ' part.
                    result = SPECIFIC_GAS_CONSTANT * tempK * (sum + 1 / absolutePressureMPa) / 1000
                Case ThermodynamicRegions.Region3 'IAPWS IF97 Table 32 (Region 3)
                    Dim reducedDensity As Decimal
                    Dim reducedDensityStep As Decimal
                    ' Vapor-side and supercritical searches start from δ = 0.001, the low-density
                    ' end, and climb from there.
                    reducedDensity = 0.001D
                    reducedDensityStep = 0.001D
                    ' Below the critical temperature a pressure above saturation means liquid. Its
                    ' search starts at the critical density (δ = 1), past the vapor branch of the
                    ' isotherm, which also reaches pressures a little above saturation.
                    If tempK < 647.096D AndAlso absolutePressureMPa > GetSaturationPressureAlongR1_R2Boundary(tempK) Then reducedDensity = 1D

                    ' The first coefficient stays out of the sum and enters as n(0)/δ, which is
                    ' why the loops below start at index 1. Both pieces must be recomputed for
                    ' every new δ.
                    Dim base_n_over_reducedDensity = n(0) / reducedDensity
                    Dim Base_Pi_Sum As Decimal
                    For ii = 1 To I.Count - 1
                        Base_Pi_Sum += n(ii) * I(ii) * (reducedDensity) ^ (I(ii) - 1) * (647.096 / (tempK)) ^ J(ii)
                    Next

                    Dim Slider_P_MPa As Decimal
                    ' Region 3 gives pressure from density as p = ρ·R·T·δ·φδ with ρ = 322·δ kg/m³.
                    ' So δ²·T·R·φδ·322 yields kPa, and /1000 turns it into MPa. Here reducedDensity
                    ' holds the reduced density δ, not a volume.
                    Slider_P_MPa = (reducedDensity) ^ 2 * tempK * SPECIFIC_GAS_CONSTANT * (Base_Pi_Sum + base_n_over_reducedDensity) * 322 / 1000  'from table on page 33
                    ' Steps δ upward from its start and stops at the first δ whose computed pressure
                    ' reaches the target. δ is never stepped down.
                    While (Slider_P_MPa < absolutePressureMPa)
                        ' The step is 0.001 up to δ = 1 and 0.002 after. For example, from 1.0 the
                        ' next δ is 1.001, then 1.003.
                        If (reducedDensity > 1) Then reducedDensityStep = 0.002D
                        reducedDensity += reducedDensityStep
                        ' Caps the search at δ = 10000, so a target that is never reached cannot
                        ' loop forever.
                        If (reducedDensity > 10000) Then Exit While
                        base_n_over_reducedDensity = n(0) / reducedDensity

                        Base_Pi_Sum = 0
                        For ii = 1 To I.Count - 1
                            Base_Pi_Sum += n(ii) * I(ii) * (reducedDensity) ^ (I(ii) - 1) * (647.096 / (tempK)) ^ J(ii)
                        Next

                        ' Raising to a power yields Double. An exception during the pressure
                        ' calculation, such as a Double too large for Decimal, ends the search at
                        ' the current δ.
                        Try
                            Slider_P_MPa = (reducedDensity) ^ 2 * tempK * SPECIFIC_GAS_CONSTANT * (Base_Pi_Sum + base_n_over_reducedDensity) * 322 / 1000  'from table on page 33
                        Catch ex As Exception
                            Exit While
                        End Try
                    End While
                    ' Undoes the last step, so when the loop has run, the result uses the δ tried
                    ' just before the one that reached or passed the target pressure.
                    reducedDensity -= reducedDensityStep
                    ' Reduced density times 322 gives density in kg/m³, and its reciprocal is the
                    ' specific volume in m³/kg.
                    result = 1 / (322 * reducedDensity) 'specific volume
                Case ThermodynamicRegions.Region5 'IAPWS IF97 Table 43 (Region 5)
                    Dim sum As Decimal
                    For index = 0 To I.Count - 1
                        ' Same form as Region 2, but with τ = 1000/T and Region 5's five terms.
                        sum += n(index) * I(index) * (absolutePressureMPa) ^ (I(index) - 1) * (1000.0D / tempK) ^ J(index)
                    Next
                    ' Ideal-gas part 1/p plus the residual sum, scaled as in the other regions.
                    result = SPECIFIC_GAS_CONSTANT * tempK * (1 / absolutePressureMPa + sum) / 1000
            End Select
            Return result
        End Function

        'IAWPS IF97 tempature dependent dynamic viscosity equations
        <ThreadStatic> Private Shared H_i As List(Of Decimal)
        ''' <summary>
        ''' i_i, j_i and H_ij are parallel lists of 19 terms, and one index gives both exponents and
        ''' a coefficient. H_i holds 4 coefficients. All four are thread-static, like the
        ''' thermodynamic lists.
        ''' </summary>
        <ThreadStatic> Private Shared H_ij As List(Of Decimal)
        <ThreadStatic> Private Shared i_i As List(Of Integer)
        <ThreadStatic> Private Shared j_i As List(Of Integer)

        ''' <summary>
        ''' Rebuilds all four lists on each call. This has to happen on the calling thread before
        ''' get_Mu_0 or get_Mu_1 run, or they read lists that thread never filled.
        ''' </summary>
        Private Sub InitializeTransportCoefficients()
            H_i = New List(Of Decimal)
            H_i.Add(1.0D)
            H_i.Add(0.978197D)
            H_i.Add(0.579829D)
            H_i.Add(-0.202354D)

            i_i = New List(Of Integer)
            j_i = New List(Of Integer)
            H_ij = New List(Of Decimal)

            'i	j	H_ij

            i_i.Add(0) : j_i.Add(0) : H_ij.Add(0.5132047D)
            i_i.Add(1) : j_i.Add(0) : H_ij.Add(0.3205656D)
            i_i.Add(4) : j_i.Add(0) : H_ij.Add(-0.7782567D)
            i_i.Add(5) : j_i.Add(0) : H_ij.Add(0.1885447D)

            i_i.Add(0) : j_i.Add(1) : H_ij.Add(0.2151778D)
            i_i.Add(1) : j_i.Add(1) : H_ij.Add(0.7317883D)
            i_i.Add(2) : j_i.Add(1) : H_ij.Add(1.241044D)
            i_i.Add(3) : j_i.Add(1) : H_ij.Add(1.476783D)

            i_i.Add(0) : j_i.Add(2) : H_ij.Add(-0.2818107D)
            i_i.Add(1) : j_i.Add(2) : H_ij.Add(-1.070786D)
            i_i.Add(2) : j_i.Add(2) : H_ij.Add(-1.263184D)

            i_i.Add(0) : j_i.Add(3) : H_ij.Add(0.1778064D)
            i_i.Add(1) : j_i.Add(3) : H_ij.Add(0.460504D)
            i_i.Add(2) : j_i.Add(3) : H_ij.Add(0.2340379D)
            i_i.Add(3) : j_i.Add(3) : H_ij.Add(-0.4924179D)

            i_i.Add(0) : j_i.Add(4) : H_ij.Add(-0.0417661D)
            i_i.Add(3) : j_i.Add(4) : H_ij.Add(0.1600435D)

            i_i.Add(1) : j_i.Add(5) : H_ij.Add(-0.01578386D)

            i_i.Add(3) : j_i.Add(6) : H_ij.Add(-0.003629481D)
        End Sub

        Private Shared Function get_Mu_0(tempK As Decimal) As Decimal
            Dim T_Ratio As Decimal = tempK / 647.226
            Dim Sum As Decimal
            For ii = 0 To H_i.Count - 1
                ' Term ii divides H_i(ii) by T_Ratio to the power ii, so the first term is always
                ' 1.
                Sum += H_i(ii) / (T_Ratio) ^ ii
            Next
            ' The zero-density factor is √T_Ratio divided by that four-term sum.
            Return T_Ratio ^ 0.5 / Sum
        End Function

        Private Shared Function get_Mu_1(tempK As Decimal, densityMetric As Decimal) As Decimal
            ' The ratios use this method's own reference constants, which differ from the 647.096
            ' used for Region 3.
            Dim T_Ratio As Decimal = tempK / 647.226
            Dim Mu_Ratio As Decimal = densityMetric / 317.763

            Dim Sum As Decimal
            For ii = 0 To H_ij.Count - 1

                ' Each term is multiplied by Mu_Ratio inside the loop, which equals multiplying
                ' the whole sum once by the reduced density.
                Sum += Mu_Ratio * H_ij(ii) * ((1 / T_Ratio) - 1) ^ i_i(ii) * (Mu_Ratio - 1) ^ j_i(ii)
            Next
            ' The exponential makes this factor exactly 1 when Sum is 0.
            Return Math.Exp(Sum)
        End Function

        ''' <summary>
        ''' Dynamic viscocity of water in cP
        ''' </summary>
        Private Shared Function GetViscocity(tempK As Decimal, densityMetric As Decimal) As Nullable(Of Decimal)
            ' The product of the zero-density factor and the density factor is scaled by a fixed
            ' constant. The caller treats the result as cP.
            Return get_Mu_0(tempK) * get_Mu_1(tempK, densityMetric) * 0.0550709999999999
        End Function
#End Region

#End Region

    End Class

End Namespace
