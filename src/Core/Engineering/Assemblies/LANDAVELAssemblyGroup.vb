' A named group with a string id and a UserId, built on GenericObject.
Imports Shenker.Library
Imports Shenker.Library.Utilities

Namespace Core.Engineering.Assemblies
Public Class LANDAVELAssemblyGroup
    Inherits Shenker.Library.GenericObject
    Public Property UserId As String

#Region "Constructors"
    Public Sub New()
        Me.New(String.Empty)
    End Sub

    Public Sub New(ByVal id As String)
        Me.New(id, String.Empty)
    End Sub

    ''' <summary>
    ''' UserId is not set by any constructor, so it starts as Nothing.
    ''' </summary>
    Public Sub New(ByVal id As String, ByVal name As String)
        MyBase.New(id, name)

    End Sub

#End Region

End Class

End Namespace
