Namespace Core.Engineering.Probes.ProbeTypes

    ''' <summary>
    ''' Holds a probe type's name, its descriptions and two pairs of Celsius limits. The hard limits
    ''' guard the conversions, and the practical limits can be narrower.
    ''' </summary>
    Public MustInherit Class ProbeTypeBase

#Region "Constructors"

#End Region '/Constructors

#Region "Properties"

        Private _name As String
        ''' <summary>
        ''' The name of the probe type
        ''' </summary>
        ''' <value>String value of the probe type.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Name() As String
            Get
                Return Me._name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Private _description As String
        ''' <summary>
        ''' The description of the probe type.
        ''' </summary>
        ''' <value>String value.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Description() As String
            Get
                ' Backed by _altDescription. The getter and setter use the same field, so a value
                ' set here reads back unchanged.
                Return Me._altDescription
            End Get
            Set(ByVal value As String)
                _altDescription = value
            End Set
        End Property


        Private _altDescription As String
        ''' <summary>
        ''' The alternate description of the probe type.
        ''' </summary>
        ''' <value>String value.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property AltDescription() As String
            Get
                ' Backed by _description, the counterpart of the field used by Description.
                Return Me._description
            End Get
            Set(ByVal value As String)
                _description = value
            End Set
        End Property

        ''' <summary>
        ''' The limit setters accept any value. No check here keeps low below high, or keeps the
        ''' practical limits inside the hard ones.
        ''' </summary>
        Private _lowlimitDegC As Double
        ''' <summary>
        ''' The lower limit of the probe type in degrees Celsius.
        ''' </summary>
        ''' <value>Double value of lower limit.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LowLimitDegC() As Double
            Get
                Return Me._lowlimitDegC
            End Get
            Set(ByVal value As Double)
                Me._lowlimitDegC = value
            End Set
        End Property

        Private _highlimitDegC As Double
        ''' <summary>
        ''' The upper limit of the probe type in degrees Celsius.
        ''' </summary>
        ''' <value>Double value of the higher limit.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property HighLimitDegC() As Double
            Get
                Return Me._highlimitDegC
            End Get
            Set(ByVal value As Double)
                Me._highlimitDegC = value
            End Set
        End Property

        Private _practicalLowlimitDegC As Double
        ''' <summary>
        ''' The lower practical limit in degrees Celsius.  This is used for calculations and sets
        ''' a limit outside of the recommendations of the standards body.
        ''' </summary>
        ''' <value>Double value of lower limit.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PracticalLowLimitDegC() As Double
            Get
                Return Me._practicalLowlimitDegC
            End Get
            Set(ByVal value As Double)
                Me._practicalLowlimitDegC = value
            End Set
        End Property

        Private _practicalHighlimitDegC As Double
        ''' <summary>
        ''' The upper practical limit in degrees Celsius.  This is used for calculations and sets
        ''' a limit outside of the recommendations of the standards body.
        ''' </summary>
        ''' <value>Double value of higher limit.</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PracticalHighLimitDegC() As Double
            Get
                Return Me._practicalHighlimitDegC
            End Get
            Set(ByVal value As Double)
                Me._practicalHighlimitDegC = value
            End Set
        End Property

#End Region '/Properties

#Region "Functions"


#End Region '/Functions

        ''' <summary>
        ''' Evaluates whether a temperature is within the defined limits for this probe type.
        ''' </summary>
        ''' <param name="tempC">The temperature in Celsius to evaluate.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default ReadOnly Property IsWithinLimits(tempC As Double) As Boolean
            Get
                ' This is the default property, so probe(tempC) calls this check. Both bounds are
                ' inclusive. NaN fails neither comparison and so returns True.
                If tempC < _lowlimitDegC Then Return False
                If tempC > _highlimitDegC Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Evaluates whether a temperature is within the defined practical limits for this probe type.
        ''' </summary>
        ''' <param name="tempC">The temperature in Celsius to evaluate.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property IsWithinPracticalLimits(tempC As Double) As Boolean
            Get
                ' Same inclusive test against the practical limits. Constructors that are not
                ' given practical limits set them equal to the hard limits.
                If tempC < _practicalLowlimitDegC Then Return False
                If tempC > _practicalHighlimitDegC Then Return False
                Return True
            End Get
        End Property

    End Class

End Namespace
