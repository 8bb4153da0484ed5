Imports Shenker.Library.Security.Membership

Namespace Security
  ''' <summary>
  ''' Extends the membership library's IUser with a UserStatus.
  ''' </summary>
  Public Interface IAppUser
    Inherits IUser


#Region " Public Enums "

    ''' <summary>
    ''' Unknown is the first member, so its value is 0, the default for an unset UserStatus.
    ''' </summary>
    Enum UserStatus
      Unknown
      Active
      Inactive
      Pending
    End Enum

#End Region 'End Region


#Region " Public Properties "

    Property Status As UserStatus

#End Region 'End Region


#Region " Read-Only Public Properties "

    ReadOnly Property IsNotActive As Boolean

#End Region 'End Region

  End Interface

End Namespace
