Namespace Core.Engineering.Calibrations.Report
    ''' <summary>
    ''' Report settings and points for one probe. Every enum here starts with Unknown at 0, so a new
    ''' report has all of them Unknown.
    ''' </summary>
    Public Class CalibrationReport

        ''' <summary>
        ''' The property shares its name with the OutputFormat type, so the type is written with its
        ''' namespace path to make the declared type unambiguous.
        ''' </summary>
        Private _outputFormat As Engineering.Calibrations.Report.OutputFormat
        Public Property OutputFormat() As Engineering.Calibrations.Report.OutputFormat
            Get
                Return _outputFormat
            End Get
            Set(ByVal Value As Engineering.Calibrations.Report.OutputFormat)
                _outputFormat = Value
            End Set
        End Property

        ''' <summary>
        ''' GetOutputInterval compares integers against these members, so reordering them changes
        ''' its output.
        ''' </summary>
        Public Enum OutputIntervals
            ''' <summary>
            ''' The members run 0 to 5 in this order, so TenthOfADegree is 1 and TenDegrees is 5.
            ''' </summary>
            Unknown
            TenthOfADegree
            HalfOfADegree
            OneDegree
            FiveDegrees
            TenDegrees
        End Enum

        ''' <summary>
        ''' A new report holds Unknown here until a caller sets an interval.
        ''' </summary>
        Private _outputInterval As OutputIntervals
        Public Property OutputInterval() As OutputIntervals
            Get
                Return _outputInterval
            End Get
            Set(ByVal Value As OutputIntervals)
                _outputInterval = Value
            End Set
        End Property

        Private _outputRange As Engineering.Calibrations.Report.OutputRange
        Public Property OutputRange() As Engineering.Calibrations.Report.OutputRange
            Get
                Return _outputRange
            End Get
            Set(ByVal Value As Engineering.Calibrations.Report.OutputRange)
                _outputRange = Value
            End Set
        End Property

        ''' <summary>
        ''' Deviation is 1 and Output is 2; a new report holds Unknown.
        ''' </summary>
        Public Enum OutputTypes
            Unknown
            Deviation
            Output
        End Enum

        Private _outputType As OutputTypes
        Public Property OutputType() As OutputTypes
            Get
                Return _outputType
            End Get
            Set(ByVal Value As OutputTypes)
                _outputType = Value
            End Set
        End Property

#Region "Units"

        ''' <summary>
        ''' NominalUnit and IndicatedUnit share this enum, so they can be set to different units;
        ''' nothing in this class converts between them.
        ''' </summary>
        Public Enum Units
            Unknown
            DegC
            DegF
            mV
            Ohms
        End Enum

        Private _nominalUnit As Units
        Public Property NominalUnit() As Units
            Get
                Return _nominalUnit
            End Get
            Set(ByVal Value As Units)
                _nominalUnit = Value
            End Set
        End Property

        Private _indicatedUnit As Units
        Public Property IndicatedUnit() As Units
            Get
                Return _indicatedUnit
            End Get
            Set(ByVal Value As Units)
                _indicatedUnit = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Both lists are non-generic ArrayLists, so items are typed Object and nothing here
        ''' restricts what is added; readers must cast each item.
        ''' </summary>
        Private _measuredPoints As ArrayList
        Public Property MeasuredPoints() As ArrayList
            Get
                Return _measuredPoints
            End Get
            Set(ByVal value As ArrayList)
                _measuredPoints = value
            End Set
        End Property

        Private _interpolatedPoints As ArrayList
        Public Property InterpolatedPoints() As ArrayList
            Get
                Return _interpolatedPoints
            End Get
            Set(ByVal value As ArrayList)
                _interpolatedPoints = value
            End Set
        End Property

        ''' <summary>
        ''' The format, range and point lists are created so they are never Nothing on a new report.
        ''' </summary>
        Sub New()
            ' Format and range go through their properties while the lists go straight to the
            ' fields; the setters only store, so the result is the same.
            Me.OutputFormat = New OutputFormat
            Me.OutputRange = New OutputRange
            _measuredPoints = New ArrayList
            _interpolatedPoints = New ArrayList

        End Sub

        ''' <summary>
        ''' Takes an Integer instead of the enum. For example, 3 gives "1.0 degrees". Values outside
        ''' 0 to 5 leave _value unassigned and return Nothing.
        ''' </summary>
        Public Shared Function GetOutputInterval(ByVal interval As Integer) As String
            ' Declared with no initial value, so an interval that matches no branch returns
            ' Nothing.
            Dim _value As String
            ' Each enum member converts to its Integer value for the comparison, so either an
            ' Integer or the enum itself can be passed; 2 matches HalfOfADegree and gives "0.5
            ' degrees".
            If interval = OutputIntervals.Unknown Then
                _value = "Unknown"
            ElseIf interval = OutputIntervals.TenthOfADegree Then
                _value = "0.1 degrees"
            ElseIf interval = OutputIntervals.HalfOfADegree Then
                _value = "0.5 degrees"
            ElseIf interval = OutputIntervals.OneDegree Then
                _value = "1.0 degrees"
            ElseIf interval = OutputIntervals.FiveDegrees Then
                _value = "5.0 degrees"
            ElseIf interval = OutputIntervals.TenDegrees Then
                _value = "10.0 degrees"
            End If

            ' Callers that join the result with & get "" for an out-of-range interval, but calling
            ' a method on it throws.
            Return _value
        End Function

    End Class
End Namespace
