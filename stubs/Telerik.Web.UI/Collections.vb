' Stand-in for Telerik.Web.UI (commercial, not available): the item collection the controls share.
Namespace Telerik.Web.UI

    ''' <summary>
    ''' Implemented by items that need to know what holds them: the control, or the parent item.
    ''' </summary>
    Friend Interface IOwnedItem
        Property Owner As Object
    End Interface

    ''' <summary>
    ''' A list of items. Items added to it learn its owner; removed items forget it.
    ''' </summary>
    Public Class RadItemCollection(Of T)
        Inherits Collection(Of T)

        Private ReadOnly _owner As Object

        Friend Sub New(owner As Object)
            _owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            SetOwner(item, _owner)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            SetOwner(Me(index), Nothing)
            MyBase.SetItem(index, item)
            SetOwner(item, _owner)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            SetOwner(Me(index), Nothing)
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each element In Me
                SetOwner(element, Nothing)
            Next
            MyBase.ClearItems()
        End Sub

        Private Shared Sub SetOwner(item As T, owner As Object)
            Dim owned = TryCast(item, IOwnedItem)
            If owned IsNot Nothing Then owned.Owner = owner
        End Sub

    End Class

End Namespace
