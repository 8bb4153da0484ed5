' Holds the conditions of a configuration tied to a thermowell design project: fluid kind and
' free-text name, unit standard, maximum temperature and pressure, pipe, flow rate, velocity,
' density, viscosity and entry flags. Unlike Process, every value here is a plain stored Double.
' Velocity and flow rate are converted only on demand through the shared helpers, which use the
' pipe's inner radius and a density rebuilt from FluidSpecificVolume in the configuration's
' UnitStandard. The validators compare MaxTemperature with a material's Fahrenheit data range,
' converting the bounds to Celsius first when UnitStandard is Metric, so MaxTemperature is
' expected in the configuration's own units.
Imports LANDAVEL.Apps.Common.Core.Engineering.Thermowells
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Processes

    <Serializable> Public Class ProcessConfiguration : Inherits Core.Member.LANDAVELMemberChild

#Region " Class Variables "

        Private _project As ThermowellDesignProject

        ' Conditions
        Private _processFluid As ProcessFluids
        Private _processFluidOther As String

        ''' <summary>
        ''' Defaults to English; decides the units passed to the flow helpers and whether the
        ''' validators convert material bounds to Celsius.
        ''' </summary>
        Private _unitStandard As EngineeringUtil.UnitStandards

        ''' <summary>
        ''' Plain Double, so an unset value is 0 and is still checked by the validators.
        ''' </summary>
        Private _maxTemperature As Double
        Private _maxPressure As Double

        ' Pipe
        Private _pipe As Pipe

        ' Flow & Velocity

        Private _flowRate As Double

        Private _fluidVelocity As Double

        Private _fluidDensity As Double
        Private _fluidViscosity As Double
        Private _viscosityUnknown As Boolean

        ''' <summary>
        ''' Starts True; the shared flow helpers take their input as an argument and do not consult
        ''' it.
        ''' </summary>
        Private _enterAsFlow As Boolean

#End Region

#Region " Construction "

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(id As String)
            Me.New(id, String.Empty)
        End Sub


        ''' <summary>
        ''' All constructors end here; the project and pipe are created so Pipe.InnerRadius can be
        ''' read on a new instance, and the fluid kind starts as Other.
        ''' </summary>
        Public Sub New(id As String, name As String)
            MyBase.New(id, name)

            _unitStandard = EngineeringUtil.UnitStandards.English

            _project = New ThermowellDesignProject

            _pipe = New Pipe

            _enterAsFlow = True
        End Sub

#End Region

#Region " Pipe Properties "

        Public Property Project() As ThermowellDesignProject
            Get
                Return _project
            End Get
            Set(value As ThermowellDesignProject)
                _project = value
            End Set
        End Property

#End Region

#Region " Process Condtions "

        Public Enum ProcessFluids
            Other = 0
            Steam
            Liquid
            Gas
        End Enum

        Public Enum PropertyTypes
            Length = 0
            Weight
            Temperature
            Pressure
            Density
            Viscosity
        End Enum

        Public Property ProcessFluid() As ProcessFluids
            Get
                Return _processFluid
            End Get
            Set(value As ProcessFluids)
                _processFluid = value
            End Set
        End Property
        Public Property ProcessFluidOther() As String
            Get
                Return _processFluidOther
            End Get
            Set(value As String)
                _processFluidOther = value
            End Set
        End Property
        Public ReadOnly Property ProcessFluidString() As String
            Get
                ' Other, Gas and Liquid append the free-text name when present, e.g. Liquid with
                ' ProcessFluidOther "Brine" gives "Liquid: Brine"; Steam reaches Case Else and
                ' never shows the free text.
                Select Case _processFluid
                    Case ProcessFluids.Other
                        Return "Other" & IIf(Not String.IsNullOrEmpty(_processFluidOther), ": " & _processFluidOther, String.Empty)
                    Case ProcessFluids.Gas
                        Return "Gas" & IIf(Not String.IsNullOrEmpty(_processFluidOther), ": " & _processFluidOther, String.Empty)
                    Case ProcessFluids.Liquid
                        Return "Liquid" & IIf(Not String.IsNullOrEmpty(_processFluidOther), ": " & _processFluidOther, String.Empty)
                    Case Else
                        Return TextUtil.GetParsedOnTitleCase(_processFluid.ToString)
                End Select
            End Get
        End Property
        Public ReadOnly Property ProcessFluidShortString() As String
            Get
                ' Other, Gas and Liquid show only the free text when present, else the formatted
                ' enum name; Steam always shows the formatted enum name.
                Select Case _processFluid
                    Case ProcessFluids.Other
                        Return IIf(Not String.IsNullOrEmpty(_processFluidOther), _processFluidOther, TextUtil.GetParsedOnTitleCase(_processFluid.ToString))
                    Case ProcessFluids.Gas
                        Return IIf(Not String.IsNullOrEmpty(_processFluidOther), _processFluidOther, TextUtil.GetParsedOnTitleCase(_processFluid.ToString))
                    Case ProcessFluids.Liquid
                        Return IIf(Not String.IsNullOrEmpty(_processFluidOther), _processFluidOther, TextUtil.GetParsedOnTitleCase(_processFluid.ToString))
                    Case Else
                        Return TextUtil.GetParsedOnTitleCase(_processFluid.ToString)
                End Select
            End Get
        End Property

        Public Property UnitStandard() As EngineeringUtil.UnitStandards
            Get
                Return _unitStandard
            End Get
            Set(value As EngineeringUtil.UnitStandards)
                _unitStandard = value
            End Set
        End Property

        Public Property MaxTemperature() As Double
            Get
                Return _maxTemperature
            End Get
            Set(value As Double)
                _maxTemperature = value
            End Set
        End Property

        Public Property MaxPressure() As Double
            Get
                Return _maxPressure
            End Get
            Set(value As Double)
                _maxPressure = value
            End Set
        End Property

        Public Property Pipe() As Pipe
            Get
                Return _pipe
            End Get
            Set(value As Pipe)
                _pipe = value
            End Set
        End Property

#End Region

#Region " Process Flow & Velocity "

        Public Property FlowRate() As Double
            Get
                Return _flowRate
            End Get
            Set(value As Double)
                _flowRate = value
            End Set
        End Property

        Public Property FluidVelocity() As Double
            Get
                Return _fluidVelocity
            End Get
            Set(value As Double)
                _fluidVelocity = value
            End Set
        End Property


#End Region

#Region " Process Fluid "

        Public Property FluidDensity() As Double
            Get
                Return _fluidDensity
            End Get
            Set(value As Double)
                _fluidDensity = value
            End Set
        End Property

        Public ReadOnly Property FluidSpecificVolume() As Double
            Get
                ' Specific volume is the reciprocal of density, e.g. 62.4 gives about 0.016026;
                ' zero or negative density yields 0 rather than an infinite or negative value.
                If _fluidDensity > 0 Then
                    Return 1 / _fluidDensity
                Else
                    Return 0
                End If
            End Get
        End Property

        Public Property FluidViscosity() As Double
            Get
                Return _fluidViscosity
            End Get
            Set(value As Double)
                _fluidViscosity = value
            End Set
        End Property

        Public Property EnterAsFlow() As Boolean
            Get
                Return _enterAsFlow
            End Get
            Set(value As Boolean)
                _enterAsFlow = value
            End Set
        End Property

        Public Property ViscosityUnknown() As Boolean
            Get
                Return _viscosityUnknown
            End Get
            Set(value As Boolean)
                _viscosityUnknown = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the argument, not the stored FlowRate; density is rebuilt from FluidSpecificVolume
        ''' via GetDensity, and the inner radius is divided by 12 under every UnitStandard before
        ''' the configuration's unit standard is passed on.
        ''' </summary>
        Public Shared Function GetVelocityFromFlowRate(pConfig As ProcessConfiguration, fluidFlowRate As Double) As Double
            Dim pInnerRadius As Double = pConfig.Pipe.InnerRadius / 12
            Return EngineeringUtil.GetFluidVelocity(pInnerRadius, EngineeringUtil.GetDensity(pConfig.FluidSpecificVolume), fluidFlowRate, pConfig.UnitStandard)
        End Function

        ''' <summary>
        ''' Inverse of GetVelocityFromFlowRate with the same radius and density inputs, using the
        ''' velocity argument rather than the stored FluidVelocity.
        ''' </summary>
        Public Shared Function GetFlowRateFromVelocity(pConfig As ProcessConfiguration, fluidVelocity As Double) As Double
            Dim pInnerRadius As Double = pConfig.Pipe.InnerRadius / 12
            Return EngineeringUtil.GetFluidFlowRate(pInnerRadius, EngineeringUtil.GetDensity(pConfig.FluidSpecificVolume), fluidVelocity, pConfig.UnitStandard)
        End Function

