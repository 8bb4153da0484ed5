Namespace Core.Engineering.Probes.ProbeTypes

    ''' <summary>
    ''' One polynomial segment. Coefficients apply from Start up to the next range's Start, and
    ''' index i multiplies degC^i.
    ''' </summary>
    Public Class TCTypeRange

        Public Sub New()
            ' Start 0 with an empty list, so the polynomial sums to 0.
            Me.New(0, New CoefficientList)
        End Sub

        Public Sub New(start As Double)
            Me.New(start, New CoefficientList)
        End Sub

        Public Sub New(start As Double, coeffs As CoefficientList)
            Me.Start = start
            ' Keeps the caller's list itself, so later changes to that list show up here.
            Me.Coefficients = coeffs
        End Sub

        Private _start As Double
        Public Property Start() As Double
            Get
                Return Me._start
            End Get
            Set(ByVal value As Double)
                _start = value
            End Set
        End Property

        Private _coefficients As CoefficientList
        Public Property Coefficients() As CoefficientList
            Get
                Return Me._coefficients
            End Get
            Set(ByVal value As CoefficientList)
                _coefficients = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The coefficients are written as text such as "0.394501280250e-1"; they are read with the
    ''' invariant culture, so the thread culture's decimal separator does not change them.
    ''' </summary>
    Public Class CoefficientList
        Inherits List(Of Double)

        Public Overloads Sub Add(value As String)
            MyBase.Add(Double.Parse(value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture))
        End Sub

    End Class

End Namespace
