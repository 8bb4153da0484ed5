Namespace Core.Member
  ''' <summary>
  ''' Exposes a single settable UserId, typed as a string.
  ''' </summary>
  Public Interface IMemberChild

#Region " Public Properties "

    Property UserId As String

#End Region 'End Region


#Region " Read-Only Public Properties "


#End Region 'End Region

  End Interface

End Namespace
