Imports LANDAVEL.Apps.Common.Core.Engineering.Exceptions
Namespace Core.Engineering.Probes.ProbeTypes

    ''' <summary>
    ''' Thermocouple. The millivolt output is a polynomial in degC, and its coefficients come from
    ''' the last range whose Start is not above the temperature.
    ''' </summary>
    Public Class TCType : Inherits ProbeType

        Public Enum Types
            Unknown
            J
            K
            T
            E
            N
            B
            R
            S
            C
            A
        End Enum

        Public Enum MetalTypes
            Noble
            Base
        End Enum

        Private _ranges As List(Of TCTypeRange)
        Private _type As Types
        Private I As Integer

        Public Sub New()
            ' Unknown type with unbounded limits and no ranges, so Convert_CtoMV returns 0.
            Me.New(Types.Unknown, "", "", Double.MinValue, Double.MaxValue)
        End Sub

        Public Sub New(type As Types)
            Me.New(type, "", "", Double.MinValue, Double.MaxValue)
        End Sub

        Public Sub New(type As Types, name As String, description As String, lowlimitDegC As Double, highlimitDegC As Double)
            Me.New(type, name, description, lowlimitDegC, highlimitDegC, lowlimitDegC, highlimitDegC)
        End Sub

        Public Sub New(type As Types, name As String, description As String, lowlimitDegC As Double, highlimitDegC As Double, practicalLowLimitDegC As Double, practicalHighLimitDegC As Double)
            MyBase.New(ProbeType.ProbeTypeFamilies.TC, name, description, lowlimitDegC, highlimitDegC, practicalLowLimitDegC, practicalHighLimitDegC)
            Me.Type = type
            ' Starts empty. Ranges must be added in ascending Start order, because Convert_CtoMV
            ' depends on that order.
            _ranges = New List(Of TCTypeRange)
        End Sub

        ''' <summary>
        ''' The enumerated type of this TC.
        ''' </summary>
        ''' <value>Types enumeration value.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Type() As Types
            Get
                Return _type
            End Get
            Set(ByVal value As Types)
                _type = value
            End Set
        End Property

        ''' <summary>
        ''' The enumerated MetalType of this TC.
        ''' </summary>
        ''' <value>MetalTypes enumeration value.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MetalType() As MetalTypes
            Get
                ' Worked out from Type on every read, so changing Type also changes MetalType.
                Return GetMetalType(_type)
            End Get
        End Property

        ''' <summary>
        ''' Exposes the live list, so anything added or replaced here must keep the ascending Start
        ''' order.
        ''' </summary>
        Public Property Ranges() As List(Of TCTypeRange)
            Get
                Return _ranges
            End Get
            Set(ByVal value As List(Of TCTypeRange))
                _ranges = value
            End Set
        End Property

        ''' <summary>
        ''' Generates string names of recognized TC types.
        ''' </summary>
        ''' <param name="type">The TC type to generate name.</param>
        ''' <param name="format">Short = J, Long = Type J</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetTCType(type As Types, format As String) As String

            ' Only a value equal to "short" gives the bare letter, such as J. Anything else gives
            ' "Type J".
            If format = "short" Then
                Return type.ToString()
            Else
                Return "Type " & type.ToString()
            End If

        End Function

        ''' <summary>
        ''' Converts a string to an TC type.  Must be of short form (i.e. J, K, T, etc).
        ''' </summary>
        ''' <param name="type">The name to convert.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function ConvertType(type As String) As Types

            ' Accepts the letter or "Type X" in any case. A Nothing argument throws
            ' NullReferenceException here.
            Dim ltype As String = type.ToLower()

            Select Case ltype
                Case "j", "type j" : Return Types.J
                Case "k", "type k" : Return Types.K
                Case "t", "type t" : Return Types.T
                Case "e", "type e" : Return Types.E
                Case "n", "type n" : Return Types.N
                Case "b", "type b" : Return Types.B
                Case "r", "type r" : Return Types.R
                Case "s", "type s" : Return Types.S
                Case "c", "type c" : Return Types.C
                Case "a", "type a" : Return Types.A
                Case Else : Return Types.Unknown
            End Select

        End Function

        ''' <summary>
        ''' Creates a new TCType object of the correct type based on the provided type.
        ''' </summary>
        ''' <param name="type">The enumerated type of TC to create.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetTypeObject(type As Types) As TCType

            ' Type S is built from the class Type_S. Unknown, or any value not listed, gives a
            ' bare TCType with no ranges.
            Select Case type
                Case Types.J : Return New TypeJ
                Case Types.K : Return New TypeK
                Case Types.T : Return New TypeT
                Case Types.E : Return New TypeE
                Case Types.N : Return New TypeN
                Case Types.B : Return New TypeB
                Case Types.S : Return New Type_S
                Case Types.R : Return New TypeR
                Case Types.C : Return New TypeC
                Case Types.A : Return New TypeA
            End Select

            Return New TCType

        End Function

        ''' <summary>
        ''' Converts a temperature Celsius to milli-volts.
        ''' </summary>
        ''' <param name="degC">The temperature to convert.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Overridable Function Convert_CtoMV(degC As Double) As Double

            Dim result As Double

            ' Stays in use when no range Start is at or below degC. Its empty coefficient list
            ' makes the result 0.
            Dim currRange As New TCTypeRange

            ' The bounds are inclusive, so exactly LowLimitDegC or HighLimitDegC converts without
            ' throwing.
            If degC < Me.LowLimitDegC Then
                Throw New ProbeTypeRangeException(ProbeTypeRangeException.Limits.Low)
            End If

            If degC > Me.HighLimitDegC Then
                Throw New ProbeTypeRangeException(ProbeTypeRangeException.Limits.High)
            End If

            'Check the temperature against all of the defined regions and keep 
            'the successful currRange.
            For Each rng In Me.Ranges
                ' The scan stops at the first Start above degC, so the last range reached is used.
                ' For Type B, 700 degC passes Starts 0 and 630.615 and uses the second range.
                If degC >= rng.Start Then
                    currRange = rng
                Else
                    Exit For
                End If
            Next

            'Evaluate result within the currRange
            Dim i As Integer
            ' Index i multiplies degC^i. degC^0 is 1 even at 0 degC, so coefficient 0 is the
            ' constant term. For example, coefficients 0, 0.04 and 0.0001 at 100 degC give 4 + 1 =
            ' 5 mV.
            For i = 0 To currRange.Coefficients.Count - 1
                result = result + currRange.Coefficients(i) * (degC ^ i)
            Next

            Return result

        End Function

        ''' <summary>
        ''' Converts a temperature in degrees Fahrenheit to milli-volts.
        ''' </summary>
        ''' <param name="degF">The temperature to convert.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function Convert_FtoMV(degF As Double) As Double

            Dim degC As Double = Utilities.EngineeringUtil.ConvertTemp(degF, Utilities.EngineeringUtil.TemperatureUnits.DegF, Utilities.EngineeringUtil.TemperatureUnits.DegC)
            Dim result = Me.Convert_CtoMV(degC)

            Return result

        End Function

        ''' <summary>
        ''' Converts a voltage in milli-volts to temperature in degrees Celsius.  This is performed using an internal loop
        ''' to avoid short-comings in the more typical complementary error function solutions to the ITS-90 solution algorithms
        ''' for TCs.
        ''' </summary>
        ''' <param name="mV">The milli-voltage to convert.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Overridable Function Convert_MVtoC(mV As Double) As Double

            Dim result As Double
            Dim i As Double
            Dim mvlim1, mvlim2 As Double
            Dim increment As Double = 0.5

            '--- Out of range evaluations --- 
            If mV < Me.Convert_CtoMV(Me.LowLimitDegC) Then
                Throw New ProbeTypeRangeException(ProbeTypeRangeException.Limits.Low)
            End If

            If mV > Me.Convert_CtoMV(Me.HighLimitDegC) Then
                Throw New ProbeTypeRangeException(ProbeTypeRangeException.Limits.High)
            End If
            '--- /Out of range evaluations --- 

            '--- Conversion process --- 
            For i = Me.LowLimitDegC To Me.HighLimitDegC Step increment
                If mV > Me.Convert_CtoMV(i) AndAlso mV < Me.Convert_CtoMV(i + increment) Then
                    mvlim1 = Me.Convert_CtoMV(i)
                    ' This 0.5 must equal increment, or the interpolation uses the wrong upper
                    ' point.
                    mvlim2 = Me.Convert_CtoMV(i + 0.5)
                    ' The fraction is scaled by the step. A reading a quarter of the way from
                    ' mV(i) to mV(i + 0.5) gives i + 0.125.
                    result = ((mV - mvlim1) / (mvlim2 - mvlim1)) * increment + i
                    Exit For
                ElseIf mV = Me.Convert_CtoMV(i) Then
                    result = i
                    Exit For
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' Converts a voltage in milli-volts to type temperature in degrees Fahrenheit.  This is performed using an internal loop
        ''' to avoid short-comings in the more typical complementary error function solutions to the ITS-90 solution algorithms
        ''' for TCs.
        ''' </summary>
        ''' <param name="mV">The milli-voltage to convert.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function Convert_MVtoF(mV As Double) As Double

            ' Range exceptions from Convert_MVtoC pass straight through.
            Dim degC As Double = Me.Convert_MVtoC(mV)
            Dim result As Double = Utilities.EngineeringUtil.ConvertTemp(degC, Utilities.EngineeringUtil.TemperatureUnits.DegC, Utilities.EngineeringUtil.TemperatureUnits.DegF)

            Return result

        End Function

        ''' <summary>
        ''' Utilty to return type of metal.
        ''' </summary>
        ''' <param name="tcType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetMetalType(tcType As Types) As MetalTypes
            Select Case tcType
                ' Only B, R and S count as Noble. Every other value, including Unknown, is Base.
                Case Types.B, Types.R, Types.S : Return MetalTypes.Noble
                Case Else : Return MetalTypes.Base
            End Select
        End Function

    End Class

End Namespace
