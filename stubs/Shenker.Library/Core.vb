' Stand-in for Shenker.Library (the in-house framework, also known as Zenrono.Library): base objects.
Namespace Shenker.Library

    Public Interface IIdentifiable
        Property Id As String
    End Interface

    <Serializable>
    Partial Public Class ObjectBase
        Public Sub New()
        End Sub
        Public Sub New(id As String)
            Me.Id = id
        End Sub
        Public Overridable Property Id As String
        Public Overridable Property Name As String
    End Class

    <Serializable>
    Partial Public Class GenericObject : Inherits ObjectBase : Implements IIdentifiable

        Private _customAttributes As New Dictionary(Of Object, Object)

        Public Sub New()
        End Sub
        Public Sub New(id As String)
            MyBase.New(id)
        End Sub
        Public Sub New(id As String, name As String)
            MyBase.New(id)
            Me.Name = name
        End Sub

        Public Overrides Property Id As String Implements IIdentifiable.Id
        Public Overridable Property Description As String
        Public Overridable Property Category As String
        Public Overridable Property SortIndex As Integer

        Public Property CustomAttributes As Dictionary(Of Object, Object)
            Get
                Return _customAttributes
            End Get
            Set(value As Dictionary(Of Object, Object))
                _customAttributes = If(value, New Dictionary(Of Object, Object))
            End Set
        End Property

        Public Function GetAttribute(key As Object, Optional defaultValue As Object = Nothing) As Object
            Dim v As Object = Nothing
            If key IsNot Nothing AndAlso _customAttributes.TryGetValue(key, v) AndAlso v IsNot Nothing Then Return v
            Return defaultValue
        End Function

        Public Function GetAttributeString(key As Object, Optional defaultValue As String = "") As String
            Dim v = GetAttribute(key, Nothing)
            Return If(v Is Nothing, defaultValue, v.ToString())
        End Function

        Public Function DeepCopy() As Object
            Return MemberwiseClone()
        End Function

    End Class

End Namespace
