Namespace Core.Engineering.Calibrations.Report
    ''' <summary>
    ''' One nominal value, its output, and its measurement and statistical uncertainties.
    ''' </summary>
    Public Class InterpolatedPoint

        ''' <summary>
        ''' Nominal and Output are plain Doubles with no unit attached; the units come from the
        ''' report that holds the point.
        ''' </summary>
        Private _nominal As Double
        Public Property Nominal() As Double
            Get
                Return _nominal
            End Get
            Set(ByVal Value As Double)
                _nominal = Value
            End Set
        End Property

        Private _output As Double
        Public Property Output() As Double
            Get
                Return _output
            End Get
            Set(ByVal Value As Double)
                _output = Value
            End Set
        End Property

        ''' <summary>
        ''' Both uncertainties are plain Doubles with no check for sign or NaN.
        ''' </summary>
        Private _mUnc As Double
        Public Property MeasurementUncertainty() As Double
            Get
                Return _mUnc
            End Get
            Set(ByVal Value As Double)
                _mUnc = Value
            End Set
        End Property

        Private _sUnc As Double
        Public Property StatisticalUncertainty() As Double
            Get
                Return _sUnc
            End Get
            Set(ByVal Value As Double)
                _sUnc = Value
            End Set
        End Property

        Sub New()
            ' Chains to the four-argument constructor with all values 0; the Integer literals
            ' widen to Double.
            Me.New(0, 0, 0, 0)
        End Sub

        ''' <summary>
        ''' Both uncertainties are set to 0.
        ''' </summary>
        Sub New(ByVal nominal As Double, ByVal output As Double)
            ' For example, New InterpolatedPoint(100, 100.25) gives Nominal 100 and Output 100.25,
            ' with both uncertainties 0.
            Me.New(nominal, output, 0, 0)
        End Sub

        ''' <summary>
        ''' The four values are stored in parameter order through the properties, whose setters only
        ''' assign.
        ''' </summary>
        Sub New(ByVal nominal As Double, ByVal output As Double, ByVal mUNC As Double, ByVal sUNC As Double)
            Me.Nominal = nominal
            Me.Output = output
            Me.MeasurementUncertainty = mUNC
            Me.StatisticalUncertainty = sUNC
        End Sub

    End Class

End Namespace
