' Pairs a nominal unit with an output unit for a calibration report and turns unit codes into
' display text. The properties only store enum values, while the shared GetUnit works from an
' integer code, so callers pass the enum value converted to Integer.
Namespace Core.Engineering.Calibrations.Report
   Public Class OutputFormat
      Private _nominalUnit As Units
      Private _outputUnit As Units

      ''' <summary>
      ''' Member order fixes the codes 0 to 4 that GetUnit matches, so reordering or inserting
      ''' members changes the text returned.
      ''' </summary>
      Public Enum Units
         Unknown
         DegC
         DegF
         mV
         Ohms
      End Enum

      Public Property NominalUnit As Units
         Get
            Return _nominalUnit
         End Get
         Set(value As Units)
            _nominalUnit = value
         End Set
      End Property

      Public Property OutputUnit As Units
         Get
            Return _outputUnit
         End Get
         Set(value As Units)
            _outputUnit = value
         End Set
      End Property

      Public Sub New()
         Me.New(Units.Unknown, Units.Unknown)
      End Sub

      Public Sub New(nominalunit As Units, outputunit As Units)
         Me.NominalUnit = nominalunit
         Me.OutputUnit = outputunit
      End Sub

      ''' <summary>
      ''' "short" gives "Deg C", "shortest" gives "C", and any other format string gives "Degrees
      ''' C"; for example, GetUnit(2, "shortest") returns "F". Unknown, mV and Ohms read the same in
      ''' every form. A code outside 0 to 4 leaves s unassigned, so Nothing is returned.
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
            ElseIf unit = 3 Then
               s = "mV"
            ElseIf unit = 4 Then
               s = "Ohms"
            End If
         ElseIf format = "shortest" Then
            If unit = 0 Then
               s = "Unknown"
            ElseIf unit = 1 Then
               s = "C"
            ElseIf unit = 2 Then
               s = "F"
            ElseIf unit = 3 Then
               s = "mV"
            ElseIf unit = 4 Then
               s = "Ohms"
            End If
         Else
            If unit = 0 Then
               s = "Unknown"
            ElseIf unit = 1 Then
               s = "Degrees C"
            ElseIf unit = 2 Then
               s = "Degrees F"
            ElseIf unit = 3 Then
               s = "mV"
            ElseIf unit = 4 Then
               s = "Ohms"
            End If
         End If

         Return s
      End Function
   End Class
End Namespace
