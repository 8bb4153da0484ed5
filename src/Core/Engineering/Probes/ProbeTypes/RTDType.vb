Imports LANDAVEL.Apps.Common.Core.Engineering.Exceptions
Namespace Core.Engineering.Probes.ProbeTypes

    ''' <summary>
    ''' Resistance thermometer. A, B, C and R0 drive the conversions between degrees and ohms, and
    ''' the hard Celsius limits guard them.
    ''' </summary>
    Public Class RTDType : Inherits ProbeType

        Public Enum Types
            Unknown
            RTD385
            RTD3916
            RTD3926
        End Enum

        Private _a As Decimal
        Private _b As Decimal
        Private _c As Decimal
        ''' <summary>
        ''' Alpha and R0 are exposed as Double but stored as Decimal. Setting either to NaN, or to a
        ''' value beyond Decimal's range, throws OverflowException.
        ''' </summary>
        Private _alpha As Decimal
        Private _r0 As Decimal
        Private _type As Types

        Public Sub New()
            ' Unknown type with unbounded limits. All coefficients stay zero, so Convert_CtoOhms
            ' returns 0 for any input.
            Me.New(Types.Unknown, "", "", Double.MinValue, Double.MaxValue)
        End Sub

        Public Sub New(type As Types)
            Me.New(type, "", "", Double.MinValue, Double.MaxValue)
        End Sub

        Public Sub New(type As Types, name As String, description As String, lowlimitDegC As Double, highlimitDegC As Double)
            Me.New(type, name, description, lowlimitDegC, highlimitDegC, lowlimitDegC, highlimitDegC)
        End Sub

        Public Sub New(type As Types, name As String, description As String, lowlimitDegC As Double, highlimitDegC As Double, practicalLowLimit As Double, practicalHighLimit As Double)

            MyBase.New(ProbeType.ProbeTypeFamilies.RTD, name, description, lowlimitDegC, highlimitDegC, practicalLowLimit, practicalHighLimit)
            ' Only the enum is set here. A, B, C, Alpha and R0 stay zero until a subclass or
            ' caller assigns them.
            Me.Type = type

        End Sub

        ''' <summary>
        ''' The enumerated type of this RTD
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
        ''' The Alpha value of the RTD type.
        ''' </summary>
        ''' <value>Double value.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Alpha() As Double
            Get
                Return _alpha
            End Get
            Set(ByVal value As Double)
                _alpha = value
            End Set
        End Property

        ''' <summary>
        ''' Value of the A from the ITS90 temperature algorithm
        ''' </summary>
        ''' <value>Decimal value.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property A() As Decimal
            Get
                Return _a
            End Get
            Set(ByVal value As Decimal)
                _a = value
            End Set
        End Property

        ''' <summary>
        ''' Value of the B from the ITS90 temperature algorithm
        ''' </summary>
        ''' <value>Decimal value.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property B() As Decimal
            Get
                Return _b
            End Get
            Set(ByVal value As Decimal)
                _b = value
            End Set
        End Property

        ''' <summary>
        ''' Value toward auto-zero as defined by ISO 1288-4 for temperatures less than 0 degC.
        ''' </summary>
        ''' <value>Decimal value.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property C() As Decimal
            Get
                Return _c
            End Get
            Set(ByVal value As Decimal)
                _c = value
            End Set
        End Property

        ''' <summary>
        ''' The R0 value of the RTD type.
        ''' </summary>
        ''' <value>Double value.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property R0() As Double
            Get
                Return _r0
            End Get
            Set(ByVal value As Double)
                _r0 = value
            End Set
        End Property

        ''' <summary>
        ''' Generates string names of recognized RTD types.
        ''' </summary>
        ''' <param name="type">The RTD type to generate name.</param>
        ''' <param name="format">Short = RTD385, Long = Type RTD385</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetRTDType(type As Types, format As String) As String

            ' Only a value equal to "short" gives the bare enum name, such as RTD385. Anything
            ' else gives "Type RTD385". Unknown gives "Unknown" or "Type Unknown".
            If format = "short" Then
                Return type.ToString()
            Else
                Return "Type " & type.ToString()
            End If

        End Function

        ''' <summary>
        ''' Creates a new RTDType object of the correct type based on the provided type.
        ''' </summary>
        ''' <param name="type">The enumerated type of RTD to create.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function GetTypeObject(type As Types) As RTDType

            ' Unknown, or any value not listed, falls through to a bare RTDType with zero
            ' coefficients and unbounded limits.
            Select Case type
                Case Types.RTD385 : Return New RTD385
                Case Types.RTD3916 : Return New RTD3916
                Case Types.RTD3926 : Return New RTD3926
            End Select

            Return New RTDType

        End Function

        ''' <summary>
        ''' Converts a string to an RTD type.  Must be of the short form (i.e. RTD385).
        ''' </summary>
        ''' <param name="type">The name to convert.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function ConvertType(type As String) As Types

            ' Matching ignores case, so "RTD385" and "rtd385" both match. A Nothing argument
            ' throws NullReferenceException here.
            Dim ltype As String = type.ToLower()

            Select Case ltype
                Case "rtd385" : Return Types.RTD385
                Case "rtd3916" : Return Types.RTD3916
                Case "rtd3926" : Return Types.RTD3926
                Case Else : Return Types.Unknown
            End Select

        End Function

        ''' <summary>
        ''' Converts a temperature in degrees Celsius to Ohms with the Callendar Van Dusen equation defined
        ''' by DIN 102401 and ISO 1288-4.  This applies to temperatures from 0 to 850 degC.  Negative temperatures
        ''' are evaluated using IEC partial auto-zero alogorithm for temperatures -200 to 850 degC.
        ''' </summary>
        ''' <param name="degC">The temperature to convert.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function Convert_CtoOhms(degC As Double) As Double

            Dim result As Decimal = 0.0

            ' The bounds are inclusive, so exactly LowLimitDegC or HighLimitDegC converts without
            ' throwing.
            If degC < Me.LowLimitDegC Then
                Throw New ProbeTypeRangeException(ProbeTypeRangeException.Limits.Low)
            End If

            If degC > Me.HighLimitDegC Then
                Throw New ProbeTypeRangeException(ProbeTypeRangeException.Limits.High)
            End If

            ' With the RTD385 defaults, 100 degC gives 100 * (1 + 0.390830 - 0.005775) = 138.5055
            ' ohms. -100 degC adds the C term and gives about 60.256 ohms. 0 degC gives R0.
            If degC < 0.0 Then
                'The C term auto-zero value is present for temperatures < 0 degC
                result = Me.R0 * (1.0 + Me.A * degC + Me.B * (degC ^ 2.0) + Me.C * (degC - 100.0) * (degC ^ 3.0))
            Else
                'Standard conversion
                result = Me.R0 * (1.0 + Me.A * degC + Me.B * (degC ^ 2.0))
            End If


            Return result

        End Function

        ''' <summary>
        ''' Converts a temperature in degrees Fahrenheit to Ohms using the cross-converted algorithm.
        ''' </summary>
        ''' <param name="degF">The temperature to convert.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function Convert_FtoOhms(degF As Double) As Double

            ' Converts to Celsius first, so the Celsius limits and their range exceptions apply.
            Dim degC As Double = Utilities.EngineeringUtil.ConvertTemp(degF, Utilities.EngineeringUtil.TemperatureUnits.DegF, Utilities.EngineeringUtil.TemperatureUnits.DegC)
            Dim result = Me.Convert_CtoOhms(degC)

            Return result

        End Function

        ''' <summary>
        ''' Converts a resistance in Ohms to temperature in degrees Celsius.  This is performed using an internal loop
        ''' to avoid short-comings in the more typical quadratic formula solutions and complementary error function solutions
        ''' to the Callendar Van Dusen solution algorithms defined by ISO 1288-1, DIN 102401, and IEC 60751.
        ''' </summary>
        ''' <param name="ohms">The resistance in Ohms.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        '''
        Public Function Convert_OhmstoC(ohms As Double) As Double

            Dim result As Double

            '--- Out of range evaluations --- 
            If ohms < Me.Convert_CtoOhms(Me.LowLimitDegC) Then
                Throw New ProbeTypeRangeException(ProbeTypeRangeException.Limits.Low)
            End If

            If ohms > Me.Convert_CtoOhms(Me.HighLimitDegC) Then
                Throw New ProbeTypeRangeException(ProbeTypeRangeException.Limits.High)
            End If
            '--- /Out of range evaluations --- 

            '--- Conversion process --- 
            Dim tempval As Integer
            Dim ohmslim1, ohmslim2 As Double

            ' Steps one whole degree at a time from the low limit and interpolates linearly inside
            ' the first bracketing degree. A reading halfway between R(100) and R(101) gives
            ' 100.5. The cost grows with the width of the limits. If no step matches, as with NaN,
            ' the result stays 0.
            For tempval = Me.LowLimitDegC To Me.HighLimitDegC
                If ohms > Me.Convert_CtoOhms(tempval) AndAlso ohms < Me.Convert_CtoOhms(tempval + 1) Then
                    ohmslim1 = Me.Convert_CtoOhms(tempval)
                    ohmslim2 = Me.Convert_CtoOhms(tempval + 1)
                    result = ((ohms - ohmslim1) / (ohmslim2 - ohmslim1)) + tempval
                    Exit For
                ElseIf ohms = Me.Convert_CtoOhms(tempval) Then
                    result = tempval
                    Exit For
                End If
            Next tempval

            Return result

        End Function

        ''' <summary>
        ''' Converts a resistance in Ohms to type temperature in degrees Celsius.  This is performed using an internal loop
        ''' to avoid short-comings in the more typical quadratic formula solutions and complementary error function solutions
        ''' to the Callendar Van Dusen solution algorithms defined by ISO 1288-1, DIN 102401, and IEC 60751.
        ''' </summary>
        ''' <param name="ohms">The resistance to convert.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function Convert_OhmstoF(ohms As Double) As Double

            ' Range exceptions from Convert_OhmstoC pass straight through.
            Dim degC As Double = Me.Convert_OhmstoC(ohms)
            Dim result As Double = Utilities.EngineeringUtil.ConvertTemp(degC, Utilities.EngineeringUtil.TemperatureUnits.DegC, Utilities.EngineeringUtil.TemperatureUnits.DegF)

            Return result

        End Function

    End Class

End Namespace
