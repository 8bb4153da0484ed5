' Records the step between points in a calibration report as an enum and turns its integer code
' into text. Both shared functions take the same codes, 0 to 5: one returns a phrase with units
' and the other returns a bare number.
Namespace Core.Engineering.Calibrations.Report
   Public Class OutputInterval
      Private _value As OutputIntervalValues

      ''' <summary>
      ''' Member order sets the codes that both shared functions match.
      ''' </summary>
      Public Enum OutputIntervalValues
         Unknown
         TenthOfADegree
         HalfOfADegree
         OneDegree
         FiveDegrees
         TenDegrees
      End Enum

      Public Property Value As OutputIntervalValues
         Get
            Return _value
         End Get
         Set(value As OutputIntervalValues)
            _value = value
         End Set
      End Property

      Public Sub New()
         Me.New(OutputIntervalValues.Unknown)
      End Sub

      Public Sub New(value As OutputIntervalValues)
         Me.Value = value
      End Sub

      ''' <summary>
      ''' For example, code 3 (OneDegree) gives "1.0 degrees". Codes outside 0 to 5 return Nothing.
      ''' </summary>
      Public Shared Function GetOutputIntervalValue(interval As Integer) As String
         Dim s As String
         If interval = 0 Then
            s = "Unknown"
         ElseIf interval = 1 Then
            s = "0.1 degrees"
         ElseIf interval = 2 Then
            s = "0.5 degrees"
         ElseIf interval = 3 Then
            s = "1.0 degrees"
         ElseIf interval = 4 Then
            s = "5.0 degrees"
         ElseIf interval = 5 Then
            s = "10.0 degrees"
         End If

         Return s
      End Function

      ''' <summary>
      ''' Uses the same codes as GetOutputIntervalValue but gives only the number, e.g. 1 gives ".1"
      ''' with no leading zero.
      ''' </summary>
      Public Shared Function GetOutputIntervalText(interval As Integer) As String
         Dim s As String
         If interval = 0 Then
            s = "Unknown"
         ElseIf interval = 1 Then
            s = ".1"
         ElseIf interval = 2 Then
            s = ".5"
         ElseIf interval = 3 Then
            s = "1"
         ElseIf interval = 4 Then
            s = "5"
         ElseIf interval = 5 Then
            s = "10"
         End If

         Return s
      End Function
   End Class
End Namespace
