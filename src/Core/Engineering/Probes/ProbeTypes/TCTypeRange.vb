Namespace Core.Engineering.Probes.ProbeTypes

    ''' <summary>
    ''' One polynomial segment. Coefficients apply from Start up to the next range's Start, and
    ''' index i multiplies degC^i.
    ''' </summary>
    Public Class TCTypeRange

        Public Sub New()
            ' Start 0 with an empty list, so the polynomial sums to 0.
            Me.New(0, New List(Of Double))
        End Sub

        Public Sub New(start As Double)
            Me.New(start, New List(Of Double))
        End Sub

        Public Sub New(start As Double, coeffs As List(Of Double))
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

        Private _coefficients As List(Of Double)
        Public Property Coefficients() As List(Of Double)
            Get
                Return Me._coefficients
            End Get
            Set(ByVal value As List(Of Double))
                _coefficients = value
            End Set
        End Property

    End Class

End Namespace
