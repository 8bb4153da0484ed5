' Declares an application user profile type that adds nothing to UserProfile.
Imports Shenker.Library.Security.Membership

Namespace Security

  Public Class AppUserProfile
    Inherits UserProfile


  End Class

End Namespace
