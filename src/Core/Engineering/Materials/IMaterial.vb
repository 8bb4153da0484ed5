Namespace Core.Engineering.Materials
  ''' <summary>
  ''' Has no base interfaces and exposes only a settable Specification string.
  ''' </summary>
  Public Interface IMaterial

    Property Specification As String

  End Interface

End Namespace
