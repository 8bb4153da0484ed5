' Shared helpers for Telerik web controls in ASP.NET pages: tree node naming, selection and
' expansion; opening a RadWindow through an AJAX script; grid column visibility; building a
' RadMenu from an XML file; and reading, selecting, clearing and range-limiting values in combo
' boxes, drop-down lists, list boxes, toolbars and text boxes. Every method acts only on the
' control passed in and keeps no state between calls. Short overloads supply defaults and forward
' to the longest overload, which does the work. The menu path runs LoadMenuItems to
' PopulateMenuFromXml to FillItems, which recurses through ParseGroupTag and ParseItemTag.
Imports System.Web
Imports System.Web.UI
Imports System.Xml
Imports LANDAVEL.Apps.Common.UI
Imports Telerik.Web.UI
Imports Shenker.Library.Utilities

Namespace Utilities
''' <summary>
''' Holds only Shared members and keeps no fields, so calls need no instance and share nothing
''' across requests.
''' </summary>
Public NotInheritable Class TelerikUtil
#Region "Telerik Specific"

#Region "TreeView"

#Region "Validation and Naming Conventions and General Utilities"


    ''' <summary>
    ''' Checks only the direct children of parentNode, not deeper descendants, and compares Text
    ''' rather than Value.
    ''' </summary>
    Public Shared Function NodeNameExists(ByVal parentNode As RadTreeNode, ByVal name As String) As Boolean

        For Each tNode As RadTreeNode In parentNode.Nodes
            If tNode.Text = name Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Uses a default maximum length of 50 characters.
    ''' </summary>
    Public Shared Function NodeNameValidated(ByVal parentNode As RadTreeNode, ByVal name As String) As Boolean

        Return NodeNameValidated(parentNode, name, 50)

    End Function

    ''' <summary>
    ''' A name passes only if it is non-empty, at most maxLength characters long (so 50 passes and
    ''' 51 fails when the limit is 50), and not already the Text of a sibling under parentNode.
    ''' </summary>
    Public Shared Function NodeNameValidated(ByVal parentNode As RadTreeNode, ByVal name As String, ByVal maxLength As Integer) As Boolean

        If Not String.IsNullOrEmpty(name) Then
            If Not name.Length > maxLength Then
                If Not NodeNameExists(parentNode, name) Then Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Tries "New " plus the suffix first, then counts up from (2). For example, with suffix
    ''' "Folder" and children "New Folder" and "New Folder (2)", it returns "New Folder (3)". The
    ''' number "(1)" is never produced.
    ''' </summary>
    Public Shared Function GetNewNodeName(ByVal parentNode As RadTreeNode, ByVal suffix As String) As String

        Dim baseName As String = "New " & suffix
        Dim i As Integer = 1
        Dim newName As String = baseName

        While NodeNameExists(parentNode, newName)
            i += 1
            newName = baseName & " (" & i & ")"
        End While

        Return newName

    End Function

    ''' <summary>
    ''' Walks depth-first and adds the start node's own Value before its children's values. Empty
    ''' values are skipped, and values already in the list are not added again. The passed list is
    ''' changed in place and also returned, so callers may pass one list across several calls to
    ''' merge results.
    ''' </summary>
    Public Shared Function GetDescendants(ByVal node As RadTreeNode, ByVal currentList As List(Of String)) As List(Of String)

        If Not String.IsNullOrEmpty(node.Value) Then
            If Not currentList.Contains(node.Value) Then currentList.Add(node.Value)
        End If

        For Each n As RadTreeNode In node.Nodes
            GetDescendants(n, currentList)
        Next

        Return currentList

    End Function

    ''' <summary>
    ''' Adds ancestors nearest first: parent, then grandparent, and so on. Recursion stops when the
    ''' parent is the RadTreeView itself, so the tree control is never added. The list is changed in
    ''' place and returned.
    ''' </summary>
    Public Shared Function GetAncestors(ByVal node As RadTreeNode, ByVal currentList As List(Of RadTreeNode)) As List(Of RadTreeNode)

        If node IsNot Nothing AndAlso Not TypeOf node.Parent Is RadTreeView Then
            If node.Parent IsNot Nothing Then
                currentList.Add(CType(node.Parent, RadTreeNode))
            End If
            ' When Parent is Nothing, this passes Nothing on, and the node IsNot Nothing check
            ' ends the recursion.
            GetAncestors(CType(node.Parent, RadTreeNode), currentList)
        End If

        Return currentList

    End Function

#End Region

#Region "Selection and Expansion"

    ''' <summary>
    ''' Expands by default, so each selected node is shown with its ancestors opened.
    ''' </summary>
    Public Shared Sub SelectNodes(ByVal tree As RadTreeView, ByVal nodeIds As List(Of String))

        SelectNodes(tree, nodeIds, True)

    End Sub

    ''' <summary>
    ''' Values with no matching node in the tree are skipped without error. Nodes already selected
    ''' are not cleared first.
    ''' </summary>
    Public Shared Sub SelectNodes(ByVal tree As RadTreeView, ByVal nodeIds As List(Of String), ByVal expand As Boolean)

        For Each nodeId As String In nodeIds
            Dim nodeToSelect As RadTreeNode = tree.FindNodeByValue(nodeId)
            If Not nodeToSelect Is Nothing Then
                SelectNode(nodeToSelect, expand)
            End If
        Next

    End Sub

    Public Shared Sub SelectNode(ByVal tree As RadTreeView, ByVal nodeId As String)

        SelectNode(tree, nodeId, True)

    End Sub

    ''' <summary>
    ''' Does nothing if no node has the given value.
    ''' </summary>
    Public Shared Sub SelectNode(ByVal tree As RadTreeView, ByVal nodeId As String, ByVal expand As Boolean)

        Dim nodeToSelect As RadTreeNode = tree.FindNodeByValue(nodeId)
        If Not nodeToSelect Is Nothing Then
            SelectNode(nodeToSelect, expand)
        End If

    End Sub

    Public Shared Sub SelectNode(ByVal node As RadTreeNode)

        SelectNode(node, True)

    End Sub

    ''' <summary>
    ''' Checkable nodes are also checked, so trees that show check boxes reflect the selection.
    ''' </summary>
    Public Shared Sub SelectNode(ByVal node As RadTreeNode, ByVal expand As Boolean)

        node.Selected = True
        If node.Checkable Then node.Checked = True
        If expand Then ExpandNode(node)

    End Sub

    Public Shared Sub ExpandNode(ByVal tree As RadTreeView, ByVal nodeId As String)

        Dim nodeToExpand As RadTreeNode = tree.FindNodeByValue(nodeId)
        If Not nodeToExpand Is Nothing Then ExpandNode(nodeToExpand)

    End Sub

    ''' <summary>
    ''' Opens every ancestor up to the top level so the node is visible, then opens the node itself
    ''' so its children show.
    ''' </summary>
    Public Shared Sub ExpandNode(ByVal node As RadTreeNode)

        Dim cur As RadTreeNode = node

        While cur.Parent IsNot Nothing
            ' A top-level node's Parent is the RadTreeView, which is not a RadTreeNode and cannot
            ' be cast, so the walk stops there.
            If Not TypeOf cur.Parent Is RadTreeView Then
                Dim parentNode As RadTreeNode = CType(cur.Parent, RadTreeNode)
                parentNode.Expanded = True
                cur = parentNode
            Else
                Exit While
            End If
        End While

        node.Expanded = True

    End Sub

    ''' <summary>
    ''' Maps Value to Text for the selected nodes. If two selected nodes share a Value, the first
    ''' one's Text is kept.
    ''' </summary>
    Public Shared Function GetSelectedItems(ByVal tree As RadTreeView) As Dictionary(Of String, String)

        Dim selectedItems As Dictionary(Of String, String) = New Dictionary(Of String, String)

        For Each selectedNode As RadTreeNode In tree.SelectedNodes
            If Not selectedItems.ContainsKey(selectedNode.Value) Then
                selectedItems.Add(selectedNode.Value, selectedNode.Text)
            End If
        Next

        Return selectedItems

    End Function

    ''' <summary>
    ''' Unlike GetSelectedItems, duplicates are not removed here, and the order follows
    ''' tree.SelectedNodes.
    ''' </summary>
    Public Shared Function GetSelectedNodeNames(ByVal tree As RadTreeView) As List(Of String)

        Dim selectedItems As List(Of String) = New List(Of String)

        For Each selectedNode As RadTreeNode In tree.SelectedNodes
            selectedItems.Add(selectedNode.Text)
        Next

        Return selectedItems

    End Function

    Public Shared Function GetSelectedNodeValues(ByVal tree As RadTreeView) As List(Of String)

        Dim selectedItems As List(Of String) = New List(Of String)

        For Each selectedNode As RadTreeNode In tree.SelectedNodes
            selectedItems.Add(selectedNode.Value)
        Next

        Return selectedItems

    End Function

