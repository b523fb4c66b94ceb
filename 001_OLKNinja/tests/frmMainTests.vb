Imports System.IO
Imports System.Reflection
Imports OLK_Ninja
Imports Xunit

Public Class frmMainTests
    Implements IDisposable

    Private ReadOnly form As New frmMain()
    ' The folder stays: Mono's file dialog hangs on accepting a name when the folder that it
    ' last used has gone.
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "OLKNinja.Tests")).FullName

    ''' <summary>
    ''' Offsets are hex in 16-byte units, sizes decimal; a files offset adds its parent's. The
    ''' comment is not shown in the tree.
    ''' </summary>
    Private Const Template As String =
        "<olk id=""root.olk"">" &
        "<mainfiles id=""main.bin"" offset=""2"" size=""64""><!-- parts -->" &
        "<files id=""part.bin"" offset=""1A"" size=""16""/><files id=""next.bin"" offset=""3"" size=""8""/><files id=""last.bin"" offset=""4"" size=""8""/>" &
        "</mainfiles>" &
        "<mainfiles id=""stage.bin"" offset=""10"" size=""32""/>" &
        "</olk>"

    Public Sub New()
        Array.ForEach(Directory.GetFiles(folder), AddressOf File.Delete)
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
    End Sub

    Private Function Find(Of T As Control)(ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Function Tree() As XmlTreeView.XmlTreeView
        Return Find(Of XmlTreeView.XmlTreeView)("XmlTreeView1")
    End Function

    Private Function Click(ByVal button As String, ByVal ParamArray answers() As String) As List(Of String)
        Return Dialogs.Run(AddressOf Find(Of Button)(button).PerformClick, answers)
    End Function

    Private Function WriteFile(ByVal name As String, ByVal text As String) As String
        Dim file As String = Path.Combine(folder, name)
        System.IO.File.WriteAllText(file, text)
        Return file
    End Function

    Private Sub LoadXml(Optional ByVal text As String = Template)
        Assert.Empty(Click("btnLoad", WriteFile("template.xml", text)))
    End Sub

    Private Function Ids(ByVal nodes As TreeNodeCollection) As String()
        Return nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
    End Function

    Private Function XmlIds(ByVal xpath As String) As String()
        Return Tree().ActiveXmlDocument.SelectNodes(xpath).Cast(Of Xml.XmlNode)().Select(Function(n) n.Attributes("id").Value).ToArray()
    End Function

    ''' <summary>Raises one of the tree's own events, as the window system would.</summary>
    Private Sub Raise(ByVal name As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Tree(), {args})
    End Sub

    ''' <summary>
    ''' Presses a node with a mouse button, moves it over each point of the tree in turn and lets
    ''' go. As the window system does, each event starts with the allowed effect, and the drop
    ''' comes only if the last DragOver left an effect; else the drag leaves.
    ''' </summary>
    Private Sub Drag(ByVal button As MouseButtons, ByVal node As TreeNode, ByVal ParamArray path() As Drawing.Point)
        Dim at = Function(name As String, target As Drawing.Point) As DragDropEffects
                     Dim over As Drawing.Point = Tree().PointToScreen(target + New Drawing.Size(2, 2))
                     Dim args As New DragEventArgs(New DataObject(node), 0, over.X, over.Y, DragDropEffects.Move, DragDropEffects.Move)
                     Raise(name, args)
                     Return args.Effect
                 End Function
        Raise("OnMouseDown", New MouseEventArgs(button, 1, node.Bounds.X + 2, node.Bounds.Y + 2, 0))
        at("OnDragEnter", path(0))
        Dim effect As DragDropEffects
        For Each target In path
            effect = at("OnDragOver", target)
        Next
        If effect <> DragDropEffects.None Then at("OnDragDrop", path.Last()) Else Raise("OnDragLeave", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub StartOpensTheMainWindow()
        Assert.Equal("OLK Ninja", Dialogs.StartAndClose(GetType(frmMain).Assembly))
    End Sub

    <Fact>
    Public Sub LoadXmlShowsTheIdsAsATreeAndRefusesOtherNames()
        LoadXml()
        Assert.Equal({"main.bin", "stage.bin"}, Ids(Tree().Nodes))
        Assert.Equal({"part.bin", "next.bin", "last.bin"}, Ids(Tree().Nodes(0).Nodes))

        Dim messages = Click("btnLoad", WriteFile("template.txt", Template))
        Assert.Equal({"Didn't Find an XML File: Invalid type or File Not Selected."}, messages)

        LoadXml("<olk><mainfiles id=""other.bin"" offset=""1"" size=""8""/></olk>")
        Assert.Equal({"other.bin"}, Ids(Tree().Nodes))
    End Sub

    <Fact>
    Public Sub SelectingFilesAndMainfilesFillsOffsetsAndSize()
        LoadXml()
        ' 1A + 2 = 26 + 2; the end adds the size.
        Tree().SelectedNode = Tree().Nodes(0).Nodes(0)
        Assert.Equal({"28", "44", "16"}, {Find(Of TextBox)("txtOffSet1").Text, Find(Of TextBox)("txtOffSet2").Text, Find(Of TextBox)("txtSize").Text})
        Tree().SelectedNode = Tree().Nodes(0)
        Assert.Equal({"2", "66", "64"}, {Find(Of TextBox)("txtOffSet1").Text, Find(Of TextBox)("txtOffSet2").Text, Find(Of TextBox)("txtSize").Text})
    End Sub

    <Fact>
    Public Sub LoadOlkShowsThePathAndEnablesExport()
        Assert.Equal({": No File Loaded"}, Click("btnFile", New String() {Nothing}))
        Assert.False(Find(Of Button)("btnExport").Enabled)

        Dim archive As String = WriteFile("root.olk", "archive")
        Assert.Empty(Click("btnFile", archive))
        Assert.Equal(archive, Find(Of TextBox)("txtFile").Text)
        Assert.True(Find(Of Button)("btnExport").Enabled)
        ' Before an XML is loaded, there is nothing to export.
        Assert.Equal({"Export Error: Select a files or mainfiles node to export."}, Click("btnExport"))
    End Sub

    <Fact>
    Public Sub ExportWritesSizeBytesFromTheOffsetPlusTheFlagOfTheId()
        Dim archive As Byte() = Enumerable.Range(0, &H4100).Select(Function(i) CByte(i Mod 251)).ToArray()
        File.WriteAllBytes(Path.Combine(folder, "root.olk"), archive)
        Dim ids As String() = {"cpudata.bin", "cdata.bin", "stage.bin", "human.bin", "human.olk", "other.bin"}
        Dim flags As Integer() = {&H800, &H2800, &H2000, &H4000, 0, 0}
        LoadXml("<olk>" & String.Concat(ids.Select(Function(id) "<mainfiles id=""" & id & """ offset=""1"" size=""16""/>")) & "</olk>")
        Click("btnFile", Path.Combine(folder, "root.olk"))

        For index As Integer = 0 To ids.Length - 1
            Tree().SelectedNode = Tree().Nodes(index)
            Dim exported As String = Path.Combine(folder, index & ".bin")
            Assert.Empty(Click("btnExport", exported))
            Assert.Equal(archive.Skip(16 + flags(index)).Take(16), File.ReadAllBytes(exported))
        Next

        Assert.Equal({"Export Error: You didn't select a valid directory, please try your export again."}, Click("btnExport", New String() {Nothing}))

        ' An archive that ends first gives the bytes that it holds.
        LoadXml("<olk><mainfiles id=""tail.bin"" offset=""40F"" size=""64""/></olk>")
        Assert.Empty(Click("btnExport", Path.Combine(folder, "tail.bin")))
        Assert.Equal(archive.Skip(&H40F0), File.ReadAllBytes(Path.Combine(folder, "tail.bin")))
    End Sub

    <Fact>
    Public Sub AboutAndHelpShowTheirMessages()
        Assert.StartsWith("About OLK Ninja: OLK Ninja is an XML based file parsing system.", Click("btnAbout").Single())
        Assert.StartsWith("OLK Ninja QuickHelp: In order to extract any files", Click("btnHelp").Single())
    End Sub

    <Fact>
    Public Sub F2RenameWritesTheNewTextIntoTheIdAttribute()
        LoadXml()
        Dim node As TreeNode = Tree().Nodes(0).Nodes(1)
        Tree().SelectedNode = node
        ' Windows starts a label edit only in a tree that allows them.
        Assert.True(Tree().LabelEdit)
        Raise("OnKeyDown", New KeyEventArgs(Keys.F2))
        Assert.True(node.IsEditing)
        Tree().Controls.OfType(Of TextBox)().Single().Text = "renamed.bin"
        node.EndEdit(False)
        Assert.Equal({"part.bin", "renamed.bin", "last.bin"}, XmlIds("//files"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesANestedNodeButNotATopLevelOne()
        LoadXml()
        Tree().SelectedNode = Tree().Nodes(0).Nodes(0)
        Raise("OnKeyDown", New KeyEventArgs(Keys.Delete))
        Assert.Equal({"next.bin", "last.bin"}, Ids(Tree().Nodes(0).Nodes))
        Assert.Equal({"next.bin", "last.bin"}, XmlIds("//files"))

        Tree().SelectedNode = Tree().Nodes(1)
        Raise("OnKeyDown", New KeyEventArgs(Keys.Delete))
        Assert.Equal({"main.bin", "stage.bin"}, Ids(Tree().Nodes))
        Assert.Equal({"main.bin", "stage.bin"}, XmlIds("/olk/mainfiles"))
    End Sub

    <Fact>
    Public Sub LeftDragMovesANodeUnderAnotherAndRightDragSwapsSiblings()
        LoadXml()
        ' The window system hands drag events only to a control that allows drops.
        Assert.True(Tree().AllowDrop)
        Tree().ExpandAll()
        Drag(MouseButtons.Left, Tree().Nodes(0).Nodes(2), Tree().Nodes(1).Bounds.Location)
        Assert.Equal({"last.bin"}, Ids(Tree().Nodes(1).Nodes))
        Assert.Equal({"last.bin"}, XmlIds("//mainfiles[@id='stage.bin']/files"))

        Drag(MouseButtons.Right, Tree().Nodes(0).Nodes(0), Tree().Nodes(0).Nodes(1).Bounds.Location)
        Assert.Equal({"next.bin", "part.bin"}, Ids(Tree().Nodes(0).Nodes))
        Assert.Equal({"next.bin", "part.bin"}, XmlIds("//mainfiles[@id='main.bin']/files"))
        ' The boxes show the dragged node's own offsets.
        Assert.Equal("28", Find(Of TextBox)("txtOffSet1").Text)

        ' A node does not go below itself.
        Drag(MouseButtons.Left, Tree().Nodes(0), Tree().Nodes(0).Nodes(0).Bounds.Location)
        Assert.Equal({"main.bin", "stage.bin"}, XmlIds("/olk/mainfiles"))
        Assert.Equal({"next.bin", "part.bin"}, Ids(Tree().Nodes(0).Nodes))
    End Sub

    <Fact>
    Public Sub RightDragsThatSkipANodeOrEndWithoutADropKeepTheXmlInStep()
        LoadXml()
        Tree().ExpandAll()
        Dim nodes As TreeNodeCollection = Tree().Nodes(0).Nodes
        ' Skipping next.bin gives what passing over it gives.
        Drag(MouseButtons.Right, nodes(0), nodes(2).Bounds.Location)
        Assert.Equal({"next.bin", "last.bin", "part.bin"}, Ids(nodes))
        Assert.Equal({"next.bin", "last.bin", "part.bin"}, XmlIds("//files"))

        ' Let go over a node of another parent, where no drop is allowed.
        Drag(MouseButtons.Right, nodes(2), nodes(1).Bounds.Location, Tree().Nodes(1).Bounds.Location)
        Assert.Equal({"next.bin", "part.bin", "last.bin"}, Ids(nodes))
        Assert.Equal({"next.bin", "part.bin", "last.bin"}, XmlIds("//files"))
    End Sub

    <Fact>
    Public Sub DragsOverTheEmptyAreaOrBetweenTopLevelNodesChangeNothing()
        LoadXml()
        Tree().ExpandAll()
        Dim below As New Drawing.Point(2, Tree().Nodes(1).Bounds.Bottom + 20)
        Dim nodes As TreeNodeCollection = Tree().Nodes(0).Nodes
        ' A left drag let go below the last node moves nothing.
        Drag(MouseButtons.Left, nodes(2), Tree().Nodes(1).Bounds.Location, below)
        ' Mono's tree fails on a mouse move in a drag when no node is selected.
        Raise("OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, below.X, below.Y, 0))
        Assert.Same(Tree().Nodes(1), Tree().SelectedNode)
        Assert.Equal({"part.bin", "next.bin", "last.bin"}, XmlIds("//files"))

        ' A right drag keeps the swaps made before it left the nodes.
        Dim part As TreeNode = nodes(0)
        Drag(MouseButtons.Right, part, nodes(1).Bounds.Location, nodes(2).Bounds.Location, below)
        Assert.Same(part, Tree().SelectedNode)
        Assert.Equal({"next.bin", "last.bin", "part.bin"}, Ids(nodes))
        Assert.Equal({"next.bin", "last.bin", "part.bin"}, XmlIds("//files"))

        ' Only nodes under the same parent node swap.
        Drag(MouseButtons.Right, Tree().Nodes(0), Tree().Nodes(1).Bounds.Location)
        Assert.Equal({"main.bin", "stage.bin"}, Ids(Tree().Nodes))
        Assert.Equal({"main.bin", "stage.bin"}, XmlIds("/olk/mainfiles"))
        Assert.Equal({"next.bin", "last.bin", "part.bin"}, XmlIds("/olk/mainfiles[1]/files"))
    End Sub

End Class
