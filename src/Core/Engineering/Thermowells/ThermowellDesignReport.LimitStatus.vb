' Turns computed thermowell quantities into pass/fail statuses and readable notes for the design
' report. Each check compares a computed value with its limit. Status properties return Pass or
' Fail. Notes properties return a list of messages that stays empty while the value is within its
' limit. Stress and pressure values come as Pair objects, whose message text shows First as psi
' and Second as MPa. The pressure checks switch between an inclusive and a strict comparison based
' on _flangeIsLowestPressureRating.
Imports Shenker.Library
Imports System.Web.UI
Imports LANDAVEL.Apps.Common.Core.DataLibrary
Imports LANDAVEL.Apps.Common.Core.Account
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Thermowells


Partial Public Class ThermowellDesignReport
    Inherits LANDAVELAccountChild

#Region "Load, Save, Delete"

#End Region

#Region "Properties"

    ReadOnly Property SteadyStressLimitStatusNotes As List(Of String)
        Get
            ' The allowable stress Pair is fetched once per read and reused by every comparison
            ' below, so root and step are judged against the same limit.
            Dim psi As Pair = AllowableStress_SteadyState()
            Dim result As New List(Of String)

            ' Step shanks are checked at both the root and the step, while every other shank style
            ' is checked only at the root, so at most two notes can result.
            Select Case _thermowell.ShankStyle
                Case ThermowellDesignConfiguration.ShankStyleTypes._Step
                    ' Metric output compares and prints the Second members; any other unit
                    ' standard uses First, so the chosen units also pick which values are
                    ' compared.
                    Select Case OutputUnits
                        Case EngineeringUtil.UnitStandards.Metric
                            ' The test is >=, so a stress exactly equal to the allowable still
                            ' adds a note; for example, a root stress of 20000 psi against an
                            ' allowable of 20000 psi produces one.
                            If VonMisesCriteriaStressAtRoot_SteadyState.Second >= psi.Second Then
                                result.Add("Von Mises Criteria Stress (Steady State) at Root (" & Math.Round(VonMisesCriteriaStressAtRoot_SteadyState.Second, 3) & " MPa) is greater than allowable stress (" & Math.Round(psi.Second, 3) & " MPa).")
                            End If
                            If VonMisesCriteriaStressAtStep_SteadyState.Second >= psi.Second Then
                                result.Add("Von Mises Criteria Stress (Steady State) at Step (" & Math.Round(VonMisesCriteriaStressAtStep_SteadyState.Second, 3) & " MPa) is greater than allowable stress (" & Math.Round(psi.Second, 3) & " MPa).")
                            End If
                        Case Else
                            If VonMisesCriteriaStressAtRoot_SteadyState.First >= psi.First Then
                                result.Add("Von Mises Criteria Stress (Steady State) at Root (" & Math.Round(VonMisesCriteriaStressAtRoot_SteadyState.First, 3) & " psi) is greater than allowable stress (" & Math.Round(psi.First, 3) & " psi).")
                            End If
                            If VonMisesCriteriaStressAtStep_SteadyState.First >= psi.First Then
                                result.Add("Von Mises Criteria Stress (Steady State) at Step (" & Math.Round(VonMisesCriteriaStressAtStep_SteadyState.First, 3) & " psi) is greater than allowable stress (" & Math.Round(psi.First, 3) & " psi).")
                            End If
                    End Select
                ' Non-step styles repeat the root check alone, with the same unit split as above.
                Case Else
                    Select Case OutputUnits
                        Case EngineeringUtil.UnitStandards.Metric
                            If VonMisesCriteriaStressAtRoot_SteadyState.Second >= psi.Second Then
                                result.Add("Von Mises Criteria Stress (Steady State) at Root (" & Math.Round(VonMisesCriteriaStressAtRoot_SteadyState.Second, 3) & " MPa) is greater than allowable stress (" & Math.Round(psi.Second, 3) & " MPa).")
                            End If
                        Case Else
                            If VonMisesCriteriaStressAtRoot_SteadyState.First >= psi.First Then
                                result.Add("Von Mises Criteria Stress (Steady State) at Root (" & Math.Round(VonMisesCriteriaStressAtRoot_SteadyState.First, 3) & " psi) is greater than allowable stress (" & Math.Round(psi.First, 3) & " psi).")
                            End If
                    End Select
            End Select



            ' An empty list means no steady-state stress limit was reached.
            Return result
        End Get
    End Property

    ReadOnly Property FrequencyLimitStatus As Thermowells.ThermowellRatingProfileElement.StatusTypes
        Get
            ' Pass requires the wake frequency to be strictly below the limit, so 120 Hz against a
            ' 120 Hz limit returns Fail.
            If WakeFrequency < ControllingFrequencyLimit Then
                Return ThermowellRatingProfileElement.StatusTypes.Pass
            Else
                Return ThermowellRatingProfileElement.StatusTypes.Fail
            End If
        End Get
    End Property

    ReadOnly Property FrequencyLimitStatusNotes As List(Of String)
        Get
            Dim result As New List(Of String)
            ' Uses the complement of the status test, so a note is added exactly when
            ' FrequencyLimitStatus returns Fail.
            If WakeFrequency >= ControllingFrequencyLimit Then
                result.Add("Wake Frequency (" & Math.Round(WakeFrequency, 3) & " Hz) is greater than controlling frequency limit (" & Math.Round(ControllingFrequencyLimit, 3) & " Hz).")
            End If
            Return result
        End Get
    End Property

    ReadOnly Property PressureLimitStatus As Thermowells.ThermowellRatingProfileElement.StatusTypes
        Get
            ' The rating is read into ti before the flag is tested, and the comparisons below use
            ' only First, whatever OutputUnits is.
            Dim ti As Pair = PressureRatingOfThermowell
            ' When the flange is the lowest rating, a process pressure equal to the rating passes;
            ' otherwise it must be strictly lower. With 285 psi against a 285 psi rating, the
            ' flange case passes and the other case fails.
            If _flangeIsLowestPressureRating Then
                If ProcessPressure.First <= ti.First Then
                    Return ThermowellRatingProfileElement.StatusTypes.Pass
                End If
            Else
                If ProcessPressure.First < ti.First Then
                    Return ThermowellRatingProfileElement.StatusTypes.Pass
                End If
            End If


            ' Reached whenever the applicable comparison above is false.
            Return ThermowellRatingProfileElement.StatusTypes.Fail
        End Get
    End Property

    ReadOnly Property PressureLimitStatusNotes As List(Of String)
        Get
            Dim result As New List(Of String)

            ' Same thresholds as PressureLimitStatus, so a note appears exactly when that property
            ' returns Fail. The comparison always uses First; OutputUnits only picks which member
            ' is printed. Reading the rating first sets _flangeIsLowestPressureRating.
            Dim rating As Pair = PressureRatingOfThermowell
            If _flangeIsLowestPressureRating Then
                ' Strict > pairs with the <= in the status check, so equal pressures produce no
                ' note here.
                If ProcessPressure.First > PressureRatingOfThermowell.First Then
                    Select Case OutputUnits
                        Case EngineeringUtil.UnitStandards.Metric
                            result.Add("Process Pressure (" & Math.Round(ProcessPressure.Second, 3) & " MPa) is greater than the pressure rating of the configured thermowell (" & Math.Round(PressureRatingOfThermowell.Second, 3) & " MPa).")
                        Case Else
                            result.Add("Process Pressure (" & Math.Round(ProcessPressure.First, 3) & " psi) is greater than the pressure rating of the configured thermowell (" & Math.Round(PressureRatingOfThermowell.First, 3) & " psi).")
                    End Select
                End If
            Else
                ' The >= here pairs with the strict < of the non-flange status check, and the
                ' message wording says "greater than or equal" to match.
                If ProcessPressure.First >= PressureRatingOfThermowell.First Then
                    Select Case OutputUnits
                        Case EngineeringUtil.UnitStandards.Metric
                            result.Add("Process Pressure (" & Math.Round(ProcessPressure.Second, 3) & " MPa) is greater than or equal to the pressure rating of the configured thermowell (" & Math.Round(PressureRatingOfThermowell.Second, 3) & " MPa).")
                        Case Else
                            result.Add("Process Pressure (" & Math.Round(ProcessPressure.First, 3) & " psi) is greater than or equal to the pressure rating of the configured thermowell (" & Math.Round(PressureRatingOfThermowell.First, 3) & " psi).")
                    End Select
                End If
            End If


            ' An empty list means the process pressure is within the applicable rating.
            Return result
        End Get
    End Property

#End Region

End Class

End Namespace
