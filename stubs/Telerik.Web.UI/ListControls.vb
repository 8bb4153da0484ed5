' Stand-in for Telerik.Web.UI (commercial, not available): RadComboBox, RadDropDownList and
' RadListBox with their items. Each renders a plain select element. Items and selection are not
' kept in view state and posted selections are not read back.
Namespace Telerik.Web.UI

    Friend Interface ISingleSelection
        Sub ClearSelection()
    End Interface

    ''' <summary>
    ''' An item of a single-selection list: selecting it clears the rest of its list's selection.
    ''' </summary>
    Public MustInherit Class SingleSelectionItem
        Implements IOwnedItem

        Public Property Text As String = String.Empty
        Public Property Value As String = String.Empty
        Public Property Enabled As Boolean = True

        Private _selected As Boolean

        Public Property Selected As Boolean
            Get
                Return _selected
            End Get
            Set(value As Boolean)
                Dim list = TryCast(Owner, ISingleSelection)
                If value AndAlso list IsNot Nothing Then list.ClearSelection()
                _selected = value
            End Set
        End Property

        Friend Property Owner As Object Implements IOwnedItem.Owner

    End Class

    Public Class RadComboBoxItem : Inherits SingleSelectionItem
    End Class

    Public Class DropDownListItem : Inherits SingleSelectionItem
    End Class

    ''' <summary>
    ''' A select element named by its UniqueID; a disabled one gets the disabled attribute.
    ''' </summary>
    Public MustInherit Class SelectControl
        Inherits WebControl

        Protected Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
        End Sub

        Public Overrides ReadOnly Property SupportsDisabledAttribute As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        End Sub

    End Class

    ''' <summary>
    ''' A select element with at most one selected item.
    ''' </summary>
    Public MustInherit Class SingleSelectionList(Of TItem As SingleSelectionItem)
        Inherits SelectControl
        Implements ISingleSelection

        Public Sub New()
            Items = New RadItemCollection(Of TItem)(Me)
        End Sub

        Public ReadOnly Property Items As RadItemCollection(Of TItem)

        ''' <summary>
        ''' -1 when nothing is selected. Setting an index outside the items clears the selection.
        ''' </summary>
        Public Property SelectedIndex As Integer
            Get
                For i = 0 To Items.Count - 1
                    If Items(i).Selected Then Return i
                Next
                Return -1
            End Get
            Set(value As Integer)
                ClearSelection()
                If value >= 0 AndAlso value < Items.Count Then Items(value).Selected = True
            End Set
        End Property

        ''' <summary>
        ''' The selected item's value, or an empty string when nothing is selected.
        ''' </summary>
        Public ReadOnly Property SelectedValue As String
            Get
                Dim index = SelectedIndex
                Return If(index < 0, String.Empty, Items(index).Value)
            End Get
        End Property

        Public Sub ClearSelection() Implements ISingleSelection.ClearSelection
            For Each item In Items
                item.Selected = False
            Next
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For Each item In Items
                RenderOption(writer, item.Text, item.Value, item.Selected, item.Enabled)
            Next
        End Sub

    End Class

    Public Class RadComboBox
        Inherits SingleSelectionList(Of RadComboBoxItem)

        ''' <summary>
        ''' The text typed into the box. A select element has no typed text, so it is not rendered.
        ''' </summary>
        Public Property Text As String = String.Empty

        ''' <summary>
        ''' The first item with this value (case-sensitive), or Nothing.
        ''' </summary>
        Public Function FindItemByValue(value As String) As RadComboBoxItem
            For Each item In Items
                If item.Value = value Then Return item
            Next
            Return Nothing
        End Function

    End Class

    Public Class RadDropDownList
        Inherits SingleSelectionList(Of DropDownListItem)
    End Class

    Public Class RadListBoxItem
        Public Property Text As String = String.Empty
        Public Property Value As String = String.Empty
        Public Property Selected As Boolean
    End Class

    ''' <summary>
    ''' Any number of items may be selected.
    ''' </summary>
    Public Class RadListBox
        Inherits SelectControl

        Public ReadOnly Property Items As New RadItemCollection(Of RadListBoxItem)(Nothing)

        ''' <summary>
        ''' The selected items in list order, as a new list.
        ''' </summary>
        Public ReadOnly Property SelectedItems As IList(Of RadListBoxItem)
            Get
                Dim list As New List(Of RadListBoxItem)
                For Each item In Items
                    If item.Selected Then list.Add(item)
                Next
                Return list
            End Get
        End Property

        ''' <summary>
        ''' The first item with this value (case-sensitive), or Nothing.
        ''' </summary>
        Public Function FindItemByValue(value As String) As RadListBoxItem
            For Each item In Items
                If item.Value = value Then Return item
            Next
            Return Nothing
        End Function

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute(HtmlTextWriterAttribute.Multiple, "multiple")
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For Each item In Items
                RenderOption(writer, item.Text, item.Value, item.Selected, True)
            Next
        End Sub

    End Class

    Friend Module Html

        Friend Sub RenderOption(writer As HtmlTextWriter, text As String, value As String, selected As Boolean, enabled As Boolean)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, If(value, String.Empty))
            If selected Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
            If Not enabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            writer.RenderBeginTag(HtmlTextWriterTag.Option)
            writer.WriteEncodedText(If(text, String.Empty))
            writer.RenderEndTag()
        End Sub

    End Module

End Namespace
