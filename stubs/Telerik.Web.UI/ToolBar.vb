' Stand-in for Telerik.Web.UI (commercial, not available): RadToolBar and its buttons, drop-downs
' and split buttons. The tool bar renders as nested ul elements of the item texts.
Namespace Telerik.Web.UI

    Public MustInherit Class RadToolBarItem
        Public Property Text As String = String.Empty
        Public Property Value As String = String.Empty
        Public Property Enabled As Boolean = True
    End Class

    Public Class RadToolBarButton
        Inherits RadToolBarItem
    End Class

    Public Class RadToolBarDropDown
        Inherits RadToolBarItem

        Public ReadOnly Property Buttons As New RadItemCollection(Of RadToolBarButton)(Nothing)

    End Class

    ''' <summary>
    ''' A button that also opens a list of buttons.
    ''' </summary>
    Public Class RadToolBarSplitButton
        Inherits RadToolBarButton

        Public ReadOnly Property Buttons As New RadItemCollection(Of RadToolBarButton)(Nothing)

    End Class

    Public Class RadToolBar
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Public ReadOnly Property Items As New RadItemCollection(Of RadToolBarItem)(Nothing)

        ''' <summary>
        ''' The items, each followed by the buttons of its drop-down or split button, as a new list.
        ''' </summary>
        Public Function GetAllItems() As IList(Of RadToolBarItem)
            Dim list As New List(Of RadToolBarItem)
            For Each item In Items
                list.Add(item)
                list.AddRange(GetButtons(item))
            Next
            Return list
        End Function

        Private Shared Function GetButtons(item As RadToolBarItem) As IList(Of RadToolBarButton)
            If TypeOf item Is RadToolBarDropDown Then Return DirectCast(item, RadToolBarDropDown).Buttons
            If TypeOf item Is RadToolBarSplitButton Then Return DirectCast(item, RadToolBarSplitButton).Buttons
            Return New RadToolBarButton() {}
        End Function

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            If Items.Count = 0 Then Return
            writer.RenderBeginTag(HtmlTextWriterTag.Ul)
            For Each item In Items
                RenderItemStart(writer, item)
                Dim buttons = GetButtons(item)
                If buttons.Count > 0 Then
                    writer.RenderBeginTag(HtmlTextWriterTag.Ul)
                    For Each button In buttons
                        RenderItemStart(writer, button)
                        writer.RenderEndTag()
                    Next
                    writer.RenderEndTag()
                End If
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Opens the li element of an item and writes its text; the caller closes it.
        ''' </summary>
        Private Shared Sub RenderItemStart(writer As HtmlTextWriter, item As RadToolBarItem)
            If Not item.Enabled Then writer.AddAttribute(HtmlTextWriterAttribute.Class, "disabled")
            writer.RenderBeginTag(HtmlTextWriterTag.Li)
            writer.WriteEncodedText(item.Text)
        End Sub

    End Class

End Namespace
