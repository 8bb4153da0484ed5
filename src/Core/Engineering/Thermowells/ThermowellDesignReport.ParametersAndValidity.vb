' Derives the default design parameters of a thermowell rating report and decides whether its
' configuration can be rated. Every constructor chains into the six-argument one, which stores the
' thermowell and process configurations and takes the output units from the process. That
' constructor then calls BuildDefaultParameters and, only when asked and the rating is calculable,
' snapshots the theoretical maxima. GetValue maps dimension letters to Pair values, and GetRatio
' divides two of them; these ratios feed both the stress concentration factors and the dimensional
' limit checks. DimensionalLimitStatus and DimensionalLimitStatusNotes apply matching limits: the
' first stops at the first failure and the second collects messages.
Option Strict Off
Imports System.Web.UI
Imports Shenker.Library
Imports LANDAVEL.Apps.Common.Core.Account
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities.EngineeringUtil
Imports LANDAVEL.Apps.Common.Products.Thermowells

Namespace Core.Engineering.Thermowells
    Partial Public Class ThermowellDesignReport
        Inherits LANDAVELAccountChild


#Region "Private Variables"


        'Thermowell Variables

#End Region

#Region "Public Properties"

        Public Function DeepCopy() As ThermowellDesignReport
            ' MemberwiseClone copies field references, so the copy shares the Pair fields with
            ' this instance. It gets its own _cF, which assigning the configurations below refills,
            ' and the two configurations are replaced with deep copies.
            Dim c As ThermowellDesignReport = DirectCast(Me.MemberwiseClone(), ThermowellDesignReport)
            c._cF = New List(Of Pair)
            ' The guards test the backing fields, but the copy is taken through the public
            ' properties, and CType narrows each DeepCopy result back to its concrete
            ' configuration type.
            If (Not _thermowell Is Nothing) Then c.ThermowellConfiguration = CType(ThermowellConfiguration.DeepCopy, ThermowellDesignConfiguration)
            If (Not _process Is Nothing) Then c.ProcessConfiguration = CType(ProcessConfiguration.DeepCopy, ProcessConfiguration)
            Return c
        End Function


        ''' <summary>
        ''' Sets the constants the rating formulas use and reads _thermowell's fillets, connection
        ''' type and shank style, so _thermowell must already be assigned. The constructor calls
        ''' this only after _thermowell and _process are set.
        ''' </summary>
        Private Sub BuildDefaultParameters()


            Dim DEFAULT_SENSOR_DENSITY_Kg_Per_Cubic_Meter As Double = 2700.0#
            ' The Pair holds the density in pound per cubic foot first and the original kilogram
            ' per cubic metre second; 2700 kg/m³ converts to roughly 168.6 lb/ft³.
            DEFAULT_SENSOR_DENSITY = New Pair(ConvertDensity(DEFAULT_SENSOR_DENSITY_Kg_Per_Cubic_Meter, DensityUnits.KilogramPerCubicMeter, DensityUnits.PoundPerCubicFoot), DEFAULT_SENSOR_DENSITY_Kg_Per_Cubic_Meter)

            ' A zero fillet radius at the base selects a fixed factor by connection type. Any
            ' other value uses the A/b ratio below.
            If (FilletAtBase.First = 0) Then
                If (_thermowell.ProcessConnection.Type = LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ProcessConnection.ProcessConnectionTypes.Threaded Or _thermowell.ProcessConnection.Type = LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ProcessConnection.ProcessConnectionTypes.SwiftWell) Then
                    'this calculation is executed if the thermowell is threaded
                    STRESS_CONCENTRATION_FACTOR_ROOT = 2.3
                Else
                    'this calculation is executed if the thermowell is tapered/nosed
                    STRESS_CONCENTRATION_FACTOR_ROOT = 2.2
                End If

            Else
                ' The factor grows linearly with A/b and is held at 2.2 from 33 upward, where the
                ' line reaches about 2.19. Example: A/b = 20 gives 1.1 + 0.66 = 1.76. A
                ' non-positive b makes GetRatio return 0, which gives 1.1.
                If (GetRatio("A/b") < 33) Then
                    STRESS_CONCENTRATION_FACTOR_ROOT = 1.1 + ((0.033) * GetRatio("A/b"))
                Else
                    STRESS_CONCENTRATION_FACTOR_ROOT = 2.2
                End If
            End If

            ' Applies the same rule to the step fillet, with the B/bs ratio taking the place of
            ' A/b.
            If (FilletAtStep.First = 0) Then
                If (_thermowell.ProcessConnection.Type = LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ProcessConnection.ProcessConnectionTypes.Threaded Or _thermowell.ProcessConnection.Type = LANDAVEL.Apps.Common.Core.Engineering.Thermowells.ProcessConnection.ProcessConnectionTypes.SwiftWell) Then
                    'this calculation is executed if the thermowell is threaded
                    STRESS_CONCENTRATION_FACTOR_STEP = 2.3
                Else
                    'this calculation is executed if the thermowell is tapered/nosed
                    STRESS_CONCENTRATION_FACTOR_STEP = 2.2
                End If

            Else
                If (GetRatio("B/bs") < 33) Then
                    STRESS_CONCENTRATION_FACTOR_STEP = 1.1 + ((0.033) * GetRatio("B/bs"))

                Else
                    STRESS_CONCENTRATION_FACTOR_STEP = 2.2
                End If
            End If

            ' These two factors are reset to the same fixed values on every call, whatever the
            ' configuration.
            ENVIRONMENTAL_CORRECTION_FACTOR = 1.0#
            INSTALLATION_FACTOR = .61


            ' Only step-shank thermowells get the extra step correlation parameters. Tapered and
            ' other styles skip them.
            If _thermowell.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes._Step Then BuildStepShankCorrelationParameters()

        End Sub

        ''' <summary>
        ''' Copies the current theoretical maximum unsupported length and fluid velocity into the
        ''' stored fields, so later reads can use the snapshot instead of the live properties.
        ''' </summary>
        Public Sub BuildStoredValues()
            _storedTheoreticaMaxUnsupportedLength = TheoreticalMaximumUnsupportedLength
            _storedTheoreticalMaxFluidVelocity = TheoreticalMaximumFluidVelocity
        End Sub

#End Region

#Region "Helper Methods"

        ''' <summary>
        ''' Splits a key such as "B/A" into numerator and denominator letters and resolves each
        ''' through GetValue, using the First component of each Pair. The result is 0 when the key
        ''' does not have exactly two parts or the denominator is not positive, so callers never get
        ''' a division by zero. Example: d = 0.26 in and B = 1.0 in give d/B = 0.26.
        ''' </summary>
        Public Function GetRatio(ByVal key As String) As Double
            Dim ratio As Double = 0.0#
            Dim test As Array = key.Split(CChar("/"))
            If (test.Length = 2) Then
                Dim numerator As Double = GetValue(test(0)).First
                Dim denominator As Double = GetValue(test(1)).First
                If denominator > 0 Then ratio = numerator / denominator
            End If
            Return ratio
        End Function

        ''' <summary>
        ''' The letter keys are case-sensitive, so "b" is the base fillet and "B" the tip diameter.
        ''' Any unrecognised key falls through to a zero Pair, which makes GetRatio treat it as a
        ''' zero numerator or as an unusable denominator.
        ''' </summary>
        Public Function GetValue(ByVal variableLetter As String) As Pair
            Select Case variableLetter
                Case "A"
                    Return RootDiameter
                Case "B"
                    Return TipDiameter
                Case "D"
                    Return AverageDiameter
                Case "L"
                    Return UnsupportedLength
                Case "L0"
                    Return ShieldedLength
                Case "d"
                    Return BoreDiameter
                Case "b"
                    Return FilletAtBase
                Case "bs"
                    Return FilletAtStep
                Case "Ls"
                    Return StepLength
                Case "t"
                    Return TipThickness
            End Select

            Return New Pair(0, 0)
        End Function

