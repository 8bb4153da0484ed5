Namespace Core.Engineering.Calibrations
    ''' <summary>
    ''' A probe under calibration, identified by serial and part number, together with its own
    ''' report.
    ''' </summary>
    Public Class CalibratedProbe

        ''' <summary>
        ''' Unknown is 0, so it is also the value of an unset condition.
        ''' </summary>
        Public Enum ProbeConditions
            ''' <summary>
            ''' The later members follow in declaration order as 1 to 4, and GetProbeCondition
            ''' compares against each member by name, so its text stays right if members are
            ''' renumbered but needs a new branch for any member added here.
            ''' </summary>
            Unknown
            NewCondition
            Excellent
            Good
            Poor
        End Enum

        Private _serial As String
        Public Property Serial() As String
            Get
                Return _serial
            End Get
            Set(ByVal Value As String)
                _serial = Value
            End Set
        End Property

        Private _partNumber As String
        Public Property PartNumber() As String
            Get
                Return _partNumber
            End Get
            Set(ByVal Value As String)
                _partNumber = Value
            End Set
        End Property

        ''' <summary>
        ''' ProbeType is a plain Integer that only the three-argument constructor sets; the
        ''' parameterless constructor passes 0.
        ''' </summary>
        Private _probeType As Integer
        Public Property ProbeType() As Integer
            Get
                Return _probeType
            End Get
            Set(ByVal Value As Integer)
                _probeType = Value
            End Set
        End Property

        ''' <summary>
        ''' No constructor sets ProbeFamily, so it stays 0 until a caller assigns it.
        ''' </summary>
        Private _probeFamily As Integer
        Public Property ProbeFamily() As Integer
            Get
                Return _probeFamily
            End Get
            Set(ByVal Value As Integer)
                _probeFamily = Value
            End Set
        End Property

        ''' <summary>
        ''' No constructor sets Condition, so a new probe reads as Unknown until a caller assigns
        ''' it.
        ''' </summary>
        Private _condition As ProbeConditions
        Public Property Condition() As ProbeConditions
            Get
                Return _condition
            End Get
            Set(ByVal Value As ProbeConditions)
                _condition = Value
            End Set
        End Property

        ''' <summary>
        ''' No constructor sets PluggedInto, so it stays Nothing, while Serial and PartNumber start
        ''' as empty strings when the parameterless constructor is used.
        ''' </summary>
        Private _pluggedInto As String
        Public Property PluggedInto() As String
            Get
                Return _pluggedInto
            End Get
            Set(ByVal Value As String)
                _pluggedInto = Value
            End Set
        End Property

        ''' <summary>
        ''' Each probe gets its own report instance from the constructor, so two probes never share
        ''' report settings or point lists unless a caller assigns the same report to both.
        ''' </summary>
        Private _report As Calibrations.Report.CalibrationReport
        Public Property CalibrationReport() As Calibrations.Report.CalibrationReport
            Get
                Return _report
            End Get
            Set(ByVal Value As Calibrations.Report.CalibrationReport)
                _report = Value
            End Set
        End Property

        Sub New()
            ' Chains to the three-argument constructor, so this path also creates the report, with
            ' Serial and PartNumber as "" and ProbeType as 0.
            Me.New("", "", 0)
        End Sub

        ''' <summary>
        ''' A report is always created, so CalibrationReport is never Nothing unless it is
        ''' reassigned.
        ''' </summary>
        Sub New(ByVal serial As String, ByVal partnumber As String, ByVal probetype As Integer)
            ' These assignments go through the properties, whose setters only store the value, so
            ' the result is the same as writing the fields.
            Me.Serial = serial
            Me.PartNumber = partnumber
            Me.ProbeType = probetype
            _report = New Calibrations.Report.CalibrationReport
        End Sub

        ''' <summary>
        ''' NewCondition is shown as "New". A value outside the enum leaves _value unassigned and
        ''' returns Nothing.
        ''' </summary>
        Public Shared Function GetProbeCondition(ByVal condition As ProbeConditions) As String
            ' Declared with no initial value, so if no branch below matches, the String default
            ' Nothing is what gets returned.
            Dim _value As String
            ' The branches are tested in order and each member matches exactly one, so for example
            ' Good (3) skips the first three tests and gives "Good".
            If condition = ProbeConditions.Unknown Then
                _value = "Unknown"
            ElseIf condition = ProbeConditions.NewCondition Then
                ' This is the only member whose display text differs from its member name.
                _value = "New"
            ElseIf condition = ProbeConditions.Excellent Then
                _value = "Excellent"
            ElseIf condition = ProbeConditions.Good Then
                _value = "Good"
            ElseIf condition = ProbeConditions.Poor Then
                _value = "Poor"
            End If

            ' Callers that join this result with & get "" for the Nothing case, but calling a
            ' method on it throws.
            Return _value
        End Function

    End Class
End Namespace