#End Region

#End Region

#Region "Windows"

    ''' <summary>
    ''' Uses a 100 by 100 size. CInt(Nothing) is 0, so the duration passed on is 0.
    ''' </summary>
    Public Shared Sub OpenRadWindow(ByVal callingPage As AppBasePage, ByVal url As String, ByVal name As String)

        OpenRadWindow(callingPage, url, name, 100, 100, CInt(Nothing))

    End Sub

    Public Shared Sub OpenRadWindow(ByVal callingPage As AppBasePage, ByVal url As String, ByVal name As String, ByVal closeAfterDuration As Integer)

        OpenRadWindow(callingPage, url, name, 100, 100, closeAfterDuration)

    End Sub

    ''' <summary>
    ''' Passes Nothing for the Double positions, which Visual Basic turns into 0.
    ''' </summary>
    Public Shared Sub OpenRadWindow(ByVal callingPage As AppBasePage, ByVal url As String, ByVal name As String, ByVal width As Double, ByVal height As Double)

        OpenRadWindow(callingPage, url, name, width, height, Nothing, Nothing, CInt(Nothing))

    End Sub

    Public Shared Sub OpenRadWindow(ByVal callingPage As AppBasePage, ByVal url As String, ByVal name As String, ByVal width As Double, ByVal height As Double, ByVal closeAfterDuration As Integer)

        OpenRadWindow(callingPage, url, name, width, height, Nothing, Nothing, closeAfterDuration)

    End Sub

    ''' <summary>
    ''' Builds a script block that calls the client-side openRadWindow function with the URL and the
    ''' window name, then hands it to the page's RunAjaxScript. The URL is placed inside single
    ''' quotes as given. An empty or null name becomes the JavaScript literal null.
    ''' </summary>
    Public Shared Sub OpenRadWindow(ByVal callingPage As AppBasePage, ByVal url As String, ByVal name As String, ByVal width As Double, ByVal height As Double, ByVal xPosition As Double, ByVal yPosition As Double, ByVal closeAfterDuration As Integer)

        ' Option Strict is off, so these assignments convert the numbers to their string forms
        ' implicitly.
        Dim xPos As String = xPosition
        Dim yPos As String = yPosition
        Dim closeDuration As String = closeAfterDuration

        If IsNothing(xPosition) Then
            xPos = "null"
        End If

        If IsNothing(yPosition) Then
            yPos = "null"
        End If

        If IsNothing(closeAfterDuration) Then
            closeDuration = "null"
        End If

        If String.IsNullOrEmpty(name) Then
            name = "null"
        Else
            ' Passes the name through TextUtil.Wrap with a single quote so it reaches the script
            ' as a string argument.
            name = TextUtil.Wrap(name, "'")
        End If

        Dim s As String = "<script type=""text/javascript"">openRadWindow('" & url & "', " & name & ");</script>"

        callingPage.RunAjaxScript(s)

    End Sub

#End Region

#Region "Grid Utilities"

    ''' <summary>
    ''' Flips only the first column whose UniqueName matches. An unknown name leaves the grid
    ''' unchanged.
    ''' </summary>
    Public Shared Sub ToggleGridColumnVisibility(ByVal grid As RadGrid, ByVal colName As String)

        For Each c As GridColumn In grid.Columns
            If c.UniqueName = colName Then
                c.Visible = Not c.Visible
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Sets the first column with a matching UniqueName to the given visibility. Calling it again
    ''' with the same value has no further effect.
    ''' </summary>
    Public Shared Sub ShowHideGridColumn(ByVal grid As RadGrid, ByVal colName As String, ByVal show As Boolean)

        For Each c As GridColumn In grid.Columns
            If c.UniqueName = colName Then
                c.Visible = show
                Exit For
            End If
        Next

    End Sub

#End Region

#Region "Menu Utilities"

    ''' <summary>
    ''' The path is mapped with HttpContext.Current, so this only works during a web request. A
    ''' missing file or invalid XML throws from XmlDocument.Load before the menu is changed.
    ''' </summary>
    Public Shared Sub LoadMenuItems(ByVal path As String, ByVal menu As RadMenu)

        Dim xmlResourceDocument As XmlDocument = New XmlDocument()
        xmlResourceDocument.Load(HttpContext.Current.Server.MapPath(path))
        PopulateMenuFromXml(menu, xmlResourceDocument)

    End Sub

    Private Shared Sub PopulateMenuFromXml(ByVal menu As RadMenu, ByVal source As XmlDocument)

        FillItems(menu, source.DocumentElement)

    End Sub

    ''' <summary>
    ''' Only Group and Item elements are read. Comments, text nodes and other element names are
    ''' ignored, at every level of the recursion.
    ''' </summary>
    Private Shared Sub FillItems(ByVal container As IRadMenuItemContainer, ByVal rootElement As XmlElement)

        For Each child As XmlNode In rootElement.ChildNodes
            If child.NodeType = XmlNodeType.Element Then
                If child.Name = "Group" Then
                    ParseGroupTag(container, CType(child, XmlElement))
                ElseIf child.Name = "Item" Then
                    ParseItemTag(container, CType(child, XmlElement))
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' A Group applies its OffsetX, OffsetY and Flow attributes to the containing menu item's child
    ''' group, then fills its contents into that same container. Items inside a Group therefore
    ''' become children of the enclosing item. A Group directly under the root element has no item
    ''' to configure, so its items are added straight to the menu.
    ''' </summary>
    Private Shared Sub ParseGroupTag(ByVal container As IRadMenuItemContainer, ByVal child As XmlElement)

        If TypeOf container Is RadMenuItem Then
            Dim item As RadMenuItem = CType(container, RadMenuItem)
            If Not child.Attributes("OffsetX") Is Nothing Then
                ' Convert.ToInt32 throws on a value that is not an integer, such as "5.5".
                item.GroupSettings.OffsetX = Convert.ToInt32(child.Attributes("OffsetX").Value)
            End If
            If Not child.Attributes("OffsetY") Is Nothing Then
                item.GroupSettings.OffsetY = Convert.ToInt32(child.Attributes("OffsetY").Value)
            End If
            If Not child.Attributes("Flow") Is Nothing Then
                ' Enum.Parse needs an ItemFlow member name, such as Vertical or Horizontal, and
                ' throws on any other text.
                item.GroupSettings.Flow = DirectCast([Enum].Parse(GetType(ItemFlow), child.Attributes("Flow").Value), ItemFlow)
            End If
        End If
        FillItems(container, child)

    End Sub

    ''' <summary>
    ''' Each Item becomes a RadMenuItem that is added to the container before its own child elements
    ''' are read. Nested Item and Group elements therefore build its submenu. Missing attributes
    ''' keep the control's defaults.
    ''' </summary>
    Private Shared Sub ParseItemTag(ByVal container As IRadMenuItemContainer, ByVal child As XmlElement)

        Dim item As RadMenuItem = New RadMenuItem()
        If Not child.Attributes("Text") Is Nothing Then
            item.Text = child.Attributes("Text").Value
        End If
        If Not child.Attributes("Value") Is Nothing Then
            item.Value = child.Attributes("Value").Value
        End If
        If Not child.Attributes("ImageUrl") Is Nothing Then
            item.ImageUrl = child.Attributes("ImageUrl").Value
        End If
        If Not child.Attributes("DisabledImageUrl") Is Nothing Then
            item.DisabledImageUrl = child.Attributes("DisabledImageUrl").Value
        End If
        If Not child.Attributes("IsSeparator") Is Nothing Then
            ' CType from String to Boolean accepts "True" or "False" in any letter case, or a
            ' number (zero is False). Any other text throws.
            item.IsSeparator = CType(child.Attributes("IsSeparator").Value, Boolean)
        End If
        container.Items.Add(item)
        FillItems(item, child)

    End Sub


