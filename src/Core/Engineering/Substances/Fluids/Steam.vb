Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Substances.Fluids
    Public Class Steam
        Inherits Water

#Region " Constructors "

        ''' <summary>
        ''' Builds steam from a gauge reading. For both unit standards the temperature ends in
        ''' Kelvin and the pressure in absolute MPa.
        ''' </summary>
        Public Shared Function GetSteam(temp As Double, gaugePressure As Double, unitStandard As EngineeringUtil.UnitStandards) As Steam

            Dim absTemp As Double
            Dim absPres As Double

            If (unitStandard = EngineeringUtil.UnitStandards.Metric) Then
                absTemp = EngineeringUtil.ConvertTemp(temp, EngineeringUtil.TemperatureUnits.DegC, EngineeringUtil.TemperatureUnits.Kelvin)
                ' Metric gauge pressure is taken as MPa, and 1 atm (about 0.1013 MPa) is added
                ' after converting.
                absPres = gaugePressure + EngineeringUtil.ConvertPressure(Fluid.STANDARD_PRESSURE, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
            Else
                absTemp = EngineeringUtil.ConvertTemp(temp, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.Kelvin)
                ' Imperial gauge psi gets 14.6959 added before converting, so 100 psig becomes
                ' 114.6959 psia, about 0.791 MPa.
                absPres = EngineeringUtil.ConvertPressure(gaugePressure + Fluid.STANDARD_PRESSURE, EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa)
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
