' Carries the figures of a wake frequency worksheet as plain auto-properties with no calculation
' or checking. Most are System.Web.UI.Pair objects, each holding two untyped values in First and
' Second, and every one of these stays Nothing until a caller sets it.
Imports System.Web.UI
Imports Shenker.Library

Namespace Core.Engineering.Thermowells
Public Class WakeFrequencyWorksheetProfile
    Inherits ObjectBase
#Region "Properties"
    Public Property Modulus As Pair
    Public Property MaxAllowableStress As Pair
    Public Property FatigueLimit As Pair
    Public Property SecondMoment As Pair
    Public Property MassPerUnitLength As Pair
    Public Property AllowableStressAtRoot As Pair
    Public Property PeakOscillatingStressAtRoot As Pair
    Public Property AllowableStressAtStep As Pair
    Public Property PeakOscillatingStressAtStep As Pair
    Public Property AllowableStressAtRootSteady As Pair
    Public Property AllowableStressAtStepSteady As Pair
    Public Property VonMisesCriteriaStressAtRoot As Pair
    Public Property VonMisesCriteriaStressAtStep As Pair
    ''' <summary>
    ''' These three frequency figures are plain doubles rather than pairs, and they start at 0.
    ''' </summary>
    Public Property ControllingFrequencyLimit As Double
    Public Property InstalledNaturalFrequency As Double
    Public Property WakeFrequency As Double
    Public Property PressureRating As Pair
    Public Property GaugePressure As Pair
#End Region
#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region
End Class
End Namespace
