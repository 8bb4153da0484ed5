' Stand-in for Shenker.Library.Security.Membership (the in-house framework's user base types).
Namespace Shenker.Library.Security.Membership

    Public Interface IUser : Inherits IIdentifiable
        ReadOnly Property NameString As String
    End Interface

    <Serializable>
    Partial Public Class UserBase : Inherits GenericObject
        Public Sub New(id As Object)
            MyBase.New(If(id, "").ToString())
        End Sub
        Public Property Username As String
        Public Property Password As String
        Public Property PasswordHash As String
        Public Property PasswordSalt As String
        Public Property LastLogin As Date?
        Public Property UserSince As Date?
        Public Overridable ReadOnly Property ShortName As String
            Get
                Return Username
            End Get
        End Property
    End Class

    <Serializable>
    Public Class UserProfile : Inherits GenericObject
    End Class

End Namespace
