Imports System.Reflection
Imports System.Xml
Imports Xunit

Public Class XmlTreeViewTests

    <Fact>
    Public Sub ACallerLoadsADocumentAndCtrlNInsertsACopyUnderTheSelectedNode()
        Dim document As New XmlDocument()
        document.LoadXml("<shop><good name=""fruit""><good name=""apple""/></good><note/></shop>")
        Using form As New Form()
            ' LabelEdit is set before the tree is shown, since Windows starts a label edit only in
            ' a tree that allows them.
            Dim tree As New Global.XmlTreeView.XmlTreeView() With {.LabelEdit = True}
            form.Controls.Add(tree)
            form.Show()

            ' The filter is set before Load: note has no name attribute and gets no node, and each
            ' node's text is its name value.
            tree.XPathFilter = "@name"
            tree.Load(document)
            Assert.Same(document, tree.ActiveXmlDocument)
            ' Only elements that the filter selects from are shown; the first is selected.
            Assert.Equal("fruit", tree.Nodes.Cast(Of TreeNode)().Single().Text)
            ' XmlDropTarget is the element behind the selected node, here the fruit good.
            Assert.Same(document.DocumentElement.FirstChild, tree.XmlDropTarget)

            Dim template As XmlElement = document.CreateElement("good")
            template.SetAttribute("name", "new good")
            tree.XmlInsertionNode = template
            ' OnKeyDown is protected, so it is invoked by reflection to send Ctrl+N as a key press
            ' would.
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tree, {New KeyEventArgs(Keys.Control Or Keys.N)})

            ' The copy goes after apple as the last child, in the caller's own document object.
            Assert.Equal("<good name=""fruit""><good name=""apple"" /><good name=""new good"" /></good>", document.DocumentElement.FirstChild.OuterXml)
            Assert.Equal("new good", tree.SelectedNode.Text)
            Assert.Same(tree.Nodes(0), tree.SelectedNode.Parent)
            Assert.True(tree.SelectedNode.IsEditing)
        End Using
    End Sub

End Class