#End Region

#Region "Combobox"

#Region "General"

    ''' <summary>
    ''' If the value is empty or not found, the first item is selected instead. When the box is
    ''' empty, setting SelectedIndex to 0 depends on how the control handles an index that is out of
    ''' range.
    ''' </summary>
    Public Shared Sub SelectComboBoxValue(ByVal rc As RadComboBox, ByVal defaultValue As String)

        If Not String.IsNullOrEmpty(defaultValue) Then
            Dim ci As RadComboBoxItem = rc.FindItemByValue(defaultValue)
            If ci IsNot Nothing Then
                ci.Selected = True
            Else
                rc.SelectedIndex = 0
            End If
        Else
            ' Always select something initially
            rc.SelectedIndex = 0
        End If

    End Sub

    Public Shared Function GetSelectedValue(ByVal rc As RadComboBox) As String

        Return GetSelectedValue(rc, String.Empty)

    End Function

    Public Shared Function GetSelectedValue(ByVal rc As RadComboBox, ByVal ignoreValue As String) As String

        Return GetSelectedValue(rc, ignoreValue, String.Empty)

    End Function

    ''' <summary>
    ''' An empty ignoreValue adds nothing to the ignore list, because empty selections are already
    ''' rejected in the final overload.
    ''' </summary>
    Public Shared Function GetSelectedValue(ByVal rc As RadComboBox, ByVal ignoreValue As String, ByVal defaultValue As String) As String

        Dim ignoreValues As List(Of String) = New List(Of String)
        If Not String.IsNullOrEmpty(ignoreValue) Then
            ignoreValues.Add(ignoreValue)
        End If

        Return GetSelectedValue(rc, ignoreValues, defaultValue)

    End Function

    Public Shared Function GetSelectedValue(ByVal rc As RadComboBox, ByVal ignoreValues As List(Of String)) As String

        Return GetSelectedValue(rc, ignoreValues, String.Empty)

    End Function

    ''' <summary>
    ''' Returns defaultValue both when nothing is selected and when the selected value is in
    ''' ignoreValues. For example, with ignore list {"0"} and selection "0", the default is
    ''' returned.
    ''' </summary>
    Public Shared Function GetSelectedValue(ByVal rc As RadComboBox, ByVal ignoreValues As List(Of String), ByVal defaultValue As String) As String

        If Not (String.IsNullOrEmpty(rc.SelectedValue) Or ignoreValues.Contains(rc.SelectedValue)) Then
            Return rc.SelectedValue
        Else
            Return defaultValue
        End If

    End Function

    Public Shared Function HasValue(ByVal rc As RadComboBox) As Boolean

        Return HasValue(rc, New List(Of String))

    End Function

    Public Shared Function HasValue(ByVal rc As RadComboBox, ByVal ignoreValue As String) As Boolean

        ' Even an empty ignoreValue is placed in the list. This is harmless, because an empty
        ' selection already counts as having no value.
        Return HasValue(rc, New List(Of String) From {ignoreValue})

    End Function

    ''' <summary>
    ''' True only when the selected value is non-empty and not ignored. Passing String.Empty as the
    ''' default keeps the empty-string test meaningful.
    ''' </summary>
    Public Shared Function HasValue(ByVal rc As RadComboBox, ByVal ignoreValues As List(Of String)) As Boolean

        Return Not String.IsNullOrEmpty(GetSelectedValue(rc, ignoreValues, String.Empty))

    End Function

