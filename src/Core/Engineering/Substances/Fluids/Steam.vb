Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Substances.Fluids
    Public Class Steam
        Inherits Water

#Region " Constructors "

        ''' <summary>
        ''' Builds steam from a gauge reading. For both unit standards the temperature ends in
        ''' Rankine and the pressure in psia, the units Substance and Fluid store.
        ''' </summary>
        Public Shared Function GetSteam(temp As Double, gaugePressure As Double, unitStandard As EngineeringUtil.UnitStandards) As Steam

            Dim absTemp As Double
            Dim absPres As Double

            If (unitStandard = EngineeringUtil.UnitStandards.Metric) Then
                absTemp = EngineeringUtil.ConvertTemp(temp, EngineeringUtil.TemperatureUnits.DegC, EngineeringUtil.TemperatureUnits.Rankin)
                ' Metric gauge pressure is taken as MPa, converted to psi, and 1 atm (14.6959 psi)
                ' is added.
                absPres = EngineeringUtil.ConvertPressure(gaugePressure, EngineeringUtil.PressureUnits.MPa, EngineeringUtil.PressureUnits.Psi) + Fluid.STANDARD_PRESSURE
            Else
                absTemp = EngineeringUtil.ConvertTemp(temp, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.Rankin)
                ' Imperial gauge psi gets 14.6959 added, so 100 psig becomes 114.6959 psia, about
                ' 0.791 MPa.
                absPres = gaugePressure + Fluid.STANDARD_PRESSURE
            End If

            Return New Steam(CDec(absTemp), CDec(absPres))
        End Function

        ''' <summary>
        ''' Unlike Fluid, the parameterless constructor starts at standard conditions.
        ''' </summary>
        Public Sub New()
            Me.New(True)
        End Sub

        Public Sub New(atSTP As Boolean)
            MyBase.New(atSTP)
        End Sub

        Public Sub New(absoluteTemperature As Decimal?, absolutePressure As Decimal?)
            MyBase.New(absoluteTemperature, absolutePressure)
        End Sub

#End Region

#Region " Shared Methods "

#End Region

#Region " Conversion Methods "


#End Region

    End Class
End Namespace
