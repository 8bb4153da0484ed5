' Stand-in for Telerik.Web.UI (commercial, not available): RadMenu and RadMenuItem. The menu
' renders as nested ul elements of the item images and texts.
Namespace Telerik.Web.UI

    Public Interface IRadMenuItemContainer
        ReadOnly Property Items As RadItemCollection(Of RadMenuItem)
    End Interface

    Public Enum ItemFlow
        Vertical
        Horizontal
    End Enum

    ''' <summary>
    ''' How the child items of a menu item are shown.
    ''' </summary>
    Public Class MenuItemGroupSettings
        Public Property OffsetX As Integer
        Public Property OffsetY As Integer
        Public Property Flow As ItemFlow
    End Class

    Public Class RadMenuItem
        Implements IRadMenuItemContainer

        Public ReadOnly Property Items As New RadItemCollection(Of RadMenuItem)(Nothing) Implements IRadMenuItemContainer.Items
        Public Property Text As String = String.Empty
        Public Property Value As String = String.Empty
        Public Property ImageUrl As String = String.Empty
        Public Property DisabledImageUrl As String = String.Empty
        Public Property IsSeparator As Boolean
        Public ReadOnly Property GroupSettings As New MenuItemGroupSettings

    End Class

    Public Class RadMenu
        Inherits WebControl
        Implements IRadMenuItemContainer

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Public ReadOnly Property Items As New RadItemCollection(Of RadMenuItem)(Nothing) Implements IRadMenuItemContainer.Items

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            RenderItems(writer, Items)
        End Sub

        ''' <summary>
        ''' Only Text, ImageUrl, IsSeparator and the child items reach the output here.
        ''' GroupSettings, DisabledImageUrl and Value are stored but never rendered, whereas Telerik
        ''' positions each child group by its offsets and flow.
        ''' </summary>
        Private Sub RenderItems(writer As HtmlTextWriter, items As IList(Of RadMenuItem))
            If items.Count = 0 Then Return
            writer.RenderBeginTag(HtmlTextWriterTag.Ul)
            For Each item In items
                writer.RenderBeginTag(HtmlTextWriterTag.Li)
                If item.IsSeparator Then
                    writer.RenderBeginTag(HtmlTextWriterTag.Hr)
                    writer.RenderEndTag()
                Else
                    If Not String.IsNullOrEmpty(item.ImageUrl) Then
                        writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveClientUrl(item.ImageUrl))
                        writer.AddAttribute(HtmlTextWriterAttribute.Alt, String.Empty)
                        writer.RenderBeginTag(HtmlTextWriterTag.Img)
                        writer.RenderEndTag()
                    End If
                    writer.WriteEncodedText(item.Text)
                End If
                RenderItems(writer, item.Items)
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
        End Sub

    End Class

End Namespace