#End Region

#Region "Numeric"

    ''' <summary>
    ''' Every item is enabled again first, so repeated calls with a different limit restore items
    ''' that an earlier call disabled. Non-numeric items, such as "All", always stay enabled. The
    ''' limit itself is allowed: with maximum 5, the values "3", "5" and "7" leave only "7"
    ''' disabled.
    ''' </summary>
    Public Shared Sub QualifyNumericComboAgainstMax(ByRef rc As RadComboBox, ByVal maximumValue As Double)

        For Each ci As RadComboBoxItem In rc.Items
            ci.Enabled = True
            If IsNumeric(ci.Value) Then
                If CDbl(ci.Value) > maximumValue Then ci.Enabled = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Works the same way as the maximum check, but disables items below the limit. With minimum 5,
    ''' the values "3", "5" and "7" leave only "3" disabled.
    ''' </summary>
    Public Shared Sub QualifyNumericComboAgainstMin(ByRef rc As RadComboBox, ByVal minimumValue As Double)

        For Each ci As RadComboBoxItem In rc.Items
            ci.Enabled = True
            If IsNumeric(ci.Value) Then
                If CDbl(ci.Value) < minimumValue Then ci.Enabled = False
            End If
        Next

    End Sub

#End Region

#Region "Combobox Item Utilities"

    ''' <summary>
    ''' Turns each dictionary entry into item data, with the key's ToString as Value and the value's
    ''' ToString as Text. The order follows the dictionary's enumeration.
    ''' </summary>
    Public Shared Function GetComboBoxItemData(ByVal d As Dictionary(Of Object, Object)) As List(Of RadComboBoxItemData)

        Dim l As List(Of RadComboBoxItemData) = New List(Of RadComboBoxItemData)

        For Each kvp As KeyValuePair(Of Object, Object) In d
            Dim ci As RadComboBoxItemData = New RadComboBoxItemData()
            ci.Value = kvp.Key.ToString()
            ci.Text = kvp.Value.ToString()
            l.Add(ci)
        Next

        Return l

    End Function

    ''' <summary>
    ''' Every inner entry is copied into the item's Attributes. The display text comes from the
    ''' entry whose key equals textKeyName. If textKeyName is empty, it comes from any key ending in
    ''' "_name" in any letter case. When several keys match, the last one read wins. When none
    ''' match, the text becomes "Item Text Not Found".
    ''' </summary>
    Public Shared Function GetComboBoxItemData(ByVal d As Dictionary(Of Object, Dictionary(Of String, Object)), ByVal textKeyName As String) As List(Of RadComboBoxItemData)

        Dim l As List(Of RadComboBoxItemData) = New List(Of RadComboBoxItemData)

        For Each kvp As KeyValuePair(Of Object, Dictionary(Of String, Object)) In d
            Dim ci As RadComboBoxItemData = New RadComboBoxItemData()
            ci.Value = kvp.Key.ToString()
            Dim attributes As Dictionary(Of String, Object) = kvp.Value
            Dim text As String = String.Empty
            ' By default, find the key that ends with _name
            For Each aKvp As KeyValuePair(Of String, Object) In attributes
                If aKvp.Key = textKeyName Or (String.IsNullOrEmpty(textKeyName) And aKvp.Key.ToLower.EndsWith("_name")) Then
                    ' Option Strict is off, so the Object value is converted to String implicitly
                    ' here.
                    text = aKvp.Value
                End If
                ci.Attributes.Add(aKvp.Key, aKvp.Value)
            Next
            If Not String.IsNullOrEmpty(text) Then
                ci.Text = text
            Else
                ci.Text = "Item Text Not Found"
            End If
            l.Add(ci)
        Next

        Return l

    End Function

    ''' <summary>
    ''' Clears the typed Text as well as the items and the selection, because a combo box can show
    ''' text that matches no item.
    ''' </summary>
    Public Shared Sub Clear(ByRef rc As RadComboBox)

        rc.Items.Clear()
        rc.Text = String.Empty
        rc.ClearSelection()

    End Sub

    ''' <summary>
    ''' Clear runs before disabling, so the control is left empty and cannot be edited.
    ''' </summary>
    Public Shared Sub ClearAndDisable(ByRef rc As RadComboBox)

        Clear(rc)
        rc.Enabled = False

    End Sub

#End Region

#End Region

#Region "Dropdown"

#Region "General"

    ''' <summary>
    ''' idx counts the items before the match. With items A, B, C and default "B", idx is 1 and B is
    ''' selected. With default "Z", no item matches and idx reaches 3, which equals Count, so the
    ''' first item is chosen. With an empty default, idx stays 0.
    ''' </summary>
    Public Shared Sub SelectDropdownListValue(ByVal ddl As RadDropDownList, ByVal defaultValue As String)

        Dim idx As Integer = 0

        If Not String.IsNullOrEmpty(defaultValue) Then
            For Each ddi As DropDownListItem In ddl.Items
                If ddi.Value = defaultValue Then
                    ddi.Selected = True
                    Exit For
                Else
                    idx += 1
                End If
            Next
        End If

        ' Always select something initially: without a match, the first item.
        ddl.SelectedIndex = If(idx < ddl.Items.Count, idx, 0)

    End Sub

    Public Shared Function GetSelectedValue(ByVal ddl As RadDropDownList) As String

        Return GetSelectedValue(ddl, String.Empty)

    End Function

    Public Shared Function GetSelectedValue(ByVal ddl As RadDropDownList, ByVal ignoreValue As String) As String

        Return GetSelectedValue(ddl, ignoreValue, String.Empty)

    End Function

    Public Shared Function GetSelectedValue(ByVal ddl As RadDropDownList, ByVal ignoreValue As String, ByVal defaultValue As String) As String

        Dim ignoreValues As List(Of String) = New List(Of String)
        If Not String.IsNullOrEmpty(ignoreValue) Then
            ignoreValues.Add(ignoreValue)
        End If

        Return GetSelectedValue(ddl, ignoreValues, defaultValue)

    End Function

    Public Shared Function GetSelectedValue(ByVal ddl As RadDropDownList, ByVal ignoreValues As List(Of String)) As String

        Return GetSelectedValue(ddl, ignoreValues, String.Empty)

    End Function

    ''' <summary>
    ''' Follows the same rules as the combo box version: an empty or ignored selection yields
    ''' defaultValue.
    ''' </summary>
    Public Shared Function GetSelectedValue(ByVal ddl As RadDropDownList, ByVal ignoreValues As List(Of String), ByVal defaultValue As String) As String

        If Not (String.IsNullOrEmpty(ddl.SelectedValue) Or ignoreValues.Contains(ddl.SelectedValue)) Then
            Return ddl.SelectedValue
        Else
            Return defaultValue
        End If

    End Function

    Public Shared Function HasValue(ByVal ddl As RadDropDownList) As Boolean

        Return HasValue(ddl, New List(Of String))

    End Function

    Public Shared Function HasValue(ByVal ddl As RadDropDownList, ByVal ignoreValue As String) As Boolean

        Return HasValue(ddl, New List(Of String) From {ignoreValue})

    End Function

    ''' <summary>
    ''' True only when the selected value is non-empty and not in ignoreValues.
    ''' </summary>
    Public Shared Function HasValue(ByVal ddl As RadDropDownList, ByVal ignoreValues As List(Of String)) As Boolean

        Return Not String.IsNullOrEmpty(GetSelectedValue(ddl, ignoreValues, String.Empty))

    End Function

#End Region

#Region "Numeric"

    ''' <summary>
    ''' Re-enables every item before testing, so limits do not build up across calls. Items equal to
    ''' the maximum stay enabled, and non-numeric values are never disabled.
    ''' </summary>
    Public Shared Sub QualifyNumericDropDownAgainstMax(ByRef ddl As RadDropDownList, ByVal maximumValue As Double)

        For Each ddi As DropDownListItem In ddl.Items
            ddi.Enabled = True
            If IsNumeric(ddi.Value) Then
                If CDbl(ddi.Value) > maximumValue Then ddi.Enabled = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Disables numeric items strictly below the minimum, after re-enabling all items.
    ''' </summary>
    Public Shared Sub QualifyNumericDropDownAgainstMin(ByRef ddl As RadDropDownList, ByVal minimumValue As Double)

        For Each ddi As DropDownListItem In ddl.Items
            ddi.Enabled = True
            If IsNumeric(ddi.Value) Then
                If CDbl(ddi.Value) < minimumValue Then ddi.Enabled = False
            End If
        Next

    End Sub