#End Region

#Region " Validators "

        ''' <summary>
        ''' A Nothing material passes; otherwise MaxTemperature must lie within the material's data
        ''' range, e.g. in English units with a range of -20 to 800, 900 fails and 450 passes.
        ''' </summary>
        Public Function ValidateMaterial(mat As Materials.Material) As Boolean
            If mat IsNot Nothing Then
                Dim lowestTempF As Double = mat.LowestDataTempF
                Dim highestTempF As Double = mat.HighestDataTempF
                ' The material data is in Fahrenheit, so under Metric both bounds are converted to
                ' Celsius to match MaxTemperature while the variables keep their F names.
                If UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                    lowestTempF = EngineeringUtil.ConvertTemp(lowestTempF, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.DegC)
                    highestTempF = EngineeringUtil.ConvertTemp(highestTempF, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.DegC)
                End If
                ' Or evaluates both comparisons; either one being True fails the material, and a
                ' value equal to a bound passes.
                If Me.MaxTemperature < lowestTempF Or Me.MaxTemperature > highestTempF Then Return False
            End If
            Return True
        End Function

        Public Function ValidateFlangeMaterial(mat As Materials.Material, flangeRating As Double) As Boolean
            ' Requires the general range check first; then a rating of 0 or less fails, and a
            ' Nothing material with a positive rating passes.
            If ValidateMaterial(mat) Then
                If flangeRating > 0 Then
                    If mat IsNot Nothing Then
                        ' Bounds for this flange rating, converted the same way as in
                        ' ValidateMaterial.
                        Dim lowestTempAtClassF As Double = mat.LowestFlangeWorkingPressuresDataTempF(flangeRating)
                        Dim highestTempAtClassF As Double = mat.HighestFlangeWorkingPressuresDataTempF(flangeRating)
                        If UnitStandard = EngineeringUtil.UnitStandards.Metric Then
                            lowestTempAtClassF = EngineeringUtil.ConvertTemp(lowestTempAtClassF, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.DegC)
                            highestTempAtClassF = EngineeringUtil.ConvertTemp(highestTempAtClassF, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.DegC)
                        End If
                        If Me.MaxTemperature < lowestTempAtClassF Or Me.MaxTemperature > highestTempAtClassF Then Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If

            Return True

        End Function

#End Region

    End Class

End Namespace
