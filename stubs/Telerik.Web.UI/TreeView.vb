' Stand-in for Telerik.Web.UI (commercial, not available): RadTreeView and RadTreeNode. The tree
' renders as nested ul elements of the node texts.
Namespace Telerik.Web.UI

    Public Class RadTreeNode
        Implements IOwnedItem

        Public Sub New()
            Nodes = New RadItemCollection(Of RadTreeNode)(Me)
        End Sub

        Public ReadOnly Property Nodes As RadItemCollection(Of RadTreeNode)
        Public Property Text As String = String.Empty
        Public Property Value As String = String.Empty
        Public Property Selected As Boolean
        Public Property Checkable As Boolean = True
        Public Property Checked As Boolean
        Public Property Expanded As Boolean

        ''' <summary>
        ''' The parent RadTreeNode; for a top-level node, the RadTreeView. Nothing while the node is
        ''' in no collection.
        ''' </summary>
        Public ReadOnly Property Parent As Object
            Get
                Return Owner
            End Get
        End Property

        Friend Property Owner As Object Implements IOwnedItem.Owner

    End Class

    Public Class RadTreeView
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            Nodes = New RadItemCollection(Of RadTreeNode)(Me)
        End Sub

        Public ReadOnly Property Nodes As RadItemCollection(Of RadTreeNode)

        ''' <summary>
        ''' The selected nodes at every level, depth-first, as a new list.
        ''' </summary>
        Public ReadOnly Property SelectedNodes As IList(Of RadTreeNode)
            Get
                Dim list As New List(Of RadTreeNode)
                For Each node In GetAllNodes()
                    If node.Selected Then list.Add(node)
                Next
                Return list
            End Get
        End Property

        ''' <summary>
        ''' The first node, depth-first, with this value (case-sensitive), or Nothing.
        ''' </summary>
        Public Function FindNodeByValue(value As String) As RadTreeNode
            For Each node In GetAllNodes()
                If node.Value = value Then Return node
            Next
            Return Nothing
        End Function

        Private Function GetAllNodes() As List(Of RadTreeNode)
            Dim list As New List(Of RadTreeNode)
            AddNodes(Nodes, list)
            Return list
        End Function

        Private Shared Sub AddNodes(nodes As IEnumerable(Of RadTreeNode), list As List(Of RadTreeNode))
            For Each node In nodes
                list.Add(node)
                AddNodes(node.Nodes, list)
            Next
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            RenderNodes(writer, Nodes)
        End Sub

        Private Shared Sub RenderNodes(writer As HtmlTextWriter, nodes As IList(Of RadTreeNode))
            If nodes.Count = 0 Then Return
            writer.RenderBeginTag(HtmlTextWriterTag.Ul)
            For Each node In nodes
                writer.RenderBeginTag(HtmlTextWriterTag.Li)
                writer.WriteEncodedText(node.Text)
                RenderNodes(writer, node.Nodes)
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
        End Sub

    End Class

End Namespace