#End Region

#Region "Dropdown Item Utilities"

    Public Shared Function GetDropdownListItemData(ByVal d As Dictionary(Of Object, Object)) As List(Of DropDownListItemData)

        Dim l As List(Of DropDownListItemData) = New List(Of DropDownListItemData)

        For Each kvp As KeyValuePair(Of Object, Object) In d
            Dim ddi As DropDownListItemData = New DropDownListItemData()
            ddi.Value = kvp.Key.ToString()
            ddi.Text = kvp.Value.ToString()
            l.Add(ddi)
        Next

        Return l

    End Function

    ''' <summary>
    ''' Uses the same text selection rules as the combo box version: an exact textKeyName match, or
    ''' else a key ending in "_name". The last match wins, and "Item Text Not Found" is the
    ''' fallback. Every attribute is copied onto the item.
    ''' </summary>
    Public Shared Function GetDropdownListItemData(ByVal d As Dictionary(Of Object, Dictionary(Of String, Object)), ByVal textKeyName As String) As List(Of DropDownListItemData)

        Dim l As List(Of DropDownListItemData) = New List(Of DropDownListItemData)

        For Each kvp As KeyValuePair(Of Object, Dictionary(Of String, Object)) In d
            Dim ddi As DropDownListItemData = New DropDownListItemData()
            ddi.Value = kvp.Key.ToString()
            Dim attributes As Dictionary(Of String, Object) = kvp.Value
            Dim text As String = String.Empty
            ' By default, find the key that ends with _name
            For Each aKvp As KeyValuePair(Of String, Object) In attributes
                If aKvp.Key = textKeyName Or (String.IsNullOrEmpty(textKeyName) And aKvp.Key.ToLower.EndsWith("_name")) Then
                    text = aKvp.Value
                End If
                ddi.Attributes.Add(aKvp.Key, aKvp.Value)
            Next
            If Not String.IsNullOrEmpty(text) Then
                ddi.Text = text
            Else
                ddi.Text = "Item Text Not Found"
            End If
            l.Add(ddi)
        Next

        Return l

    End Function

    ''' <summary>
    ''' Unlike the combo box Clear, this has no free Text to reset, so clearing the items and the
    ''' selection is enough.
    ''' </summary>
    Public Shared Sub Clear(ByRef ddl As RadDropDownList)

        ddl.Items.Clear()
        ddl.ClearSelection()

    End Sub

    Public Shared Sub ClearAndDisable(ByRef ddl As RadDropDownList)

        Clear(ddl)
        ddl.Enabled = False

    End Sub

#End Region

#End Region

#Region "Listbox"

#Region "General"

    ''' <summary>
    ''' Returns the values of all items, whether selected or not, in list order.
    ''' </summary>
    Public Shared Function GetValues(ByVal lb As RadListBox) As List(Of String)

        Return GetValues(lb, String.Empty)

    End Function

    Public Shared Function GetValues(ByVal lb As RadListBox, ByVal ignoreValue As String) As List(Of String)

        Dim ignoreValues As List(Of String) = New List(Of String)
        If Not String.IsNullOrEmpty(ignoreValue) Then
            ignoreValues.Add(ignoreValue)
        End If

        Return GetValues(lb, ignoreValues)

    End Function

    ''' <summary>
    ''' Leaves out values found exactly in ignoreValues. Duplicate item values are kept.
    ''' </summary>
    Public Shared Function GetValues(ByVal lb As RadListBox, ByVal ignoreValues As List(Of String)) As List(Of String)

        Dim l As List(Of String) = New List(Of String)

        For Each i As RadListBoxItem In lb.Items
            If Not ignoreValues.Contains(i.Value) Then l.Add(i.Value)
        Next

        Return l

    End Function

    ''' <summary>
    ''' Only adds to the selection: items already selected stay selected, and values with no
    ''' matching item are skipped.
    ''' </summary>
    Public Shared Sub SelectListBoxValues(ByVal lb As RadListBox, ByVal selectedValues As List(Of String))

        If selectedValues.Count > 0 Then
            For Each val As String In selectedValues
                Dim i As RadListBoxItem = lb.FindItemByValue(val)
                If Not i Is Nothing Then i.Selected = True
            Next
        End If

    End Sub

    Public Shared Function GetSelectedValues(ByVal lb As RadListBox) As List(Of String)

        Return GetSelectedValues(lb, String.Empty)

    End Function

    Public Shared Function GetSelectedValues(ByVal lb As RadListBox, ByVal ignoreValue As String) As List(Of String)

        Dim ignoreValues As List(Of String) = New List(Of String)
        If Not String.IsNullOrEmpty(ignoreValue) Then
            ignoreValues.Add(ignoreValue)
        End If

        Return GetSelectedValues(lb, ignoreValues)

    End Function

    ''' <summary>
    ''' Like GetValues, but reads only the selected items.
    ''' </summary>
    Public Shared Function GetSelectedValues(ByVal lb As RadListBox, ByVal ignoreValues As List(Of String)) As List(Of String)

        Dim l As List(Of String) = New List(Of String)

        For Each li As RadListBoxItem In lb.SelectedItems
            If Not ignoreValues.Contains(li.Value) Then l.Add(li.Value)
        Next

        Return l

    End Function

