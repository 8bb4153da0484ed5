Imports Shenker.Library

Namespace Core.Account

    ''' <summary>
    ''' Constructors chain down to (id, name), so BusinessObject always receives both values.
    ''' </summary>
    <Serializable()> _
    Public Class LANDAVELAccount
        Inherits BusinessObject
#Region "Constructors"
        Public Sub New()
            Me.New(String.Empty)
        End Sub
        Public Sub New(ByVal id As String)
            Me.new(id, String.Empty)
        End Sub
        Public Sub New(ByVal id As String, ByVal name As String)
            MyBase.New(id, name)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Represents any entity that belongs to a <c>LANDAVELAccount</c>
    ''' </summary>
    ''' <remarks>Used for the common relationship pattern of members of an account or other relationship within an account system</remarks>
    <Serializable()> _
    Public Class LANDAVELAccountChild
        Inherits BusinessObject
        Implements IAccountChild

        ''' <summary>
        ''' Links the child to its owning account by id. It is a plain string that is not checked
        ''' against any account here.
        ''' </summary>
        Private _accountId As String
        Public Property AccountId() As String Implements IAccountChild.AccountId
            Get
                Return _accountId
            End Get
            Set(ByVal Value As String)
                _accountId = Value
            End Set
        End Property
        Private _accountName As String
        Public Property AccountName() As String Implements IAccountChild.AccountName
            Get
                Return _accountName
            End Get
            Set(ByVal Value As String)
                _accountName = Value
            End Set
        End Property

#Region "Constructors"
        ''' <summary>
        ''' Chains to the (id, name) constructor, the same way LANDAVELAccount does.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub
        Public Sub New(ByVal id As String)
            Me.New(id, String.Empty)
        End Sub
        Public Sub New(ByVal id As String, ByVal name As String)
            MyBase.New(id, name)
        End Sub
#End Region
    End Class

End Namespace
