' Holds one calibration reading for a report: a nominal value, the indicated value, an adjusted
' nominal, a measurement uncertainty, and three text labels for the device, comparison probe and
' reference medium. Each property reads or writes its backing field with no validation or
' conversion. The constructors chain from fewest to most arguments, so every instance is built by
' the five-argument constructor.
Namespace Core.Engineering.Calibrations.Report
   Public Class MeasuredPoint
      Private _nominal As Double
      Private _adjustedNominal As Double
      Private _indicated As Double
      Private _mUnc As Double

      Private _measuringDevice As String
      Private _comparisonProbe As String
      Private _referenceMedium As String

      Public Property Nominal As Double
         Get
            Return _nominal
         End Get
         Set(value As Double)
            _nominal = value
         End Set
      End Property

      Public Property AdjustedNominal As Double
         Get
            Return _adjustedNominal
         End Get
         Set(value As Double)
            _adjustedNominal = value
         End Set
      End Property

      Public Property Indicated As Double
         Get
            Return _indicated
         End Get
         Set(value As Double)
            _indicated = value
         End Set
      End Property

      Public Property MeasurementUncertainty As Double
         Get
            Return _mUnc
         End Get
         Set(value As Double)
            _mUnc = value
         End Set
      End Property

      Public Property MeasuringDevice As String
         Get
            Return _measuringDevice
         End Get
         Set(value As String)
            ' VB names are case-insensitive, so _MeasuringDevice here is the same field as
            ' _measuringDevice; the same holds in the two setters below.
            _MeasuringDevice = value
         End Set
      End Property

      Public Property ComparisonProbe As String
         Get
            Return _comparisonProbe
         End Get
         Set(value As String)
            _ComparisonProbe = value
         End Set
      End Property

      Public Property ReferenceMedium As String
         Get
            Return _referenceMedium
         End Get
         Set(value As String)
            _ReferenceMedium = value
         End Set
      End Property

      Public Sub New()
         ' Produces a point with nominal and indicated both 0 and all three labels empty.
         Me.New(0R, 0R)
      End Sub

      Public Sub New(nominal As Double, indicated As Double)
         ' Labels default to empty strings rather than Nothing.
         Me.New(nominal, indicated, "", "", "")
      End Sub

      ''' <summary>
      ''' AdjustedNominal and MeasurementUncertainty are set by no constructor, so they stay 0 until
      ''' assigned.
      ''' </summary>
      Public Sub New(nominal As Double, indicated As Double, measuringDevice As String, comparisonProbe As String, referenceMedium As String)
         Me.Nominal = nominal
         Me.Indicated = indicated
         Me.MeasuringDevice = measuringDevice
         Me.ComparisonProbe = comparisonProbe
         Me.ReferenceMedium = referenceMedium
      End Sub
   End Class
End Namespace