#End Region

#End Region

#Region "Button"

    ''' <summary>
    ''' GetAllItems is filtered to RadToolBarButton, so buttons are re-enabled and tested while
    ''' other toolbar item types, such as drop-downs, are left as they are. A button whose value
    ''' equals the maximum stays enabled.
    ''' </summary>
    Public Shared Sub QualifyNumericButtonValueAgainstMax(ByRef rtb As RadToolBar, ByVal maximumValue As Double)

        For Each rtbi As RadToolBarButton In rtb.GetAllItems.OfType(Of RadToolBarButton)()
            rtbi.Enabled = True
            If IsNumeric(rtbi.Value) Then
                If CDbl(rtbi.Value) > maximumValue Then rtbi.Enabled = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Disables toolbar buttons whose numeric Value is below the minimum, after re-enabling all of
    ''' them. Non-numeric values stay enabled.
    ''' </summary>
    Public Shared Sub QualifyNumericButtonValueAgainstMin(ByRef rtb As RadToolBar, ByVal minimumValue As Double)

        For Each rtbi As RadToolBarButton In rtb.GetAllItems.OfType(Of RadToolBarButton)()
            rtbi.Enabled = True
            If IsNumeric(rtbi.Value) Then
                If CDbl(rtbi.Value) < minimumValue Then rtbi.Enabled = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Covers only the buttons inside this drop-down, using the same re-enable-then-test rule as
    ''' the toolbar version.
    ''' </summary>
    Public Shared Sub QualifyNumericButtonValueAgainstMax(ByRef rtbDD As RadToolBarDropDown, ByVal maximumValue As Double)

        For Each rtbi As RadToolBarButton In rtbDD.Buttons
            rtbi.Enabled = True
            If IsNumeric(rtbi.Value) Then
                If CDbl(rtbi.Value) > maximumValue Then rtbi.Enabled = False
            End If
        Next

    End Sub

    Public Shared Sub QualifyNumericButtonValueAgainstMin(ByRef rtbDD As RadToolBarDropDown, ByVal minimumValue As Double)

        For Each rtbi As RadToolBarButton In rtbDD.Buttons
            rtbi.Enabled = True
            If IsNumeric(rtbi.Value) Then
                If CDbl(rtbi.Value) < minimumValue Then rtbi.Enabled = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Applies the same maximum rule to the buttons of a split button.
    ''' </summary>
    Public Shared Sub QualifyNumericButtonValueAgainstMax(ByRef rtbSB As RadToolBarSplitButton, ByVal maximumValue As Double)

        For Each rtbi As RadToolBarButton In rtbSB.Buttons
            rtbi.Enabled = True
            If IsNumeric(rtbi.Value) Then
                If CDbl(rtbi.Value) > maximumValue Then rtbi.Enabled = False
            End If
        Next

    End Sub

    Public Shared Sub QualifyNumericButtonValueAgainstMin(ByRef rtbSB As RadToolBarSplitButton, ByVal minimumValue As Double)

        For Each rtbi As RadToolBarButton In rtbSB.Buttons
            rtbi.Enabled = True
            If IsNumeric(rtbi.Value) Then
                If CDbl(rtbi.Value) < minimumValue Then rtbi.Enabled = False
            End If
        Next

    End Sub

