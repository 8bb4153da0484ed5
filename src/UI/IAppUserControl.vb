Namespace UI
  ''' <summary>
  ''' Exposes only a settable string ID to implementing controls.
  ''' </summary>
  Public Interface IAppUserControl

#Region " Public Properties "

    Property ID As String

#End Region 'End Region

  End Interface

End Namespace
