' Stand-in for Telerik.Web.UI (commercial, not available): RadGrid with its columns and RadDock
' with its commands. The grid renders a table with a header row naming its visible columns; the
' dock renders a div holding its child controls.
Namespace Telerik.Web.UI

    Public Class GridColumn
        Public Property UniqueName As String = String.Empty
        Public Property Visible As Boolean = True
    End Class

    Public Class RadGrid
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Table)
        End Sub

        Public ReadOnly Property Columns As New RadItemCollection(Of GridColumn)(Nothing)

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            For Each column In Columns
                If column.Visible Then
                    writer.RenderBeginTag(HtmlTextWriterTag.Th)
                    writer.WriteEncodedText(column.UniqueName)
                    writer.RenderEndTag()
                End If
            Next
            writer.RenderEndTag()
        End Sub

    End Class

    Public Class DockCommand
        Public Property Name As String = String.Empty
    End Class

    Public Class RadDock
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Public ReadOnly Property Commands As New RadItemCollection(Of DockCommand)(Nothing)

    End Class

End Namespace
