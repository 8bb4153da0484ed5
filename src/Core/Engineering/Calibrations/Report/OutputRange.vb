' Describes the start, end and unit of the span a calibration report covers, with a shared helper
' that names the unit. Its Units enum is separate from OutputFormat.Units and has only the
' temperature members, though codes 0 to 2 name the same units in both.
Namespace Core.Engineering.Calibrations.Report
Public Class OutputRange
   Private _start As Double
   Private _end As Double
   Private _unit As Units

   Public Enum Units
      Unknown
      DegC
      DegF
   End Enum

   Public Property RangeUnit As Units
      Get
         Return _unit
      End Get
      Set(value As Units)
         _unit = value
      End Set
   End Property

   Public Property RangeStart As Double
      Get
         Return _start
      End Get
      Set(value As Double)
         _start = value
      End Set
   End Property

   Public Property RangeEnd As Double
      Get
         Return _end
      End Get
      Set(value As Double)
         _end = value
      End Set
   End Property

   Public Sub New()
      Me.New(Units.Unknown, 0.0, 0.0)
   End Sub

   ''' <summary>
   ''' Start and end are stored as given; nothing compares them with each other or checks them
   ''' against the unit.
   ''' </summary>
   Public Sub New(unit As Units, rngStart As Double, rngEnd As Double)
      Me.RangeUnit = unit
      Me.RangeStart = rngStart
      Me.RangeEnd = rngEnd
   End Sub

   ''' <summary>
   ''' Only "short" picks the abbreviated form. Any other format, "shortest" included, gives the
   ''' long form, so GetUnit(1, "shortest") returns "Degrees C". Codes other than 0 to 2 return
   ''' Nothing.
   ''' </summary>
   Public Shared Function GetUnit(unit As Integer, format As String) As String
      Dim s As String
      If format = "short" Then
         If unit = 0 Then
            s = "Unknown"
         ElseIf unit = 1 Then
            s = "Deg C"
         ElseIf unit = 2 Then
            s = "Deg F"
         End If
      Else
         If unit = 0 Then
            s = "Unknown"
         ElseIf unit = 1 Then
            s = "Degrees C"
         ElseIf unit = 2 Then
            s = "Degrees F"
         End If
      End If

      Return s
   End Function
End Class
End Namespace