#End Region

#Region "Constructors"


        ''' <summary>
        ''' Each shorter overload supplies empty id and name, fresh configurations, or False for
        ''' both flags before delegating to the full constructor.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal id As String)
            Me.New(id, String.Empty)
        End Sub

        Public Sub New(ByVal id As String, ByVal name As String)
            Me.New(id, name, New ThermowellDesignConfiguration(), New ProcessConfiguration())
        End Sub

        ''' <summary>
        ''' Reads the process configuration from the thermowell itself, so the thermowell argument
        ''' must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal thermowell As ThermowellDesignConfiguration)
            Me.New(thermowell, thermowell.ProcessConfiguration)
        End Sub

        Public Sub New(ByVal thermowell As ThermowellDesignConfiguration, ByVal storeValues As Boolean, ByVal enableMaxFluidVelocityCalc As Boolean)
            Me.New(thermowell, thermowell.ProcessConfiguration, storeValues, enableMaxFluidVelocityCalc)
        End Sub

        Public Sub New(ByVal thermowell As ThermowellDesignConfiguration, ByVal process As ProcessConfiguration)
            Me.New(String.Empty, String.Empty, thermowell, process)
        End Sub

        Public Sub New(ByVal thermowell As ThermowellDesignConfiguration, ByVal process As ProcessConfiguration, ByVal storeValues As Boolean, ByVal enableMaxFluidVelocityCalc As Boolean)
            Me.New(String.Empty, String.Empty, thermowell, process, storeValues, enableMaxFluidVelocityCalc)
        End Sub

        Public Sub New(ByVal id As String, ByVal name As String, ByVal thermowell As ThermowellDesignConfiguration, ByVal process As ProcessConfiguration)
            Me.New(id, name, thermowell, process, False, False)
        End Sub

        ''' <summary>
        ''' The order matters: the flag, configurations, output units, _cF list and stored pairs are
        ''' all set before BuildDefaultParameters reads them. Stored values are built only when
        ''' storeValues is True and RatingCalculable passes; otherwise the stored pairs stay empty.
        ''' </summary>
        Public Sub New(ByVal id As String, ByVal name As String, ByVal thermowell As ThermowellDesignConfiguration, ByVal process As ProcessConfiguration, ByVal storeValues As Boolean, ByVal enableMaxFluidVelocityCalc As Boolean)
            MyBase.New(id, name)
            _enableTheoreticalMaxFluidVelocityCalc = enableMaxFluidVelocityCalc
            _thermowell = thermowell
            _process = process
            If (Not _process Is Nothing) Then _outputUnits = _process.UnitStandard
            _cF = New List(Of Pair)

            _storedTheoreticaMaxUnsupportedLength = New Pair
            _storedTheoreticalMaxFluidVelocity = New Pair
            BuildDefaultParameters()

            If (storeValues And RatingCalculable) Then
                BuildStoredValues()
            End If


        End Sub

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Returns Fail on the first violated limit and Pass when none is hit. The First values are
        ''' compared in feet, because each limit is an inch figure divided by 12, or by 144 for the
        ''' bore limits here.
        ''' </summary>
        Public ReadOnly Property DimensionalLimitStatus As ThermowellRatingProfileElement.StatusTypes
            Get

                Select Case _thermowell.ShankStyle
                    Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                        ' Step shanks need an unsupported length of 5 to 24 inches and a bore of
                        ' 0.24 to 0.265 inch.
                        If (UnsupportedLength.First < ((5.0R / 12.0R))) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        If (UnsupportedLength.First > (24.0R / 12.0R)) Then Return ThermowellRatingProfileElement.StatusTypes.Fail

                        If (BoreDiameter.First < .24 / 12) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        If (BoreDiameter.First > .265 / 12) Then Return ThermowellRatingProfileElement.StatusTypes.Fail

                        If (RootDiameter.First > 0) Then
                            ' Ratios are rounded to 6 places before comparison, so a value that
                            ' lands a tiny fraction past a boundary through floating-point error
                            ' still counts as on the boundary.
                            Dim bdRatio As Double = Math.Round(GetRatio("B/A"), 6)
                            ' Match on the tip diameter in inches rounded to 4 places, as Cf does.
                            ' Only tips of 0.5 or 0.875 inch get a B/A limit, and every other step
                            ' tip skips this check.
                            Select Case Math.Round(TipDiameter.First * 12, 4)
                                Case (0.5)
                                    'round some bullshit
                                    If (bdRatio < 0.5R) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                                    If (bdRatio > 0.8R) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                                Case (0.875)
                                    If (bdRatio < 0.583R) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                                    If (bdRatio > 0.875R) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                            End Select
                        End If

                        ' Step length may be at most 0.6 of the unsupported length. Example: Ls =
                        ' 6 in and L = 10 in give 0.6 and pass, while Ls = 7 in gives 0.7 and
                        ' fails. The guard skips the check when L is not positive.
                        If (UnsupportedLength.First > 0) Then
                            Dim lsLRatio As Double = Math.Round(GetRatio("Ls/L"), 6)
                            If (lsLRatio > (12.0R / 20.0R)) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        End If
                    Case Else
                        ' Other shank styles allow an unsupported length of 2.5 to 24 inches, a
                        ' bore of 0.125 to 0.825 inch and a tip of 0.36 to 1.83 inches. The taper
                        ' ratio B/A must fall between 0.58 and 1.
                        If (UnsupportedLength.First < (2.5R / 12.0R)) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        If (UnsupportedLength.First > (24.0R / 12.0R)) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        If (BoreDiameter.First < (1.5R / 144.0R)) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        If (BoreDiameter.First > (9.9R / 144.0R)) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        If (TipDiameter.First < (0.36R / 12.0R)) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        If (TipDiameter.First > (1.83R / 12.0R)) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        If (RootDiameter.First > 0) Then
                            Dim bdRatio As Double = Math.Round(GetRatio("B/A"), 6)
                            If (bdRatio < 0.58R) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                            If (bdRatio > 1.0R) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        End If
                        If (TipDiameter.First > 0) Then
                            ' Bore-to-tip ratio must lie between 0.16 and 0.71, and L/B must be at
                            ' least 2. Example: L = 3 in and B = 1.25 in give 2.4 and pass.
                            Dim dbRatio As Double = Math.Round(GetRatio("d/B"), 6)
                            Dim lbRatio As Double = Math.Round(GetRatio("L/B"), 6)
                            If (dbRatio < 0.16R) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                            If (dbRatio > 0.71R) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                            If (lbRatio < 2.0R) Then Return ThermowellRatingProfileElement.StatusTypes.Fail
                        End If
                End Select

                ' This wall thickness check runs after the style-specific checks for every shank
                ' style.
                If (_thermowell.WallThicknessAtTip < (0.12)) Then Return ThermowellRatingProfileElement.StatusTypes.Fail

                Return ThermowellRatingProfileElement.StatusTypes.Pass

            End Get
        End Property

        ''' <summary>
        ''' Applies the same limits as DimensionalLimitStatus but collects a readable message for
        ''' each failure instead of stopping. Because of ElseIf, each dimension adds at most one
        ''' message, and the list is empty when no limit in this property is hit.
        ''' </summary>
        Public ReadOnly Property DimensionalLimitStatusNotes As List(Of String)
            Get

                Dim notes As List(Of String) = New List(Of String)

                Select Case _thermowell.ShankStyle
                    Case ThermowellDesignConfiguration.ShankStyleTypes._Step

                        ' Here values are multiplied by 12 and compared in inches. The measured
                        ' value is formatted from inches through the thermowell configuration,
                        ' while the limit is formatted with its display unit standard.
                        If ((12 * UnsupportedLength.First) < (5.0R)) Then
                            notes.Add("Unsupported Length (" & ThermowellConfiguration.GetDimensionString((UnsupportedLength.First * 12)) & ") is less than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 5.0R) & ").")
                        ElseIf ((12 * UnsupportedLength.First) > (24.0R)) Then
                            notes.Add("Unsupported Length (" & ThermowellConfiguration.GetDimensionString((UnsupportedLength.First * 12)) & ") is greater than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 24.0R) & ").")
                        End If

                        If ((12 * BoreDiameter.First) < (0.24R)) Then
                            notes.Add("Bore Diameter (" & ThermowellConfiguration.GetDimensionString((BoreDiameter.First * 12)) & ")  is less than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 0.24R) & ").")
                        ElseIf ((12 * BoreDiameter.First) > (0.265R)) Then
                            notes.Add("Bore Diameter (" & ThermowellConfiguration.GetDimensionString((BoreDiameter.First * 12)) & ")  is greater than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 0.265R) & ").")
                        End If

                        If (RootDiameter.First > 0) Then
                            Dim bdRatio As Double = Math.Round(GetRatio("B/A"), 6)
                            ' As in DimensionalLimitStatus, only tips of 0.5 or 0.875 inch after
                            ' rounding get a B/A message; other step tips add none.
                            Select Case Math.Round(TipDiameter.First * 12, 4)
                                Case (0.5)
                                    'round some bullshit
                                    If (bdRatio < 0.5R) Then
                                        notes.Add("Step Diameter ratio B/Q (" & Math.Round(bdRatio, 4) & ") is less than allowable (.5) for " & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 0.5R) & " tip diameter.")
                                    ElseIf (bdRatio > 0.8R) Then
                                        notes.Add("Step Diameter ratio B/Q (" & Math.Round(bdRatio, 4) & ") is greater than allowable (.8) for " & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 0.5R) & " tip diameter.")

                                    End If
                                Case (0.875)
                                    If (bdRatio < 0.583R) Then
                                        notes.Add("Step Diameter ratio B/Q (" & Math.Round(bdRatio, 4) & ") is less than allowable (.583) for " & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 0.875) & " tip diameter.")
                                    ElseIf (bdRatio > 0.875R) Then
                                        notes.Add("Step Diameter ratio B/Q (" & Math.Round(bdRatio, 4) & ") is greater than allowable (.875) for " & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 0.875) & " tip diameter.")
                                    End If
                            End Select
                        End If

                        If (UnsupportedLength.First > 0) Then
                            Dim lsLRatio As Double = Math.Round(GetRatio("Ls/L"), 6)
                            If (lsLRatio > (12.0R / 20.0R)) Then
                                ' The message text includes HTML subscript tags around "s", so it
                                ' renders correctly only where HTML is interpreted.
                                notes.Add("Step Length ratio L<sub>s</sub>/L (" & Math.Round(lsLRatio, 4) & ") is greater than allowable (.6).")
                            End If
                        End If
                    Case Else

                        If ((12 * UnsupportedLength.First) < (2.5R)) Then
                            notes.Add("Unsupported Length (" & ThermowellConfiguration.GetDimensionString((UnsupportedLength.First * 12)) & ") is less than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 2.5R) & ").")
                        ElseIf ((12 * UnsupportedLength.First) > (24.0R)) Then
                            notes.Add("Unsupported Length (" & ThermowellConfiguration.GetDimensionString((UnsupportedLength.First * 12)) & ") is greater than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 24.0R) & ").")
                        End If
                        ' Comparing 12 times the bore with 1.5/12 is the same bound as bore below
                        ' 1.5/144 in feet, which is 0.125 inch.
                        If ((12 * BoreDiameter.First) < (1.5R / 12.0R)) Then
                            notes.Add("Bore Diameter (" & ThermowellConfiguration.GetDimensionString((BoreDiameter.First * 12)) & ") is less than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 1.5 / 12.0R) & ").")
                        ElseIf ((12 * BoreDiameter.First) > (9.9R / 12.0R)) Then
                            notes.Add("Bore Diameter (" & ThermowellConfiguration.GetDimensionString((BoreDiameter.First * 12)) & ") is greater than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 9.9R / 12.0R) & ").")
                        End If

                        If ((12 * TipDiameter.First) < (0.36R)) Then
                            notes.Add("Tip Diameter (" & ThermowellConfiguration.GetDimensionString((TipDiameter.First * 12)) & ") is less than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 0.36R) & ").")
                        ElseIf ((12 * TipDiameter.First) > (1.83R)) Then
                            notes.Add("Tip Diameter (" & ThermowellConfiguration.GetDimensionString((TipDiameter.First * 12)) & ") is greater than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 1.83R) & ").")
                        End If

                        If (RootDiameter.First > 0) Then
                            Dim bdRatio As Double = Math.Round(GetRatio("B/A"), 6)
                            If (bdRatio < 0.58R) Then
                                notes.Add("Taper ratio B/Q (" & Math.Round(bdRatio, 4) & ") is less than allowable (.58)")
                            ElseIf (bdRatio > 1.0R) Then
                                notes.Add("Taper ratio B/Q (" & Math.Round(bdRatio, 4) & ") is greater than allowable (1)")
                            End If
                        End If

                        If (TipDiameter.First > 0) Then
                            Dim dbRatio As Double = Math.Round(GetRatio("d/B"), 6)
                            Dim lbRatio As Double = Math.Round(GetRatio("L/B"), 6)
                            If (dbRatio < 0.16R) Then
                                notes.Add("Bore ratio d/B (" & Math.Round(dbRatio, 4) & ") is less than allowable (.16).")
                            ElseIf (dbRatio > 0.71R) Then
                                notes.Add("Bore ratio d/B (" & Math.Round(dbRatio, 4) & ") is greater than allowable (.71).")
                            End If

                            If (lbRatio < 2.0R) Then
                                notes.Add("Aspect ratio L/B (" & Math.Round(lbRatio, 4) & ") is less than allowable (2).")
                            End If
                        End If

                End Select

                ' Uses this report's WallThicknessAtTip Pair converted to inches, and applies to
                ' every shank style.
                If ((12 * WallThicknessAtTip.First) < (0.12R)) Then
                    notes.Add("Wall Thickness (B-d)/2 (" & ThermowellConfiguration.GetDimensionString((WallThicknessAtTip.First * 12)) & ") is less than allowable (" & GetDimensionString(ThermowellConfiguration.DisplayUnitStandard, 0.12R) & ").")
                End If

                Return notes

            End Get
        End Property


        ''' <summary>
        ''' True only when a process with a non-empty Id is present and has a positive velocity, or
        ''' is entered as flow with a positive flow rate. The thermowell configuration must also be
        ''' complete, and its material must be valid for the process, with flange material not
        ''' checked here.
        ''' </summary>
        Public ReadOnly Property RatingCalculable As Boolean
            Get
                If Not _process Is Nothing Then
                    If Not String.IsNullOrEmpty(_process.Id) Then
                        ' VB's And and Or do not short-circuit, so every operand on this line is
                        ' evaluated even when an earlier one is already False.
                        If (_process.FluidVelocity > 0 Or (_process.EnterAsFlow And _process.FlowRate > 0)) And ThermowellConfigurationComplete And MaterialsAreValid(False) Then
                            Return True
                        End If
                    End If
                End If
                Return False
            End Get
        End Property


        Public ReadOnly Property RatingCalculableYesNo() As String
            Get
                Return Shenker.Library.Utilities.TextUtil.BooleanToYesNo(RatingCalculable)
            End Get
        End Property

        ''' <summary>
        ''' Returns True when either configuration is missing, so callers must check presence
        ''' separately. Otherwise the thermowell material must pass the process check. Only when
        ''' checkFlangeMaterial is True and the connection is flanged or SwiftWell does the flange
        ''' validation result decide the outcome.
        ''' </summary>
        Public ReadOnly Property MaterialsAreValid(ByVal checkFlangeMaterial As Boolean) As Boolean
            Get
                If Not _thermowell Is Nothing And Not _process Is Nothing Then

                    If Not _process.ValidateMaterial(_thermowell.ThermowellMaterial) Then
                        Return False
                    End If

                    If (_thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Flanged Or _thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell) And checkFlangeMaterial Then
                        Return _process.ValidateFlangeMaterial(_thermowell.Flange.Material, _thermowell.Flange.RatingValue)
                    End If

                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Checks run in order and return False at the first gap. Each configuration needs a known
        ''' connection and shank style, a non-zero unsupported length, and positive root, tip and
        ''' tip thickness values. Step shanks also need a positive step length. Threaded MT threads
        ''' need a thread length, flanged connections need a rating other than Other, and SwiftWell
        ''' needs both.
        ''' </summary>
        Public ReadOnly Property ThermowellConfigurationComplete As Boolean
            Get
                If _thermowell Is Nothing Then Return False

                If (_thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Unknown) Then Return False
                If (_thermowell.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes.Unknown) Then Return False
                If (_thermowell.UnsupportedLength = 0) Then Return False

                If (_thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Threaded And _thermowell.Thread.ThreadType = ThreadProperties.ThreadTypes.MT And _thermowell.Thread.ThreadLength = 0) Then Return False
                If (_thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Flanged And _thermowell.Flange.Rating = FlangeProperties.FlangeRating.Other) Then Return False
                If (_thermowell.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell And (_thermowell.Flange.Rating = FlangeProperties.FlangeRating.Other Or (_thermowell.Thread.ThreadType = ThreadProperties.ThreadTypes.MT And _thermowell.Thread.ThreadLength = 0))) Then Return False


                If (_thermowell.RootDiameter <= 0.0R) Then Return False
                If (_thermowell.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes.Tapered And _thermowell.TipDiameter <= 0.0R) Then Return False
                If (_thermowell.TipDiameter <= 0) Then Return False
                If (_thermowell.TipThickness <= 0) Then Return False
                If (_thermowell.ShankStyle = ThermowellDesignConfiguration.ShankStyleTypes._Step And _thermowell.StepLength <= 0) Then Return False

                ' A root smaller than the tip is rejected, while equal diameters are accepted.
                If _thermowell.RootDiameter < _thermowell.TipDiameter Then Return False

                Return True
            End Get
        End Property

        ''' <summary>
        ''' Same condition as the last part of RatingCalculable, without the process Id and flow
        ''' requirements.
        ''' </summary>
        Public ReadOnly Property ThermowellConfigurationIsValid As Boolean
            Get
                Return ThermowellConfigurationComplete And MaterialsAreValid(False)
            End Get
        End Property

        ''' <summary>
        ''' Requires both configurations. The process maximum temperature must be above
        ''' Double.MinValue, the connection type must be nonzero, and the bore size, insertion depth
        ''' and root diameter must all be positive.
        ''' </summary>
        Public ReadOnly Property MatchingSensorConfigurable() As Boolean
            Get
                If Not (_thermowell Is Nothing) Then
                    If Not (_process Is Nothing) Then
                        'process connection
                        If (_process.MaxTemperature > Double.MinValue And _thermowell.ProcessConnection.Type <> 0 And _thermowell.BoreSize > 0 And _thermowell.InsertionDepth > 0 And _thermowell.RootDiameter > 0) Then Return True

                    End If
                End If
                Return False
            End Get
        End Property
#End Region

    End Class
End Namespace
