' Models a fluid state on top of Substance by adding a nullable absolute pressure in psia and a
' nullable viscosity, with an MPa view of the pressure. The constructors either leave the state
' empty, set standard conditions, or take an explicit temperature and pressure. ObjectGraph writes
' the base fields and then these two into a JObject under an optional key prefix, skipping unset
' values. FillFromObjectGraph reads them back in the same order with the same prefix.
Imports System.Runtime.CompilerServices
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities
Imports Newtonsoft.Json.Linq
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Substances.Fluids

    <Serializable()>
    Public Class Fluid
        Inherits Substance
        Implements IFluid

        ''' <summary>At 1 atm = 14.6959 psia</summary>
        Public Const STANDARD_PRESSURE As Double = 14.6959
        ''' <summary>At 32°F = 0°C</summary>
        Public Const STANDARD_TEMPERATURE As Integer = 32

        Public Sub New()
            ' The parameterless form does not apply standard conditions, so pressure stays
            ' Nothing, whereas Steam's parameterless constructor passes True.
            Me.New(False)
        End Sub

        Public Sub New(atSTP As Boolean)
            MyBase.New()

            If (atSTP) Then
                ' Temperature is stored in Rankine, so the 32°F standard is converted before it is
                ' assigned.
                Me.AbsoluteTemperature = CDec(EngineeringUtil.ConvertTemp(STANDARD_TEMPERATURE, EngineeringUtil.TemperatureUnits.DegF, EngineeringUtil.TemperatureUnits.Rankin))
                ' This is the same value as STANDARD_PRESSURE, written as a Decimal literal
                ' because the property is Decimal?.
                Me.AbsolutePressure = 14.6959D
            End If
        End Sub

        Public Sub New(absoluteTemperature As Decimal?, absolutePressure As Decimal?)
            MyBase.New()

            Me.AbsoluteTemperature = absoluteTemperature
            Me.AbsolutePressure = absolutePressure
        End Sub

#Region "Properties"

        Private _absolutePressure As Decimal?
        Public Property AbsolutePressure As Decimal? Implements IFluid.AbsolutePressure
            Get
                Return Me._absolutePressure
            End Get
            Set(ByVal Value As Decimal?)
                Me._absolutePressure = Value
            End Set
        End Property


        Public ReadOnly Property AbsolutePressure_MPa As Decimal?
            Get
                Dim presPsi As Decimal? = Me.AbsolutePressure
                If presPsi.HasValue Then
                    ' A null pressure stays null; otherwise the psia value goes through Double and
                    ' back, so 14.6959 psia gives about 0.1013 MPa.
                    Return CDec(EngineeringUtil.ConvertPressure(CDbl(presPsi), EngineeringUtil.PressureUnits.Psi, EngineeringUtil.PressureUnits.MPa))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private _viscosity As Decimal?
        Public Property Viscosity As Decimal? Implements IFluid.Viscosity
            Get
                Return Me._viscosity
            End Get
            Set(ByVal Value As Decimal?)
                Me._viscosity = Value
            End Set
        End Property

#End Region

#Region " Shared Methods "

#End Region

#Region " Public Methods "


#End Region

#Region " Conversion Methods "

        Public Overrides ReadOnly Property ObjectGraph As JObject
            Get
                Return Me.ObjectGraph(String.Empty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectGraph(ByVal keyPrefix As String) As JObject
            Get
                ' Base fields come first, and each key is the prefix plus the property name, so
                ' the prefix "Inlet" yields "InletAbsolutePressure". JObject.Add throws if that
                ' key is already present.
                Dim jObj As JObject = MyBase.ObjectGraph(keyPrefix)
                If Me.AbsolutePressure.HasValue Then
                    jObj.Add($"{keyPrefix}{NameOf(AbsolutePressure)}", CType(Me.AbsolutePressure, JToken))
                End If
                If Me.Viscosity.HasValue Then
                    jObj.Add($"{keyPrefix}{NameOf(Viscosity)}", CType(Me.Viscosity, JToken))
                End If
                Return jObj
            End Get
        End Property

        Public Overrides Sub FillFromObjectGraph(jObj As JObject)
            Me.FillFromObjectGraph(jObj, String.Empty)
        End Sub

        Public Overloads Overrides Sub FillFromObjectGraph(jObj As JObject, keyPrefix As String)
            MyBase.FillFromObjectGraph(jObj, keyPrefix)
            ' A missing key returns the String.Empty default, which fails IsNumeric, so the
            ' property keeps its current value instead of being cleared.
            Dim objValue As String = AppHelper.ParseJSONObjectValue(jObj, $"{keyPrefix}{NameOf(AbsolutePressure)}", String.Empty)
            If IsNumeric(objValue) Then
                ' Parsing goes through Double, so the stored Decimal carries only Double
                ' precision.
                Me.AbsolutePressure = CDec(TextUtil.ParseDbl(objValue))
            End If
            objValue = AppHelper.ParseJSONObjectValue(jObj, $"{keyPrefix}{NameOf(Viscosity)}", String.Empty)
            If IsNumeric(objValue) Then
                Me.Viscosity = CDec(TextUtil.ParseDbl(objValue))
            End If
        End Sub

#End Region

    End Class

End Namespace
