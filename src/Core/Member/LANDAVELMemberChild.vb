' Serializable BusinessObject base for objects owned by a member. It adds only constructors, which
' pass an id and a name to BusinessObject and default both to empty strings.
Namespace Core.Member

    ''' <summary>
    ''' A typical object belonging to a <see cref="LANDAVELMember"/>.
    ''' </summary>
    <Serializable()>
    Public Class LANDAVELMemberChild : Inherits BusinessObject

#Region "Methods"

#End Region

#Region "Constructors"

        Public Sub New()
            Me.New(String.Empty, String.Empty)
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
