' Derives the overall pass, fail or unknown status of a thermowell design from its rating profile
' and renders those statuses and warnings as coloured text. It also searches for the largest
' unsupported length and fluid velocity the design can take. Both searches step one input on a
' deep copy of the report and re-read the status after each step, with the Pressure and
' Dimensional Limit ratings left out. The status roll-up ranks Fail first, then Unknown, then
' Pass. The text forms show a purple Incomplete label instead whenever RatingCalculable is false.
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Imports System.Drawing
Imports System.Text
Imports System.Web.UI

Imports Shenker.Library
Imports Shenker.Library.Utilities

Imports LANDAVEL.Apps.Common.Core.Engineering.Processes.ProcessVessels
Imports Telerik.Web.UI

Namespace Core.Engineering.Thermowells
Partial Public Class ThermowellDesignReport
    Inherits LANDAVEL.Apps.Common.Core.Account.LANDAVELAccountChild

#Region "Properties"
    ''' <summary>
    ''' First holds the largest passing unsupported length in inches and Second the same length in
    ''' centimetres, and 0 means no passing length was found. With the inline frequency limit
    ''' suppressed, the search starts from the current length and walks up, or walks down when the
    ''' design already fails. Otherwise it walks up from a floor of 5 inches for stepped shanks and
    ''' 2.5 inches for others. Results above 24 inches are clamped to 24.
    ''' </summary>
    Public ReadOnly Property TheoreticalMaximumUnsupportedLength As Pair
        Get
            Dim maxUnsupportedLength As New Pair
            Dim _sb As New StringBuilder

            If Me._process IsNot Nothing Then
                ' Trial lengths are written to this copy rather than to Me, and the status is
                ' re-read from the copy after each trial.
                Dim test_report As ThermowellDesignReport = Me.DeepCopy
                ' Pressure and Dimensional Limit ratings are ignored, so only the remaining
                ' profile elements decide where the search stops.
                Dim exclude_from_max_length_detection As New List(Of String)
                exclude_from_max_length_detection.Add("Pressure")
                exclude_from_max_length_detection.Add("Dimensional Limit")

                Dim theo_max As Double
                Dim test_min As Double = 0.0
                Dim test_max As Double = 24.0    'hardcoded based on max length of a HEADER TABLE of 24 inches
                ' The same value serves as the length step in inches. It is negated below when the
                ' search has to walk downwards.
                Dim i_test_step As Double = Me.DYNAMIC_DRAG_COEFFICIENT

                If Me.InlineFrequencyLimitSuppressed Then
                    ' The search begins from the copy's current unsupported length, and the first
                    ' trial is one step beyond it.
                    test_min = test_report.ThermowellConfiguration.UnsupportedLength
                    ' A design that already fails is searched downwards instead. The end becomes
                    ' the floor for the shank style and the step turns negative, so the loop looks
                    ' for the first length that passes.
                    If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Fail Then
                        Select Case Me._thermowell.ShankStyle
                            Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                                test_max = (5.0!)
                            Case Else
                                test_max = (2.5!)
                        End Select
                        i_test_step = -i_test_step
                    End If
                    ' True means no passing length was found, and the result is then reported as
                    ' 0.
                    Dim _break As Boolean = False

                    ' When the start already equals the end there is nothing to step through, for
                    ' example a current length of exactly 24 on an upward search, and the result
                    ' becomes 0.
                    If test_max = test_min Then
                        _break = True
                    Else
                        ' Bounds are rounded to two decimals and the counter is a Decimal. For
                        ' example, with a step of 0.1 and a current length of 10, the upward
                        ' search tries 10.1, 10.2 and so on up to 24.
                        For length_iteration As Decimal = System.Math.Round(test_min + i_test_step, 2) To System.Math.Round(test_max, 2) Step i_test_step
                            ' Socket weld and SwiftWell connections take the trial value as the
                            ' unsupported length directly, and every other connection takes it as
                            ' the insertion depth. The result further down is read from
                            ' UnsupportedLength in both cases.
                            If test_report.ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Socket_Weld Or test_report.ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell Then
                                test_report.ThermowellConfiguration.UnsupportedLength = System.Math.Round(length_iteration, 2)
                            Else
                                test_report.ThermowellConfiguration.InsertionDepth = System.Math.Round(length_iteration, 2)
                            End If
                            ' Upward search: the first failing trial is undone by one step,
                            ' leaving the last passing length on the copy. Continuing the example,
                            ' if 10.4 is the first failure the copy is set back to 10.3. If no
                            ' trial fails, the copy keeps the last length tried.
                            If i_test_step > 0 Then
                                If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Fail Then
                                    If test_report.ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Socket_Weld Or test_report.ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell Then
                                        test_report.ThermowellConfiguration.UnsupportedLength -= i_test_step
                                    Else
                                        test_report.ThermowellConfiguration.InsertionDepth -= i_test_step
                                    End If

                                    Exit For
                                End If
                            Else
                                ' Downward search: the loop stops at the first length that passes,
                                ' and that length becomes the result.
                                If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Pass Then
                                    Exit For
                                ElseIf Convert.ToDouble(Math.Round(length_iteration, 2)) = test_max Then
                                    _break = True
                                End If
                            End If
                        Next
                    End If
                    '2.5 inches If TSS
                    '5 inches if ITS
                    If _break = False Then
                        ' Rounded to two decimals, the same precision as the trial values.
                        theo_max = Math.Round(test_report.ThermowellConfiguration.UnsupportedLength, 2)
                    Else
                        theo_max = 0
                    End If

                Else
                    test_min = 0.0
                    ' Unsuppressed case: the search always walks upwards from the shank-style
                    ' floor to 24 inches.
                    Select Case Me._thermowell.ShankStyle
                        Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                            test_min = (5.0!)
                        Case Else
                            test_min = (2.5!)
                    End Select

                    Dim _break As Boolean = False
                    ' Unlike the suppressed search, the first trial is the floor itself, so a
                    ' failure at the floor can be recognised.
                    For length_iteration As Decimal = System.Math.Round(test_min, 2) To System.Math.Round(test_max, 2) Step i_test_step
                        If test_report.ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Socket_Weld Or test_report.ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell Then
                            test_report.ThermowellConfiguration.UnsupportedLength = System.Math.Round(length_iteration, 2)
                        Else
                            test_report.ThermowellConfiguration.InsertionDepth = System.Math.Round(length_iteration, 2)
                        End If

                        ' The loop stops at the first failing trial. A failure at the floor means
                        ' no length passes and gives 0. Any later failure is undone by one step,
                        ' e.g. a floor of 2.5 and a step of 0.1 that first fails at 6.0 leaves
                        ' 5.9.
                        If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Fail Then
                            If Convert.ToDouble(length_iteration) = test_min Then
                                _break = True
                            Else
                                If test_report.ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.Socket_Weld Or test_report.ThermowellConfiguration.ProcessConnection.Type = ProcessConnection.ProcessConnectionTypes.SwiftWell Then
                                    test_report.ThermowellConfiguration.UnsupportedLength -= i_test_step
                                Else
                                    test_report.ThermowellConfiguration.InsertionDepth -= i_test_step
                                End If
                            End If
                            Exit For
                        End If
                    Next
                    ' If no trial fails, the copy keeps the last length tried, which is at most
                    ' 24.
                    If _break = False Then
                        theo_max = Math.Round(test_report.ThermowellConfiguration.UnsupportedLength, 2)
                    Else
                        theo_max = 0
                    End If
                End If
                ' Example: a result of 10 inches gives 10 / 12 = 0.8333 ft, which converts to
                ' 0.254 m and is multiplied by 100 for 25.4 cm.
                maxUnsupportedLength.First = theo_max
                maxUnsupportedLength.Second = EngineeringUtil.ConvertLength(theo_max / 12, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter) * 100.0
            End If

            ' Clamps to 24 inches, and Second becomes 2 ft in centimetres, 60.96.
            If maxUnsupportedLength.First > 24 Then
                maxUnsupportedLength.First = 24
                maxUnsupportedLength.Second = EngineeringUtil.ConvertLength(2.0!, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter) * 100.0
            End If
            Return maxUnsupportedLength
        End Get
    End Property
    ''' <summary>
    ''' Returns the copy's ProcessFluidVelocity after the search, or an empty Pair when
    ''' _enableTheoreticalMaxFluidVelocityCalc is off or there is no process. Velocities are tried
    ''' in three tiers of step size: the fine step up to the minimum, whole units up to the first
    ''' bound, and tens up to the second bound. The first failing trial is stepped back one
    ''' increment and ends the whole search.
    ''' </summary>
    Public ReadOnly Property TheoreticalMaximumFluidVelocity As Pair
        Get
            Dim fluid_velocity_max As New Pair
            If _enableTheoreticalMaxFluidVelocityCalc = True Then
                If Me._process IsNot Nothing Then
                    Dim test_report As ThermowellDesignReport = Me.DeepCopy
                    ' The tier bounds 40, 400 and 2000 are given in feet per second.
                    Dim min_fluid_velocity As Double = 40.0

                    Dim max_fluid_velocity_slope_1 As Double = 400.0
                    Dim max_fluid_velocity_slope_2 As Double = 2000.0
                    Dim excluded_rating_keys As New List(Of String)
                    Dim exclude_from_max_length_detection As New List(Of String)
                    exclude_from_max_length_detection.Add("Pressure")
                    exclude_from_max_length_detection.Add("Dimensional Limit")
                    Dim theoretical_max_fluid_velocity As Double = 0


                    ' A metric process converts the bounds as lengths, e.g. 40 becomes 12.192, 400
                    ' becomes 121.92 and 2000 becomes 609.6, so the search runs in metres per
                    ' second.
                    If Me.ProcessConfiguration.UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                        min_fluid_velocity = EngineeringUtil.ConvertLength(min_fluid_velocity, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
                        max_fluid_velocity_slope_1 = EngineeringUtil.ConvertLength(max_fluid_velocity_slope_1, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
                        max_fluid_velocity_slope_2 = EngineeringUtil.ConvertLength(max_fluid_velocity_slope_2, EngineeringUtil.LengthUnits.Foot, EngineeringUtil.LengthUnits.Meter)
                    End If

                    ' The search starts at the current velocity only if the design, without the
                    ' excluded ratings, passes now. Otherwise it starts at 0.
                    If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Pass Then
                        theoretical_max_fluid_velocity = Me.ProcessConfiguration.FluidVelocity
                    End If
                    Dim i As Double
                    Dim _break_out As Boolean = False
                    test_report.ProcessConfiguration.FluidVelocity = 0.0    'IMPORTANT
                    ' The search sets velocities itself, so the copy's flow rate must not stand in.
                    test_report.ProcessConfiguration.EnterAsFlow = False

                    'IF CURRENT VELOCITY IS LESS THAN MIN FLUID VELOCITY THEN TEST FOR VELOCITIES IN +0.1 INCREMENTS UP TO 40 FT/S
                    If theoretical_max_fluid_velocity < min_fluid_velocity Then
                        ' Fine tier: steps of DYNAMIC_DRAG_COEFFICIENT from the start velocity to
                        ' just below the minimum. With a step of 0.1 and a passing current
                        ' velocity of 10, trials run 10, 10.1, 10.2. If 10.3 is the first failure,
                        ' the copy is set back to 10.2 and every later tier is skipped.
                        For i = theoretical_max_fluid_velocity To (min_fluid_velocity - Me.DYNAMIC_DRAG_COEFFICIENT) Step Me.DYNAMIC_DRAG_COEFFICIENT
                            test_report.ProcessConfiguration.FluidVelocity = i
                            If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Fail Then
                                test_report.ProcessConfiguration.FluidVelocity = test_report.ProcessConfiguration.FluidVelocity - (Me.DYNAMIC_DRAG_COEFFICIENT)
                                _break_out = True
                                Exit For
                            End If
                        Next
                        ' Reached only when no fine trial failed. This tier restarts at the
                        ' minimum velocity itself, in whole-unit steps up to one below the first
                        ' bound.
                        If _break_out = False Then
                            For i = min_fluid_velocity To (max_fluid_velocity_slope_1 - 1.0) Step (1.0)
                                test_report.ProcessConfiguration.FluidVelocity = i
                                If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Fail Then
                                    test_report.ProcessConfiguration.FluidVelocity = test_report.ProcessConfiguration.FluidVelocity - 1.0!
                                    _break_out = True
                                    Exit For
                                End If
                            Next
                        End If
                        ' Coarse tier in steps of 10 from the first bound up to and including the
                        ' second. If nothing fails here, the copy keeps the last velocity tried.
                        If _break_out = False Then
                            For i = max_fluid_velocity_slope_1 To max_fluid_velocity_slope_2 Step (10.0!)
                                test_report.ProcessConfiguration.FluidVelocity = i
                                If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Fail Then
                                    test_report.ProcessConfiguration.FluidVelocity = test_report.ProcessConfiguration.FluidVelocity - 10.0!
                                    _break_out = True
                                    Exit For
                                End If
                            Next
                        End If
                    ElseIf theoretical_max_fluid_velocity >= min_fluid_velocity And theoretical_max_fluid_velocity < max_fluid_velocity_slope_1 Then
                        ' A start velocity between the minimum and the first bound skips the fine
                        ' tier. The whole-unit tier still begins at the minimum rather than at the
                        ' current velocity.
                        For i = min_fluid_velocity To (max_fluid_velocity_slope_1 - 1) Step (1.0)
                            test_report.ProcessConfiguration.FluidVelocity = i
                            If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Fail Then
                                test_report.ProcessConfiguration.FluidVelocity = test_report.ProcessConfiguration.FluidVelocity - (1.0!)
                                _break_out = True
                                Exit For
                            End If
                        Next
                        If _break_out = False Then
                            For i = max_fluid_velocity_slope_1 To max_fluid_velocity_slope_2 Step (10.0!)
                                test_report.ProcessConfiguration.FluidVelocity = i
                                If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Fail Then
                                    test_report.ProcessConfiguration.FluidVelocity = test_report.ProcessConfiguration.FluidVelocity - (10.0!)
                                    _break_out = True
                                    Exit For
                                End If
                            Next
                        End If
                    ElseIf theoretical_max_fluid_velocity >= max_fluid_velocity_slope_1 Then
                        ' A start velocity at or above the first bound runs only the coarse tier,
                        ' which begins at the first bound.
                        For i = max_fluid_velocity_slope_1 To max_fluid_velocity_slope_2 Step (10.0!)
                            test_report.ProcessConfiguration.FluidVelocity = i
                            If test_report.OverallStatusMinusRatings(exclude_from_max_length_detection) = ThermowellRatingProfileElement.StatusTypes.Fail Then
                                test_report.ProcessConfiguration.FluidVelocity = test_report.ProcessConfiguration.FluidVelocity - (10.0!)
                                _break_out = True
                                Exit For
                            End If
                        Next
                    End If
                    ' Only the copy's final velocity is returned. theoretical_max_fluid_velocity
                    ' serves only to pick the starting tier and velocity.
                    Return test_report.ProcessFluidVelocity
                Else
                    Return New Pair
                End If
            End If
            ' Reached only when the calculation is disabled, so the Pair stays empty.
            Return fluid_velocity_max
        End Get
    End Property
#End Region
#Region "Overall Rating Profile"

#Region "Overall Ratings Details"
    Public ReadOnly Property DoesPass As Boolean
        Get
            ' Only Pass counts, so an Unknown overall status makes this false and DoesNotPass
            ' true.
            Return If(OverallStatus = ThermowellRatingProfileElement.StatusTypes.Pass, True, False)
        End Get
    End Property
    Public ReadOnly Property DoesNotPass As Boolean
        Get
            Return If(DoesPass = True, False, True)
        End Get
    End Property
    ''' <summary>
    ''' Any single failing element fails the whole design. Otherwise any element that cannot be
    ''' determined makes it Unknown. An empty profile passes.
    ''' </summary>
    Public ReadOnly Property OverallStatus As ThermowellRatingProfileElement.StatusTypes
        Get
            Dim result = ThermowellRatingProfileElement.StatusTypes.Pass
            For Each profile_element In ThermowellRatingProfile.ProfileElements.Values
                If profile_element.Status = ThermowellRatingProfileElement.StatusTypes.Fail Then
                    Return ThermowellRatingProfileElement.StatusTypes.Fail
                End If
                If profile_element.Status = ThermowellRatingProfileElement.StatusTypes.Unknown Then result = ThermowellRatingProfileElement.StatusTypes.Unknown
            Next
            Return result
        End Get
    End Property
    Public ReadOnly Property OverallStatusString As String
        Get
            ' Unknown keeps the black default. When the rating cannot be calculated, the overall
            ' status is never evaluated and the purple Incomplete label is returned instead.
            If RatingCalculable Then
                Dim _color = "Black"
                Select Case OverallStatus
                    Case ThermowellRatingProfileElement.StatusTypes.Fail
                        _color = "Red"
                    Case ThermowellRatingProfileElement.StatusTypes.Pass
                        _color = "Green"
                End Select

                Return TextUtil.ApplyStyleClass(OverallStatus.ToString, _color)
            Else
                Return TextUtil.ApplyStyleClass("Incomplete", "Purple")
            End If
        End Get
    End Property
    ''' <summary>
    ''' As the Default property it can be read with index syntax on a report, e.g.
    ''' report("Pressure") gives the overall status ignoring only the Pressure rating.
    ''' </summary>
    Default Public ReadOnly Property OverallStatusMinusRating(excludeRating As String) As ThermowellRatingProfileElement.StatusTypes
        Get
            Dim overall_status_minus_rating As New List(Of String)
            overall_status_minus_rating.Add(excludeRating)
            Return OverallStatusMinusRatings(overall_status_minus_rating)
        End Get
    End Property
    Public ReadOnly Property OverallStatusMinusRatingString(excludeRating As String) As String
        Get
            ' Same colouring as OverallStatusString, applied to the status with one rating left
            ' out.
            If RatingCalculable Then
                Dim _status As ThermowellRatingProfileElement.StatusTypes = OverallStatusMinusRating(excludeRating)
                Dim _color = "Black"
                Select Case _status
                    Case ThermowellRatingProfileElement.StatusTypes.Fail
                        _color = "Red"
                    Case ThermowellRatingProfileElement.StatusTypes.Pass
                        _color = "Green"
                End Select

                Return TextUtil.ApplyStyleClass(_status.ToString, _color)
            Else
                Return TextUtil.ApplyStyleClass("Incomplete", "Purple")
            End If
        End Get
    End Property
    ''' <summary>
    ''' Keys are matched exactly and case-sensitively against the profile keys. A Nothing list is
    ''' handled only by the String variant below. Fail wins, then Unknown, as in OverallStatus.
    ''' </summary>
    Public ReadOnly Property OverallStatusMinusRatings(excludeRatings As List(Of String)) As ThermowellRatingProfileElement.StatusTypes
        Get
            Dim result = ThermowellRatingProfileElement.StatusTypes.Pass
            For Each kv In Me.ThermowellRatingProfile.ProfileElements
                ' An exclusion key that is absent from the profile removes nothing. Excluding
                ' Pressure and Dimensional Limit leaves a Fail or Unknown in the other elements as
                ' the only things that change the result.
                If Not excludeRatings.Contains(kv.Key) Then

                    If kv.Value.Status = ThermowellRatingProfileElement.StatusTypes.Fail Then
                        Return ThermowellRatingProfileElement.StatusTypes.Fail
                    End If
                    If kv.Value.Status = ThermowellRatingProfileElement.StatusTypes.Unknown Then result = ThermowellRatingProfileElement.StatusTypes.Unknown

                End If
            Next
            Return result
        End Get
    End Property
    Public ReadOnly Property OverallStatusMinusRatingsString(excludeRatings As List(Of String)) As String
        Get
            If RatingCalculable Then
                Dim _status As ThermowellRatingProfileElement.StatusTypes = If(excludeRatings Is Nothing, OverallStatus, OverallStatusMinusRatings(excludeRatings))
                Dim _color = "Black"
                Select Case _status
                    Case ThermowellRatingProfileElement.StatusTypes.Fail
                        _color = "Red"
                    Case ThermowellRatingProfileElement.StatusTypes.Pass
                        _color = "Green"
                End Select

                Return TextUtil.ApplyStyleClass(_status.ToString, _color)
            Else
                Return TextUtil.ApplyStyleClass("Incomplete", "Purple")
            End If
        End Get
    End Property

    ''' <summary>
    ''' True only when the rating is calculable, the wake frequency is at or above the inline
    ''' frequency limit, the transverse limit is the controlling one, the inline limit is not
    ''' suppressed, and the inline limit passes cyclic stress. HasWarnings and WarningsString treat
    ''' this case as a warning even though the design passes.
    ''' </summary>
    Public ReadOnly Property PassesCyclicStressTest As Boolean
        Get
            If RatingCalculable Then
                If WakeFrequency >= InlineFrequencyLimit And _
                    ControllingFrequencyLimit = TransverseFrequencyLimit And _
                    InlineFrequencyLimitSuppressed = False And _
                    InlineFrequencyLimitPassCyclicStress = True Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property EnableLowDensityGasWarning As Boolean
        Get
            If RatingCalculable Then
                ' All three must hold: a Reynolds number below 100000, a Scruton number above 64,
                ' and a failing frequency limit status. Nothing is checked when the rating is not
                ' calculable.
                If ReynoldsNumber < 100000 And ScrutonNumber > 64.0 And FrequencyLimitStatus = ThermowellRatingProfileElement.StatusTypes.Fail Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True when the overall status fails or PassesCyclicStressTest holds. These are checked in the
    ''' same order as in WarningsString, so each true result has a matching message. An Unknown
    ''' status alone raises no warning.
    ''' </summary>
    Public ReadOnly Property HasWarnings As Boolean
        Get
            If RatingCalculable Then
                If OverallStatus = ThermowellRatingProfileElement.StatusTypes.Fail Then Return True
                If PassesCyclicStressTest Then Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property NotHasWarnings As Boolean
        Get
            Return If(HasWarnings = True, False, True)
        End Get
    End Property

    Public ReadOnly Property WarningsString As String
        Get
            If RatingCalculable Then
                ' A failure takes precedence over the cyclic stress message, so at most one
                ' message is returned.
                If OverallStatus = ThermowellRatingProfileElement.StatusTypes.Fail Then
                    Dim failed_profiles As New List(Of String)
                    For Each kv In Me.ThermowellRatingProfile.ProfileElements
                        ' Only elements marked Fail are named, in the profile's enumeration order.
                        ' For example, failing Pressure and Dimensional Limit elements produce the
                        ' list "Pressure, Dimensional Limit".
                        If kv.Value.Status = ThermowellRatingProfileElement.StatusTypes.Fail Then
                            failed_profiles.Add(kv.Key)
                        End If
                    Next
                    Return "This configuration failed the following rating profile(s): " & TextUtil.JoinFromListOfString(failed_profiles, ", ")
                End If
                If PassesCyclicStressTest Then Return "This configuration passes the PTC 19.3TW but is not recommended by LANDAVEL.  Reductions in velocity or unsupported length may cause this well to fail."
            End If
            ' Empty when the rating is not calculable or when neither warning applies.
            Return String.Empty
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Passes only when both the root and the step peak oscillating stress are strictly below the
    ''' allowable stress, compared on the First values, so equality fails. Both locations are
    ''' checked whatever the shank style.
    ''' </summary>
    Public ReadOnly Property CyclicStressStatus As ThermowellRatingProfileElement.StatusTypes
        Get
            If PeakCombinedOscillatingStressAtRoot.First < AllowableStress.First And PeakCombinedOscillatingStressAtStep.First < AllowableStress.First Then
                Return ThermowellRatingProfileElement.StatusTypes.Pass
            Else
                Return ThermowellRatingProfileElement.StatusTypes.Fail
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty list when both peak stresses are below the allowable stress, the same
    ''' condition under which CyclicStressStatus passes.
    ''' </summary>
    Public ReadOnly Property CyclicStessLimitStatusNotes As List(Of String)
        Get
            Dim note_list As New List(Of String)

            ' The >= checks mirror the strict < in CyclicStressStatus, so every failing location
            ' gets a note. Metric notes use the Second values and English the First. Any other
            ' unit standard adds no note.
            If PeakCombinedOscillatingStressAtRoot.First >= AllowableStress.First Then
                Select Case OutputUnits
                    Case EngineeringUtil.UnitStandards.Metric
                        note_list.Add("Peak Oscillating Stress at Root (" & Math.Round(PeakCombinedOscillatingStressAtRoot.Second, 3) & " MPa) is greater than allowable stress (" & Math.Round(AllowableStress.Second, 3) & " MPa).")

                    Case EngineeringUtil.UnitStandards.English
                        note_list.Add("Peak Oscillating Stress at Root (" & Math.Round(PeakCombinedOscillatingStressAtRoot.First, 3) & " psi) is greater than allowable stress (" & Math.Round(AllowableStress.First, 3) & " psi).")
                End Select
            End If

            If PeakCombinedOscillatingStressAtStep.First >= AllowableStress.First Then
                Select Case OutputUnits
                    Case EngineeringUtil.UnitStandards.Metric
                        note_list.Add("Peak Oscillating Stress at Step (" & Math.Round(PeakCombinedOscillatingStressAtStep.Second, 3) & " MPa) is greater than allowable stress (" & Math.Round(AllowableStress.Second, 3) & " MPa).")

                    Case EngineeringUtil.UnitStandards.English
                        note_list.Add("Peak Oscillating Stress at Step (" & Math.Round(PeakCombinedOscillatingStressAtStep.First, 3) & " psi) is greater than allowable stress (" & Math.Round(AllowableStress.First, 3) & " psi).")
                End Select
            End If

            Return note_list
        End Get
    End Property

    ''' <summary>
    ''' Compares steady-state Von Mises stresses with the steady-state allowable stress on the First
    ''' values, and only strictly lower stresses pass. Stepped shanks must pass at both the root and
    ''' the step, while every other shank style is checked at the root only. Any case that does not
    ''' return Pass inside the Select falls through to Fail.
    ''' </summary>
    Public ReadOnly Property SteadyStressStatus As ThermowellRatingProfileElement.StatusTypes
        Get
            Dim _stress As Double = Me.AllowableStress_SteadyState.First
            Select Case Me._thermowell.ShankStyle
                Case Is = ThermowellDesignConfiguration.ShankStyleTypes._Step
                    If Me.VonMisesCriteriaStressAtRoot_SteadyState.First < _stress And Me.VonMisesCriteriaStressAtStep_SteadyState.First < _stress Then
                        Return ThermowellRatingProfileElement.StatusTypes.Pass
                    End If
                Case Else
                    If Me.VonMisesCriteriaStressAtRoot_SteadyState.First < _stress Then
                        Return ThermowellRatingProfileElement.StatusTypes.Pass
                    End If
            End Select
            Return ThermowellRatingProfileElement.StatusTypes.Fail
        End Get
    End Property

#End Region

End Class
End Namespace
