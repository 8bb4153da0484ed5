' Stand-in for Shenker.Library.Collections: a List with id look-up.
Namespace Shenker.Library.Collections

    <Serializable>
    Partial Public Class RichList(Of T) : Inherits List(Of T)

        Public Sub New()
        End Sub
        Public Sub New(items As IEnumerable(Of T))
            MyBase.New(items)
        End Sub

        Public Function ContainsId(id As String) As Boolean
            For Each element In Me
                Dim o As Object = element
                If o IsNot Nothing AndAlso String.Equals(CStr(If(o.Id, "")), If(id, "")) Then Return True
            Next
            Return False
        End Function

        Public Sub Append(items As IEnumerable(Of T))
            If items IsNot Nothing Then AddRange(items)
        End Sub

    End Class

End Namespace
