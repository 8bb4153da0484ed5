' Defines a base exception for engineering code and a subclass that records whether a probe-type
' range error concerns the low limit or the high limit.
Namespace Core.Engineering.Exceptions
   Public Class EngineeringException
      Inherits Exception

      Sub New()

      End Sub
   End Class

   Public Class ProbeTypeRangeException
      Inherits EngineeringException

      Public Enum Limits
         Unspecified
         Low
         High
      End Enum


      Private _limiterror As Limits

      ''' <summary>
      ''' Only Low and High are kept; any other value, including an integer cast outside the enum,
      ''' becomes Unspecified.
      ''' </summary>
      Sub New(lim As Limits)
         If lim = Limits.Low Then
            LimitError = Limits.Low
         ElseIf lim = Limits.High Then
            LimitError = Limits.High
         Else
            LimitError = Limits.Unspecified
         End If

      End Sub

      Public Property LimitError As Limits
         Get
            Return _limiterror
         End Get
         Set(value As Limits)
            _limiterror = value
         End Set
      End Property

   End Class
End Namespace
