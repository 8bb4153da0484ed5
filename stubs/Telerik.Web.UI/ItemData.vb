' Stand-in for Telerik.Web.UI (commercial, not available): the data types web services return to
' fill combo boxes, drop-down lists and drop-down trees on the client.
Namespace Telerik.Web.UI

    Public Class RadComboBoxData
        Public Property Items As RadComboBoxItemData() = New RadComboBoxItemData() {}
    End Class

    Public Class RadComboBoxItemData
        Public Property Text As String = String.Empty
        Public Property Value As String = String.Empty
        Public Property Enabled As Boolean = True

        ''' <summary>
        ''' Custom attributes. Sent in JSON; left out of XML, which cannot hold a dictionary.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property Attributes As New Dictionary(Of String, Object)
    End Class

    ''' <summary>
    ''' The callers only create and return it.
    ''' </summary>
    Public Class DropDownListData
    End Class

    Public Class DropDownListItemData
        Public Property Text As String = String.Empty
        Public Property Value As String = String.Empty

        ''' <summary>
        ''' Custom attributes. Sent in JSON; left out of XML, which cannot hold a dictionary.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property Attributes As New Dictionary(Of String, Object)
    End Class

    ''' <summary>
    ''' The callers only return it.
    ''' </summary>
    Public Class DropDownNodeData
    End Class

End Namespace