#End Region

#Region "Docks"

    ''' <summary>
    ''' Returns the first command with that exact Name, or Nothing if none matches. Callers must
    ''' check the result for Nothing before using it.
    ''' </summary>
    Public Shared Function FindDockCommand(ByVal dock As RadDock, ByVal commandName As String) As DockCommand

        For Each c As DockCommand In dock.Commands
            If c.Name = commandName Then
                Return c
            End If
        Next

        Return Nothing

    End Function

#End Region

#Region "Textboxes"

    Public Shared Sub Clear(ByRef txt As RadTextBox)

        txt.Text = String.Empty

    End Sub

    Public Shared Sub ClearAndDisable(ByRef txt As RadTextBox)

        Clear(txt)
        txt.Enabled = False

    End Sub

    Public Shared Function HasValue(ByVal txt As RadTextBox) As Boolean

        Return HasValue(txt, New List(Of String))

    End Function

    Public Shared Function HasValue(ByVal txt As RadTextBox, ByVal ignoreValue As String) As Boolean

        Return HasValue(txt, New List(Of String) From {ignoreValue})

    End Function

    ''' <summary>
    ''' The text is trimmed before both checks. Whitespace-only input counts as empty, and " 0 "
    ''' matches an ignore value of "0".
    ''' </summary>
    Public Shared Function HasValue(ByVal txt As RadTextBox, ByVal ignoreValues As List(Of String)) As Boolean

        Return Not (String.IsNullOrEmpty(Trim(txt.Text)) Or ignoreValues.Contains(Trim(txt.Text)))

    End Function

#End Region

#Region "Number Textboxes"

    Public Shared Sub Clear(ByRef txt As RadNumericTextBox)

        txt.Text = String.Empty

    End Sub

    Public Shared Sub ClearAndDisable(ByRef txt As RadNumericTextBox)

        Clear(txt)
        txt.Enabled = False

    End Sub

    ''' <summary>
    ''' An empty numeric box has no Value, so it reports False.
    ''' </summary>
    Public Shared Function HasValue(ByVal txt As RadNumericTextBox) As Boolean

        Return HasValue(txt, New List(Of Double))

    End Function

    Public Shared Function HasValue(ByVal txt As RadNumericTextBox, ByVal ignoreValue As Double) As Boolean

        Return HasValue(txt, New List(Of Double) From {ignoreValue})

    End Function

    Public Shared Function HasValue(ByVal txt As RadNumericTextBox, ByVal ignoreValues As List(Of Double)) As Boolean

        ' Value is a nullable Double. Ignore values are compared for exact equality, so 0 in the
        ' list rejects 0 but not 0.0001.
        Return txt.Value.HasValue AndAlso Not ignoreValues.Contains(txt.Value.Value)

    End Function

#End Region

#End Region

End Class
End Namespace
