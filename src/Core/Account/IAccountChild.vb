Namespace Core.Account
  ''' <summary>
  ''' Exposes an account identifier and an account name, both as settable strings.
  ''' </summary>
  Public Interface IAccountChild

#Region " Public Properties "

    Property AccountId As String
    Property AccountName As String

#End Region 'End Region


#Region " Read-Only Public Properties "


#End Region 'End Region

  End Interface

End Namespace
