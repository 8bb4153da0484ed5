' Computes thermowell design figures from a thermowell configuration and a process configuration,
' and gathers them into rating and worksheet profiles. Most properties return a Pair. First holds
' English units (feet, psi, lb, °F) and Second holds the metric equivalent (meters, MPa, kg, °C).
' Geometry arrives in inches and is divided by 12 into feet before conversion. Material values are
' looked up at the process maximum temperature. ThermowellRatingProfile and
' WakeFrequencyWorkSheetProfile read these properties, along with stress and frequency values such
' as AllowableStress and WakeFrequency, and rebuild their result on every read. Assigning either
' configuration also reruns BuildDefaultParameters.
Imports System.Web.UI
Imports LANDAVEL.Apps.Common.Core.Account
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports LANDAVEL.Apps.Common.Core.Engineering.Materials
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Thermowells
<Serializable()> _
Partial Public Class ThermowellDesignReport
    Inherits LANDAVELAccountChild

    ''' <summary>
    ''' Must be assigned before any geometry, material or rating property is read, because those
    ''' getters dereference it directly to get dimensions, material and connection data.
    ''' </summary>
    Private _thermowell As ThermowellDesignConfiguration
    ''' <summary>
    ''' May be Nothing. ProcessTemperature then leaves its Pair unassigned, and
    ''' ThermowellRatingProfile treats a missing process, or one with an empty Id, as having no
    ''' process data.
    ''' </summary>
    Private _process As ProcessConfiguration
    ''' <summary>
    ''' Decides whether ThermowellRatingProfile reads the metric (Second) or English (First) half of
    ''' each Pair. It does not change the Pair values themselves.
    ''' </summary>
    Private _outputUnits As EngineeringUtil.UnitStandards
    ''' <summary>
    ''' The two stored Pairs are only set and read back by callers. No getter here computes or
    ''' consults them.
    ''' </summary>
    Private _storedTheoreticaMaxUnsupportedLength As Pair
    Private _storedTheoreticalMaxFluidVelocity As Pair

    'Constants
    Public Const LIFT_COEFFICIENT As Double = 1.0
    ''' <summary>
    ''' As Const values these are compiled into any code that uses them, so changing one requires
    ''' rebuilding that code too.
    ''' </summary>
    Public Const STATIC_DRAG_COEFFICIENT As Double = 1.4
    Public Const DYNAMIC_DRAG_COEFFICIENT As Double = 0.1
    Public Const PEAK_OSCILLATING_DRAG_MAGNIFICATION_FACTOR_AT_RESONANCE As Double = 1000.0
    Public Const TAU As Double = 0.0005
    ''' <summary>
    ''' Unlike the Const values above, these are ordinary instance fields. They start at Nothing or
    ''' 0 and hold whatever is later assigned, so each report can carry its own values.
    ''' </summary>
    Public DEFAULT_SENSOR_DENSITY As Pair
    Public STRESS_CONCENTRATION_FACTOR_ROOT As Double
    Public STRESS_CONCENTRATION_FACTOR_STEP As Double
    Public ENVIRONMENTAL_CORRECTION_FACTOR As Double
    Public INSTALLATION_FACTOR As Double

    'Properties
    Public Property ThermowellConfiguration() As ThermowellDesignConfiguration
        Get
            Return _thermowell
        End Get
        Set(ByVal value As ThermowellDesignConfiguration)
            _thermowell = value
            ' The field is stored first and BuildDefaultParameters is called afterwards, so that
            ' step always sees the new configuration. Each assignment runs it again.
            BuildDefaultParameters()
        End Set
    End Property
    Public Property ProcessConfiguration() As ProcessConfiguration
        Get
            Return _process
        End Get
        Set(ByVal value As ProcessConfiguration)
            _process = value

            ' Same order as the thermowell setter: store, then call BuildDefaultParameters.
            ' Setting both configurations therefore runs that step twice.
            BuildDefaultParameters()
        End Set
    End Property
    Public Property OutputUnits() As EngineeringUtil.UnitStandards
        Get
            Return _outputUnits
        End Get
        Set(ByVal value As EngineeringUtil.UnitStandards)
            ' Changing units calls nothing else. The rating profile picks up the change on its
            ' next read because it is rebuilt every time.
            _outputUnits = value
        End Set
    End Property
    Public Property EnableTheoreticalMaxFLuidVelocityCalc() As Boolean
        Get
            Return _enableTheoreticalMaxFluidVelocityCalc
        End Get
        Set(ByVal value As Boolean)
            ' Only stores the flag. Nothing in this getter or setter triggers a calculation.
            _enableTheoreticalMaxFluidVelocityCalc = value
        End Set
    End Property

    'collections
    Public _cF As List(Of Pair)
    ''' <summary>
    ''' When True, ThermowellRatingProfile switches the pressure element from ValueComparison to
    ''' ValueComparisonEqual in both unit branches.
    ''' </summary>
    Private _flangeIsLowestPressureRating As Boolean
    Private _enableTheoreticalMaxFluidVelocityCalc As Boolean

    Public ReadOnly Property WakeFrequencyWorkSheetProfile() As WakeFrequencyWorksheetProfile
        Get
            ' A new profile is built on every read, so it reflects the current configurations.
            ' Each assignment below evaluates its source property, and several of those recompute
            ' material and geometry values.
            Dim wfwp As New WakeFrequencyWorksheetProfile

            With Me
                ' Root and step both receive the same AllowableStress and
                ' AllowableStress_SteadyState values. Only the peak oscillating and Von Mises
                ' stresses differ between root and step.
                wfwp.AllowableStressAtRoot = .AllowableStress
                wfwp.AllowableStressAtRootSteady = .AllowableStress_SteadyState
                wfwp.AllowableStressAtStep = .AllowableStress
                wfwp.AllowableStressAtStepSteady = .AllowableStress_SteadyState
                wfwp.ControllingFrequencyLimit = .ControllingFrequencyLimit
                wfwp.FatigueLimit = .FatigueLimit
                wfwp.GaugePressure = .ProcessPressure
                wfwp.InstalledNaturalFrequency = .InstalledNaturalFrequency
                wfwp.MassPerUnitLength = .MassPerUnitLength
                wfwp.MaxAllowableStress = .MAWSAtOperatingTemperature
                wfwp.Modulus = .ModulusAtOperatingTemperature
                wfwp.PeakOscillatingStressAtRoot = .PeakCombinedOscillatingStressAtRoot
                wfwp.PeakOscillatingStressAtStep = .PeakCombinedOscillatingStressAtStep
                wfwp.PressureRating = .PressureRatingOfThermowell
                wfwp.SecondMoment = .SecondMoment
                wfwp.VonMisesCriteriaStressAtRoot = .VonMisesCriteriaStressAtRoot_SteadyState
                wfwp.VonMisesCriteriaStressAtStep = .VonMisesCriteriaStressAtStep_SteadyState
                wfwp.WakeFrequency = .WakeFrequency
            End With

            Return wfwp
        End Get
    End Property
    Public ReadOnly Property ThermowellRatingProfile() As ThermowellRatingProfile
        Get
            ' A fresh profile is built on every read. Each stress, pressure and frequency element
            ' pairs a limit with a computed value. An invalid element gets a note asking to check
            ' the configuration instead of the status notes.
            Dim trp As New ThermowellRatingProfile

            Dim sourceValue, targetValue As Double
            Dim isValid As Boolean
            Dim elementPercent As ThermowellRatingProfileElement
            Dim hasProcessData As Boolean = False

            ' Without process data, sourceValue and targetValue are never assigned and stay at 0.
            ' Every comparison element below is then invalid, while the dimensional element is
            ' still added.
            If _process IsNot Nothing AndAlso Not String.IsNullOrEmpty(_process.Id) Then hasProcessData = True

            ' Each element compares a limit (sourceValue) with a computed value (targetValue).
            ' Metric reads the Second half of each Pair (MPa), and English falls to Case Else and
            ' reads the First half (psi).
            Select Case _outputUnits
                Case EngineeringUtil.UnitStandards.Metric
                    'get value
                    If hasProcessData = True Then
                        sourceValue = AllowableStress.Second
                        targetValue = PeakCombinedOscillatingStressAtRoot.Second

                        ' A stepped shank can be more stressed at the step than at the root, so
                        ' the larger of the two becomes the target. For example, root 2000 and
                        ' step 2500 give 2500. Other styles leave sc at 0, so the root value
                        ' stands.
                        Dim sc As Double = 0
                        If _thermowell.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes._Step Then
                            sc = PeakCombinedOscillatingStressAtStep.Second
                        End If
                        If sc > targetValue Then
                            targetValue = sc
                        End If
                    End If
                    ' Valid only when both the limit and the computed stress are positive. A zero
                    ' from a missing material class or missing geometry marks the element invalid.
                    isValid = (sourceValue > 0) And (targetValue > 0)
                    elementPercent = New ThermowellRatingProfileElement(sourceValue, targetValue, isValid, "0.000 MPa")
                    If isValid Then
                        elementPercent.Notes = CyclicStessLimitStatusNotes
                    Else
                        elementPercent.Notes.Add("check well config/materials/shielding")
                    End If
                    trp.ProfileElements.Add("Oscillating Stress", elementPercent)

                    If hasProcessData = True Then
                        sourceValue = AllowableStress_SteadyState.Second
                        targetValue = VonMisesCriteriaStressAtRoot_SteadyState.Second

                        ' The steady-state element uses the same larger-of-root-and-step rule, but
                        ' compares Von Mises stresses against the steady-state allowable stress.
                        Dim sc As Double = 0
                        If _thermowell.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes._Step Then
                            sc = VonMisesCriteriaStressAtStep_SteadyState.Second
                        End If
                        If sc > targetValue Then
                            targetValue = sc
                        End If
                    End If
                    isValid = (sourceValue > 0) And (targetValue > 0)
                    elementPercent = New ThermowellRatingProfileElement(sourceValue, targetValue, isValid, "0.000 MPa")
                    If isValid Then
                        elementPercent.Notes = SteadyStressLimitStatusNotes

                    Else
                        elementPercent.Notes.Add("check well config/materials/shielding")
                    End If
                    trp.ProfileElements.Add("Steady-State Stress", elementPercent)

                    'Pressure
                    Dim showClamp As Boolean = False
                    ' A sanitary capped connection has no computed pressure rating here. Its
                    ' element is a placeholder with zero values, marked invalid, whose note points
                    ' to the clamp rating.
                    If _thermowell IsNot Nothing Then
                        If _thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Sanitary_Capped Then
                            showClamp = True
                        End If
                    End If

                    If showClamp Then
                        elementPercent = New ThermowellRatingProfileElement(0, 0, False, "")
                        elementPercent.Notes.Add("Rating equal to pressure rating of clamp.")
                        trp.ProfileElements.Add("Pressure", elementPercent)
                    Else

                        ' The comparison type becomes ValueComparisonEqual when
                        ' _flangeIsLowestPressureRating is set, and stays ValueComparison
                        ' otherwise.
                        Dim pressureProfileType As ThermowellRatingProfileElement.ProfileTypes =
                          ThermowellRatingProfileElement.ProfileTypes.ValueComparison
                        Dim prLeft As Pair = PressureRatingOfThermowell
                        If _flangeIsLowestPressureRating Then
                            pressureProfileType = ThermowellRatingProfileElement.ProfileTypes.ValueComparisonEqual
                        End If

                        If hasProcessData = True Then
                            sourceValue = PressureRatingOfThermowell.Second
                            targetValue = ProcessPressure.Second
                        End If

                        ' Only the rating must be positive. The pressure test holds for any value
                        ' that is not NaN, so a zero or negative gauge pressure still gives a
                        ' valid element.
                        isValid = (sourceValue > 0) And (targetValue >= Double.MinValue)
                        elementPercent = New ThermowellRatingProfileElement(pressureProfileType, sourceValue, targetValue, isValid, "0.000 MPa")
                        If isValid Then
                            elementPercent.Notes = PressureLimitStatusNotes
                        Else
                            elementPercent.Notes.Add("check well config/materials/shielding")
                        End If
                        trp.ProfileElements.Add("Pressure", elementPercent)
                    End If

                ' English units: the same three elements as the metric branch, reading the First
                ' (psi) half of each Pair and formatting with psi or psig.
                Case Else
                    'get value
                    If hasProcessData = True Then
                        sourceValue = AllowableStress.First
                        targetValue = PeakCombinedOscillatingStressAtRoot.First

                        Dim sc As Double = 0
                        If _thermowell.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes._Step Then
                            sc = PeakCombinedOscillatingStressAtStep.First
                        End If
                        If sc > targetValue Then
                            targetValue = sc
                        End If
                    End If
                    isValid = (sourceValue > 0) And (targetValue > 0)
                    elementPercent = New ThermowellRatingProfileElement(sourceValue, targetValue, isValid, "0.00 psi")
                    If isValid Then
                        elementPercent.Notes = CyclicStessLimitStatusNotes
                    Else
                        elementPercent.Notes.Add("check well config/materials/shielding")
                    End If
                    trp.ProfileElements.Add("Oscillating Stress", elementPercent)

                    If hasProcessData = True Then
                        sourceValue = AllowableStress_SteadyState.First
                        targetValue = VonMisesCriteriaStressAtRoot_SteadyState.First

                        Dim sc As Double = 0
                        If _thermowell.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes._Step Then
                            sc = VonMisesCriteriaStressAtStep_SteadyState.First
                        End If
                        If sc > targetValue Then
                            targetValue = sc
                        End If
                    End If
                    isValid = (sourceValue > 0) And (targetValue > 0)
                    elementPercent = New ThermowellRatingProfileElement(sourceValue, targetValue, isValid, "0.00 psi")
                    If isValid Then
                        elementPercent.Notes = SteadyStressLimitStatusNotes
                    Else
                        elementPercent.Notes.Add("check well config/materials/shielding")
                    End If
                    trp.ProfileElements.Add("Steady-State Stress", elementPercent)

                    'Pressure
                    Dim showClamp As Boolean = False
                    If _thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Sanitary_Capped Then
                        showClamp = True
                    End If

                    ' In this branch the clamp placeholder and the computed element share the
                    ' single Add after the If, so the Pressure key is added exactly once either
                    ' way.
                    If showClamp Then
                        elementPercent = New ThermowellRatingProfileElement(0, 0, False, "")
                        elementPercent.Notes.Add("Rating equal to pressure rating of clamp.")
                    Else
                        If hasProcessData = True Then
                            sourceValue = PressureRatingOfThermowell.First
                            targetValue = ProcessPressure.First
                        End If

                        Dim p As ThermowellRatingProfileElement.ProfileTypes = ThermowellRatingProfileElement.ProfileTypes.ValueComparison
                        Dim pPressureLeft As Pair = PressureRatingOfThermowell
                        If _flangeIsLowestPressureRating Then
                            p = ThermowellRatingProfileElement.ProfileTypes.ValueComparisonEqual
                        End If

                        ' Strictly greater than Double.MinValue, which still admits zero and
                        ' negative gauge pressures. Only the rating needs to be positive.
                        isValid = (sourceValue > 0) And (targetValue > Double.MinValue)
                        elementPercent = New ThermowellRatingProfileElement(p, sourceValue, targetValue, isValid, "0.00 psig")
                        If isValid Then
                            elementPercent.Notes = PressureLimitStatusNotes
                        Else
                            elementPercent.Notes.Add("check well config/materials/shielding")
                        End If
                    End If
                    trp.ProfileElements.Add("Pressure", elementPercent)

            End Select

            'frequency ( mode agnostic )
            If hasProcessData = True Then
                ' The frequency limit and wake frequency are plain Doubles in Hz, so this element
                ' is the same for both unit standards.
                sourceValue = ControllingFrequencyLimit
                targetValue = WakeFrequency
            End If
            isValid = (sourceValue > 0) And (targetValue > 0)
            elementPercent = New ThermowellRatingProfileElement(sourceValue, targetValue, isValid, "0.00 Hz")
            If isValid Then
                elementPercent.Notes = FrequencyLimitStatusNotes
            Else
                elementPercent.Notes.Add("check well config/materials/shielding")
            End If
            trp.ProfileElements.Add("Frequency", elementPercent)

            'dimensional limit - State From Dimensional Envelope Rating 
            elementPercent = New ThermowellRatingProfileElement(DimensionalLimitStatus)
            elementPercent.Notes = DimensionalLimitStatusNotes
            trp.ProfileElements.Add("Dimensional Limit", elementPercent)

            Return trp
        End Get
    End Property
    Public Property StoredTheoreticalMaxUnsupportedLength() As Pair
        Get
            Return _storedTheoreticaMaxUnsupportedLength
        End Get
        Set(ByVal value As Pair)
            _storedTheoreticaMaxUnsupportedLength = value
        End Set
    End Property
    Public Property StoredTheoreticalMaxFluidVelocity() As Pair
        Get
            Return _storedTheoreticalMaxFluidVelocity
        End Get
        Set(ByVal value As Pair)
            _storedTheoreticalMaxFluidVelocity = value
        End Set
    End Property
    ''' <summary>
    ''' Material density times 1728, the number of cubic inches in a cubic foot, gives lb/ft³ for
    ''' First. For example, 0.29 lb/in³ becomes 501.12 lb/ft³. Second converts that value to kg/m³.
    ''' </summary>
    Public ReadOnly Property MaterialDensity() As Pair
        Get
            Dim result As Pair = New Pair()


            Dim p1 As Double
            Dim mtDensity As Double? = Convert.ToDouble(_thermowell.ThermowellMaterial.Density)
            p1 = mtDensity * 1728
            result.First = p1
            result.Second = EngineeringUtil.ConvertDensity(p1, EngineeringUtil.DensityUnits.PoundPerCubicFoot, EngineeringUtil.DensityUnits.KilogramPerCubicMeter)

            Return result
        End Get
    End Property
    Public ReadOnly Property ModulusAtOperatingTemperature() As Pair
        Get
            Dim result As Pair = New Pair()

            ' ElasticModulus is evaluated at the process temperature in °F
            ' (ProcessTemperature.First). Its psi result is converted to MPa for Second.
            Dim p1 As Double = _thermowell.ThermowellMaterial.ElasticModulus(ProcessTemperature.First)
            result.First = p1
            result.Second = EngineeringUtil.ConvertPressure(p1, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.Mpa)

            Return result
        End Get
    End Property
    Public ReadOnly Property ModulusAtRoomTemperature() As Pair
        Get
            Dim result As Pair = New Pair()

            ' Room temperature is passed as 70, in the same °F input unit as the
            ' operating-temperature lookup.
            Dim p1 As Double = _thermowell.ThermowellMaterial.ElasticModulus(70) 'room temp? is this 68 or 70 degF
            result.First = p1
            result.Second = EngineeringUtil.ConvertPressure(p1, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.Mpa)

            Return result
        End Get
    End Property
    Public ReadOnly Property ModulusReference() As Pair
        Get
            Dim result As Pair = New Pair()

            ' Read without a temperature argument, so this value stays fixed for the material
            ' whatever the process temperature.
            Dim p1 As Double = _thermowell.ThermowellMaterial.ElasticModulus_Reference
            result.First = p1
            result.Second = EngineeringUtil.ConvertPressure(p1, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.Mpa)

            Return result
        End Get
    End Property
    Public ReadOnly Property ModulusTemperatureCorrectionFactor() As Double
        Get
            ' Falls back to 1, meaning no temperature correction, when the reference modulus is
            ' not positive.
            If ModulusReference.First > 0 Then
                ' Ratio of operating to reference modulus, both in psi so the units cancel. For
                ' example, 27.0e6 / 28.3e6 ≈ 0.954.
                Return ModulusAtOperatingTemperature.First / ModulusReference.First
            Else
                Return 1
            End If
        End Get
    End Property
    Public ReadOnly Property MAWSAtOperatingTemperature() As Pair
        Get
            Dim result As Pair = New Pair()

            ' Allowable stress is looked up at the process temperature in °F, and its psi value is
            ' converted to MPa for Second.
            Dim p1 As Double = _thermowell.ThermowellMaterial.MAWS(ProcessTemperature.First)
            result.First = p1
            result.Second = EngineeringUtil.ConvertPressure(p1, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.Mpa)

            Return result
        End Get
    End Property
    Public ReadOnly Property FatigueLimit() As Pair
        Get
            Dim result As Pair = New Pair()

            ' The base limit depends only on the material class: A gives 3000 psi, B 5400 psi and
            ' C 1000 psi, each with a fixed MPa value beside it. Any other class leaves the Pair
            ' unassigned.
            Select Case _thermowell.ThermowellMaterial.Classification
                Case Material.ClassificactionTypes.A
                    result.First = 3000
                    result.Second = 20.7
                Case Material.ClassificactionTypes.B
                    result.First = 5400
                    result.Second = 37.2
                Case Material.ClassificactionTypes.C
                    result.First = 1000
                    result.Second = 6.9
            End Select


            ' Only Flanged and SwiftWell connections can raise the limit. VanStone facings take
            ' precedence and raise classes A and B. Other facings raise them only with both NDE
            ' inspection and a full penetration weld. Class C never changes. For example, class B
            ' with a VanStone facing gives 13600 psi, while a welded flange without NDE keeps 5400
            ' psi.
            If _thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Flanged Or
                _thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell Then
                'Override if Front facing properties of VanStone and Van Stone_Lapping
                If _thermowell.Flange.Facing = FlangeProperties.FlangeFacing.VanStone Or
                  _thermowell.Flange.Facing = FlangeProperties.FlangeFacing.VanStone_Lapping Then
                    Select Case _thermowell.ThermowellMaterial.Classification
                        Case Material.ClassificactionTypes.A
                            result.First = 7000
                            result.Second = 48.3
                        Case Material.ClassificactionTypes.B
                            result.First = 13600
                            result.Second = 93.8
                    End Select
                Else
                    'Override if "Full penetration weld" AND "NDE weld inspection" is CHECKED. If "NDE weld inspection" is unchecked or only partial penetration, no over ride; return base case.
                    If _thermowell.Flange.NDEWeldInspection = True And _thermowell.Flange.FullPenetrationWeld = True Then
                        Select Case _thermowell.ThermowellMaterial.Classification
                            Case Material.ClassificactionTypes.A
                                result.First = 4700
                                result.Second = 32.4
                            Case Material.ClassificactionTypes.B
                                result.First = 9100
                                result.Second = 62.8
                        End Select
                    End If
                End If
            End If

            Return result
        End Get
    End Property
    Public ReadOnly Property RootDiameter() As Pair
        Get
            Dim d As Pair = New Pair()
            ' Configuration dimensions are in inches. Dividing by 12 gives feet for First, and
            ' Second converts that foot value to meters, so 1.5 in becomes 0.125 ft and 0.0381 m.
            d.First = _thermowell.RootDiameter / 12.0
            d.Second = EngineeringUtil.ConvertLength(_thermowell.RootDiameter / 12.0, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return d
        End Get
    End Property
    Public ReadOnly Property FilletAtBase() As Pair
        Get
            Dim f As Pair = New Pair
            ' The root fillet uses the same inch-to-foot-to-meter pattern, so 0.125 in becomes
            ' about 0.0104 ft.
            f.First = _thermowell.RootFillet / 12.0
            f.Second = EngineeringUtil.ConvertLength(_thermowell.RootFillet / 12.0, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return f
        End Get
    End Property
    Public ReadOnly Property TipDiameter() As Pair
        Get
            Dim t As Pair = New Pair()
            ' The tip diameter only affects non-straight shanks, where AverageDiameter averages it
            ' with the root diameter.
            t.First = _thermowell.TipDiameter / 12.0
            t.Second = EngineeringUtil.ConvertLength(_thermowell.TipDiameter / 12.0, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return t
        End Get
    End Property
    Public ReadOnly Property AverageDiameter() As Pair
        Get
            Dim e As Pair = New Pair()

            ' A straight shank uses the root diameter as it is. Any other style averages the root
            ' and tip diameters.
            Select Case _thermowell.ShankStyle
                Case ThermowellDesignConfiguration.ShankStyleTypes.Straight
                    e.First = RootDiameter.First
                    e.Second = RootDiameter.Second
                Case Else
                    ' For example, root 1.0 in and tip 0.75 in give 0.875 in, stored as about
                    ' 0.0729 ft.
                    e.First = MathUtil.Average(RootDiameter.First, TipDiameter.First)
                    e.Second = MathUtil.Average(RootDiameter.Second, TipDiameter.Second)
            End Select

            Return e
        End Get
    End Property
    Public ReadOnly Property TipThickness() As Pair
        Get
            Dim e As Pair = New Pair()
            e.First = _thermowell.TipThickness / 12.0
            e.Second = EngineeringUtil.ConvertLength(_thermowell.TipThickness / 12.0, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return e
        End Get
    End Property
    Public ReadOnly Property WallThicknessAtTip() As Pair
        Get
            Dim w As Pair = New Pair()
            w.First = _thermowell.WallThicknessAtTip / 12.0
            w.Second = EngineeringUtil.ConvertLength(_thermowell.WallThicknessAtTip / 12.0, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return w
        End Get
    End Property
    Public ReadOnly Property BoreDiameter() As Pair
        Get
            Dim p As Pair = New Pair()
            ' The bore is the inner diameter d subtracted in SecondMoment and MassPerUnitLength.
            p.First = _thermowell.BoreSize / 12.0
            p.Second = EngineeringUtil.ConvertLength(_thermowell.BoreSize / 12.0, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return p
        End Get
    End Property
    Public ReadOnly Property UnsupportedLength() As Pair
        Get
            Dim u As Pair = New Pair()
            ' For example, 10 in gives about 0.833 ft and 0.254 m.
            u.First = _thermowell.UnsupportedLength / 12.0
            u.Second = EngineeringUtil.ConvertLength(_thermowell.UnsupportedLength / 12.0, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return u
        End Get
    End Property
    Public ReadOnly Property ShieldedLength() As Pair
        Get
            Dim s As Pair = New Pair()
            s.First = _thermowell.ShieldedLength / 12.0
            s.Second = EngineeringUtil.ConvertLength(_thermowell.ShieldedLength / 12.0, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return s
        End Get
    End Property
    Public ReadOnly Property StepLength() As Pair
        Get
            Dim s As Pair = New Pair()
            ' Step length and step fillet are returned for any shank style. Nothing here checks
            ' that the shank is stepped.
            s.First = _thermowell.StepLength / 12.0
            s.Second = EngineeringUtil.ConvertLength(_thermowell.StepLength / 12.0, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return s
        End Get
    End Property
    Public ReadOnly Property FilletAtStep() As Pair
        Get
            Dim f As Pair = New Pair()
            f.First = _thermowell.StepFillet / 12.0
            f.Second = EngineeringUtil.ConvertLength(_thermowell.StepFillet / 12.0, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
            Return f
        End Get
    End Property
    Public ReadOnly Property SecondMoment() As Pair
        Get
            Dim sm As Pair = New Pair()

            ' Diameters are recomputed here from the raw inch values instead of being read from
            ' RootDiameter and BoreDiameter. The results match because each conversion is linear.
            Dim de As Double = _thermowell.RootDiameter / 12.0
            Dim dem As Double = EngineeringUtil.ConvertLength(de, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)

            Dim db As Double = _thermowell.BoreSize / 12.0
            Dim dbm As Double = EngineeringUtil.ConvertLength(db, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)

            Dim de2 As Double = AverageDiameter.First
            ' AverageDiameter.First is already in feet, so only the meter conversion is applied.
            ' For a straight shank it equals the root diameter, so straight and stepped shanks of
            ' equal root size give the same second moment.
            Dim de2m As Double = EngineeringUtil.ConvertLength(de2, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)


            ' This uses the hollow circular section formula I = π(D⁴ − d⁴)/64, giving ft⁴ for
            ' First and m⁴ for Second. A stepped shank uses the root diameter, and every other
            ' style uses AverageDiameter, as MassPerUnitLength does. For example, D = 1 in and
            ' d = 0.25 in give about 2.36e-6 ft⁴.
            Select Case _thermowell.ShankStyle
                Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                    sm.First = (Math.PI * ((de ^ 4) - (db ^ 4))) / 64.0
                    sm.Second = (Math.PI * ((dem ^ 4) - (dbm ^ 4))) / 64.0

                Case Else
                    'Im,o=Ip,o around average diameter
                    sm.First = (Math.PI * ((de2 ^ 4) - (db ^ 4))) / 64.0
                    sm.Second = (Math.PI * ((de2m ^ 4) - (dbm ^ 4))) / 64.0
            End Select


            Return sm
        End Get
    End Property
    Public ReadOnly Property MassPerUnitLength() As Pair
        Get
            Dim f As Pair = New Pair()

            ' Mass per length is ρ·π(D² − d²)/4, in lb/ft and kg/m. A stepped shank uses the root
            ' diameter. Other styles use AverageDiameter, which for a straight shank is also the
            ' root diameter. For example, ρ = 501.12 lb/ft³, D = 1 in and d = 0.25 in
            ' give about 2.56 lb/ft.
            Select Case _thermowell.ShankStyle
                Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                    ' Density in lb/ft³ times area in ft² yields lb/ft. The metric line pairs
                    ' kg/m³ with m² in the same way to yield kg/m.
                    f.First = (Math.PI * MaterialDensity.First * ((RootDiameter.First ^ 2) - (BoreDiameter.First ^ 2))) / 4
                    f.Second = (Math.PI * MaterialDensity.Second * ((RootDiameter.Second ^ 2) - (BoreDiameter.Second ^ 2))) / 4
                Case Else
                    f.First = (Math.PI * MaterialDensity.First * ((AverageDiameter.First ^ 2) - (BoreDiameter.First ^ 2))) / 4
                    f.Second = (Math.PI * MaterialDensity.Second * ((AverageDiameter.Second ^ 2) - (BoreDiameter.Second ^ 2))) / 4
            End Select

            Return f
        End Get
    End Property
    Public ReadOnly Property ProcessTemperature() As Pair
        Get
            Dim p As Pair = New Pair()

            ' With no process, both halves stay unassigned. ProcessTemperature.First feeds the
            ' modulus and MAWS lookups, so those then see no set temperature.
            If _process IsNot Nothing Then
                Dim t As Double = _process.MaxTemperature

                ' MaxTemperature is read in the process's own unit standard. A metric process is
                ' taken as °C and converted, so 100 °C gives First 212 °F and Second 100.
                If _process.UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    p.First = EngineeringUtil.ConvertTemp(t, EngineeringUtil.TemperatureUnits.DegC, EngineeringUtil.TemperatureUnits.DegF)
                    p.Second = t
                Else
                    p.First = t
                    p.Second = EngineeringUtil.ConvertTemp(t, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.DegC)
                End If
            End If

            Return p
        End Get
    End Property
End Class
End Namespace
