Option Explicit On
Option Strict On

Public Class XmlTreeView : Inherits System.Windows.Forms.TreeView


    '---------------------------------------------------------------------------
    ' Class member variables
    '---------------------------------------------------------------------------
    Private drag_node As TreeNode = Nothing
    Private last_drop_node As TreeNode = Nothing
    Private xpath_remove_query As String = ""
    Private xml_document As System.Xml.XmlDocument = Nothing
    Private right_mouse_drag As Boolean = False
    Private suppress_label_edit As Boolean = False
    Private xpath_filter As String = ""
    Private new_node As System.Xml.XmlNode = Nothing            ' Node to be inserted
    Private drag_drop_active As Boolean = False
    Private enable_edit_node As Boolean = True
    Private enable_delete_node As Boolean = True
    Private enable_insert_node As Boolean = True


    '---------------------------------------------------------------------------
    ' Public interface
    '---------------------------------------------------------------------------
    Public ReadOnly Property XmlDropTarget() As System.Xml.XmlNode
        Get
            If SelectedNode Is Nothing Then
                Return Nothing
            End If

            ' Requires Load to have been called.
            Return xml_document.DocumentElement.SelectSingleNode(Me.buildXPathQuery(Me.SelectedNode))
        End Get

    End Property

    ''''A readonly reference to the XmlDocument passed to Load()
    Public ReadOnly Property ActiveXmlDocument() As System.Xml.XmlDocument
        Get
            Return xml_document
        End Get
    End Property

    ''''Determine if we are dragging and dropping..
    Public ReadOnly Property DragDropActive() As Boolean
        Get
            Return drag_drop_active
        End Get
    End Property

    ''''Flag to allow or disable Node Editing (triggered via F2 press by default)
    Public Property EnableEditNode() As Boolean
        Get
            Return enable_edit_node
        End Get
        Set(ByVal Value As Boolean)
            enable_edit_node = Value
        End Set
    End Property


    ''''Flag to allow or disable Node Insertion (triggered via CONTROL+N keyboard press)
    Public Property EnableInsertNode() As Boolean
        Get
            Return enable_insert_node
        End Get
        Set(ByVal Value As Boolean)
            enable_insert_node = Value
        End Set
    End Property

    ''''Flag to allow or disable Node Deletion (triggered via Delete keyboard press)
    Public Property EnableDeleteNode() As Boolean
        Get
            Return enable_delete_node
        End Get
        Set(ByVal Value As Boolean)
            enable_delete_node = Value
        End Set
    End Property

    ''''Property to filter the insertion of XmlNodes based on an XPath filter 
    Public Property XPathFilter() As String
        Get
            Return xpath_filter
        End Get

        Set(ByVal Value As String)
            xpath_filter = Value
        End Set
    End Property

    ''''Set or get an insertable node
    Public Property XmlInsertionNode() As System.Xml.XmlNode
        Get
            Return new_node
        End Get

        Set(ByVal Value As System.Xml.XmlNode)
            If Not (Value Is Nothing) Then
                ' A copy is stored, so later changes to the caller's node do not affect inserts.
                ' Nothing is ignored, so the template cannot be cleared.
                new_node = Value.Clone
            End If
        End Set
    End Property

    ''' <summary>
    ''' The document must have a DocumentElement. The root itself is not shown, only its
    ''' descendants.
    ''' </summary>
    Public Sub Load(ByVal document As System.Xml.XmlDocument)
        xml_document = document
        Me.Nodes.Clear()
        Me.populateTreeControl(document.DocumentElement, Me.Nodes)

        If Me.Nodes.Count > 0 Then
            ' Preselects the first item and records its path, so the drag state starts out
            ' matching the selection.
            drag_node = Me.Nodes.Item(0)
            xpath_remove_query = Me.buildXPathQuery(drag_node)
            SelectedNode = drag_node
        End If
    End Sub


    '---------------------------------------------------------------------------
    ' Helper methods
    '---------------------------------------------------------------------------
    Private Sub populateTreeControl(ByVal document As System.Xml.XmlNode, ByVal nodes As TreeNodeCollection)
        Dim xml_node As System.Xml.XmlNode
        Dim tree_node As TreeNode
        Dim xml_attribute As System.Xml.XmlNode

        ' A child appears only if the filter selects something from it, and its label is that
        ' value. Non-matching children are skipped together with their subtrees.
        For Each xml_node In document.ChildNodes

            ' Get the name attribute for this good
            xml_attribute = xml_node.SelectSingleNode(xpath_filter)
            If Not (xml_attribute Is Nothing) Then

                ' Add this good to the tree
                tree_node = New TreeNode(xml_attribute.Value)
                nodes.Add(tree_node)
                populateTreeControl(xml_node, tree_node.Nodes)

            End If
        Next
    End Sub


    ''' <summary>
    ''' Builds a path for a tree node that is resolved against DocumentElement. It starts at
    ''' DocumentElement because populateTreeControl adds only its children. The loop runs at least
    ''' once, so a non-null node always yields a non-empty path. XPathFilter must be the same as
    ''' when the tree was loaded, or the positions will not match.
    ''' </summary>
    Private Function buildXPathQuery(ByVal node As TreeNode) As String
        Dim query As String = ""

        Do
            query = "*[" & xpath_filter & "][" & CStr(node.Index + 1) & "]/" & query
            node = node.Parent
        Loop Until node Is Nothing

        ' Remove the trailing "/" character
        Return query.Substring(0, query.Length - 1)
    End Function


    Private Sub swapXmlDocumentNodes()
        Dim drag_xml_node As System.Xml.XmlNode                  ' Select the node from the list
        Dim drop_xml_node As System.Xml.XmlNode                  ' Select the node from the list

        ' xpath_remove_query was captured on MouseDown, before the tree moved, so it still finds
        ' the old XML node. drag_node is already at its new tree position, so the parent path
        ' below describes the destination.
        drag_xml_node = xml_document.DocumentElement.SelectSingleNode(xpath_remove_query)
        drag_xml_node.ParentNode.RemoveChild(drag_xml_node)

        '----------------------------------------------------------------------
        ' Now find the target parent
        '----------------------------------------------------------------------
        Dim xpath_parent_query As String = Me.buildXPathQuery(drag_node)
        ' Dropping the last step leaves the path of the new parent.
        xpath_parent_query = xpath_parent_query.Substring(0, xpath_parent_query.LastIndexOf("/"))
        drop_xml_node = xml_document.DocumentElement.SelectSingleNode(xpath_parent_query)

        '----------------------------------------------------------------------
        ' And insert the node
        '----------------------------------------------------------------------
        If drag_node.Parent.Nodes.Count = 1 Then
            drop_xml_node.AppendChild(drag_xml_node)
        Else
            Dim i As Integer
            Dim siblings As System.Xml.XmlNodeList = drop_xml_node.SelectNodes("*[" & xpath_filter & "]")

            ' Inserts before the shown child at the tree index, counting only the children that
            ' the filter shows. If the index is past the last one, the loop ends without
            ' inserting and the node is appended.
            For i = 0 To siblings.Count - 1
                If i = drag_node.Index Then
                    drop_xml_node.InsertBefore(drag_xml_node, siblings(i))
                    Exit Sub
                End If
            Next
            drop_xml_node.AppendChild(drag_xml_node)
        End If

    End Sub

    '---------------------------------------------------------------------------
    ' Event Handlers
    '---------------------------------------------------------------------------
    Private Sub XmlTreeView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles Me.ItemDrag
        DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub

    Private Sub XmlTreeView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' See if the data can be dropped here.
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            e.Effect = DragDropEffects.Move
            drag_drop_active = True
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub XmlTreeView_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DragLeave
        ' A drag of a node that leaves or ends without a drop here brings the XML in line with
        ' the place that a right drag has already given the node in the tree.
        If drag_drop_active AndAlso Not (drag_node Is Nothing) AndAlso Me.buildXPathQuery(drag_node) <> xpath_remove_query Then
            swapXmlDocumentNodes()
            xpath_remove_query = Me.buildXPathQuery(drag_node)
            OnAfterSelect(New TreeViewEventArgs(SelectedNode))
        End If
        drag_drop_active = False
    End Sub

    Private Sub XmlTreeView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim target_node As TreeNode
        Dim pt As Point

        drag_drop_active = False
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) = False Then
            Exit Sub
        End If

        ' For a right drag the tree was already reordered during DragOver, so only the XML is
        ' updated here. The node was selected before its XML moved, so its selection is raised
        ' again for those that read XmlDropTarget.
        If right_mouse_drag = True Then
            swapXmlDocumentNodes()
            OnAfterSelect(New TreeViewEventArgs(SelectedNode))

            ' Clearing the drag state means the next move needs a fresh MouseDown.
            drag_node = Nothing
            last_drop_node = drag_node
            xpath_remove_query = ""
        Else
            pt = PointToClient(New Point(e.X, e.Y))
            target_node = GetNodeAt(pt)
            If drag_node Is target_node Then
                Exit Sub
            End If

            ' Return if the node is null.
            If target_node Is Nothing Then
                Exit Sub
            End If

            ' Remove the drag node from its current
            ' location and add it as a child of the target node.
            drag_node.Remove()
            target_node.Nodes.Add(drag_node)

            ' Delete the item from our XmlDocument and insert it to the new location
            swapXmlDocumentNodes()

            ' Prevent infinite drag recursive loop..
            drag_node = Nothing
            last_drop_node = drag_node
            xpath_remove_query = ""
        End If
    End Sub


    Private Sub XmlTreeView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        Dim tree_node As TreeNode
        Dim pt As Point
        Dim parent_node As TreeNode
        Dim i As Integer
        Dim j As Integer
        Dim new_nodes As TreeNode()

        ' See if the data can be dropped here.
        If Not (e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True)) Then
            Exit Sub
        End If

        ' Get the node under the mouse.
        pt = PointToClient(New Point(e.X, e.Y))
        tree_node = GetNodeAt(pt)
        If tree_node Is Nothing Then Exit Sub
        ' DragOver fires on every mouse move. The work is repeated only when the pointer reaches a
        ' different node.
        If tree_node Is last_drop_node Then
            Exit Sub
        End If

        ' Select the node under the pointer
        SelectedNode = tree_node
        last_drop_node = tree_node

        ' Prevent drop if we are targetting ourself
        If drag_node Is tree_node Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If

        ' See if we are doing a standard drag and drop, or
        ' the right-mouse drag to reposition the XML entities
        If right_mouse_drag = True Then
            parent_node = tree_node.Parent

            ' See if we are trying to drop onto a sibling. Top-level nodes have no parent node
            ' and stay in place.
            If drag_node.Parent Is parent_node And Not (parent_node Is Nothing) Then
                ' Reposition child nodes
                ReDim new_nodes(parent_node.Nodes.Count)
                j = new_nodes.Length - 1

                ' Convert the parent nodes into an array
                For i = 0 To j - 1
                    ' The first child is taken each time because removing it shifts the others
                    ' down.
                    new_nodes(i) = parent_node.Nodes.Item(0)
                    parent_node.Nodes.Item(0).Remove()
                Next i

                ' Now re-add the nodes moving the current ToNode to the place of the
                ' target drop node: next to each other the two switch positions, and
                ' the nodes between them shift by one, as the XML does on the drop
                For i = 0 To j - 1
                    If new_nodes(i) Is tree_node Then
                        If Array.IndexOf(new_nodes, drag_node) < i Then parent_node.Nodes.Add(tree_node)
                        parent_node.Nodes.Add(drag_node)
                        If Array.IndexOf(new_nodes, drag_node) > i Then parent_node.Nodes.Add(tree_node)
                    ElseIf Not (new_nodes(i) Is drag_node) Then
                        parent_node.Nodes.Add(new_nodes(i))
                    End If
                Next
                ' After the swap, drag_node sits under the pointer. Recording it makes the next
                ' DragOver at the same spot exit early instead of swapping back.
                last_drop_node = drag_node
                e.Effect = DragDropEffects.Move

                ' Select the node under the drag node
                SelectedNode = drag_node
            Else
                ' Disallow removal
                e.Effect = DragDropEffects.None
            End If
        Else
            ' If the tree_node is our parent, then dont allow
            ' the drop since we can only swap between siblings, nor
            ' if it lies below the drag node, which cannot hold itself
            Dim ancestor As TreeNode = tree_node.Parent
            Do Until ancestor Is Nothing OrElse ancestor Is drag_node
                ancestor = ancestor.Parent
            Loop
            If drag_node.Parent Is tree_node Or ancestor Is drag_node Then
                e.Effect = DragDropEffects.None
            Else
                e.Effect = DragDropEffects.Move
            End If
        End If
    End Sub

    Private Sub XmlTreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim mouse_down_loc As New Point(e.X, e.Y)

        ' Get the node at the current mouse pointer location.
        drag_node = GetNodeAt(mouse_down_loc)
        If drag_node Is Nothing Then
            Exit Sub
        End If

        ' If the node is the one we selected for editing,
        '  but the user has done a left mouse-click on the node,
        '  then suppress_label_edit only if it hasn't changed since
        '  the last click.
        If enable_edit_node = True And Me.SelectedNode Is drag_node Then
            suppress_label_edit = False
        Else
            suppress_label_edit = True
        End If

        ' Select the node we are positioned on
        xpath_remove_query = Me.buildXPathQuery(drag_node)
        SelectedNode = drag_node

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' Note this implies we are doing a XML node swap
            right_mouse_drag = True
        Else
            right_mouse_drag = False
        End If
    End Sub

    Private Sub XmlTreeView_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles Me.BeforeLabelEdit
        ' Suppress edits for multi-click if
        ' the node is already in edit mode
        e.CancelEdit = suppress_label_edit
    End Sub

    Private Sub XmlTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles Me.AfterLabelEdit
        If e.CancelEdit = True Then
            Exit Sub
        End If
        ' An empty or unchanged label is cancelled so the XML is not rewritten.
        If e.Label Is Nothing OrElse e.Label.Length < 1 OrElse StrComp(e.Label, SelectedNode.Text) = 0 Then
            e.CancelEdit = True
            Exit Sub
        End If

        Dim xpath_query As String
        Dim xml_attribute As System.Xml.XmlNode             ' The actual Name attribute
        Dim xml_parent As System.Xml.XmlNode                ' The parent to this property

        xpath_query = Me.buildXPathQuery(e.Node)
        xml_parent = xml_document.DocumentElement.SelectSingleNode(xpath_query)

        ' Get the name attribute for this good
        xml_attribute = xml_parent.SelectSingleNode(xpath_filter)
        ' The edited text replaces the value of the node the filter selects, which is the same
        ' value the tree displays.
        xml_attribute.Value = e.Label

    End Sub

    Private Sub DeleteNode()
        If SelectedNode Is Nothing Then
            Exit Sub
        End If

        Dim xpath_query As String
        Dim xml_property As System.Xml.XmlNode              ' This XML property

        ' Get the Node corresponding to this instance
        xpath_query = Me.buildXPathQuery(SelectedNode)
        xml_property = xml_document.DocumentElement.SelectSingleNode(xpath_query)

        ' Remove the Xml Node
        If Not (xml_property.ParentNode Is xml_document.DocumentElement) Then
            xml_property.ParentNode.RemoveChild(xml_property)

            ' Then delete the tree node
            SelectedNode.Remove()
        End If
    End Sub

    Private Sub InsertNode()

        If SelectedNode Is Nothing Then
            Exit Sub
        End If

        ' Only insert if we have a new node defined..
        If Not (new_node Is Nothing) Then

            Dim xml_property As System.Xml.XmlNode      ' The actual Name attribute
            Dim xml_parent As System.Xml.XmlNode        ' The parent to the new node
            Dim xml_insert As System.Xml.XmlNode        ' The node being inserted
            Dim new_child As TreeNode                   ' The tree node to be created 

            ' Append the new node
            xml_insert = xml_document.ImportNode(new_node, True)

            ' Add the node to the corresponding parent
            Dim xpath_query As String = Me.buildXPathQuery(SelectedNode)
            xml_parent = xml_document.DocumentElement.SelectSingleNode(xpath_query)

            ' The node is appended last in the XML, like the tree node added below, so filtered
            ' positions agree.
            xml_parent.AppendChild(xml_insert)

            ' Re-insert by querying the newly created xml tag
            xml_property = xml_insert.SelectSingleNode(xpath_filter)

            ' Insert a new tree-node, make it the active node and then initiate the label edit event
            new_child = SelectedNode.Nodes.Add(xml_property.Value)

            ' Expand the child nodes of this new node
            Me.populateTreeControl(xml_insert, new_child.Nodes)

            ' Finally make the node selected and begin the edit to allow users to change the name
            SelectedNode = new_child
            ' Without this, BeforeLabelEdit could cancel the programmatic edit.
            suppress_label_edit = False
            new_child.BeginEdit()
        End If
    End Sub

    Private Sub EditNode()

        If SelectedNode Is Nothing Then
            Exit Sub
        End If

        suppress_label_edit = False
        SelectedNode.BeginEdit()
    End Sub

    Private Sub XmlTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode

            Case System.Windows.Forms.Keys.F2
                If EnableEditNode = True Then
                    EditNode()
                End If

            Case System.Windows.Forms.Keys.N
                ' Control must be the only modifier, so Ctrl+Shift+N is ignored. F2 and Delete act
                ' regardless of modifiers.
                If e.Modifiers = System.Windows.Forms.Keys.Control Then
                    If EnableInsertNode = True Then
                        InsertNode()
                    End If
                End If

            Case System.Windows.Forms.Keys.Delete
                If (EnableDeleteNode) Then
                    DeleteNode()
                End If
        End Select
    End Sub

End Class
