' Lets the user load an XML map of an archive, browse it in a tree, and copy one entry's bytes out
' of a separately chosen archive file. btnLoad_Click fills the tree. Selecting a files or
' mainfiles node makes XmlTreeView1_AfterSelect turn that node's hex attributes into a decimal
' offset and size in the text boxes. btnExport_Click then picks lngFlag from the node's first
' attribute and passes the text-box values to ExportFile, which reads from the file named in
' txtFile. The text boxes and lngFlag carry state between these steps, so a node must be selected
' and the archive chosen before exporting.
Option Explicit On 

Imports System.IO
Imports System.Xml
Imports XmlTreeView


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Multiplier applied to XML offsets in ExportFile, so an offset attribute counts 16-byte
    ''' units.
    ''' </summary>
    Private intBuffSize As Integer = 16
    ''' <summary>
    ''' Added to the seek position in ExportFile and set by btnExport_Click just before each export.
    ''' </summary>
    Private lngFlag As Long
    Private xmlDocument = New XmlDataDocument()
    Private xpath_filter As String = "@id[parent::files or parent::file]"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        Dim strLoad As String
        btnLoad.Enabled = False
        dlgOpen.ShowDialog()
        strLoad = dlgOpen.FileName
        If strLoad = "" Or strLoad.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) = False Then
            MessageBox.Show("Invalid type or File Not Selected.", "Didn't Find an XML File")
            btnLoad.Enabled = True
            Exit Sub
        End If
        txtXMLFile.Text = strLoad
        ' A fresh document replaces the previous one, so each load shows only the newly chosen
        ' XML.
        xmlDocument = New XmlDataDocument()
        xmlDocument.Load(strLoad)
        XmlTreeView1.XPathFilter = "attribute::id"
        XmlTreeView1.Load(xmlDocument)
        btnLoad.Enabled = True
    End Sub

    Private Sub XmlTreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles XmlTreeView1.AfterSelect

        Dim SelectedNode As XmlNode

        SelectedNode = XmlTreeView1.XmlDropTarget

        If SelectedNode.Name.ToString <> "file" Then
            If SelectedNode.Name = "files" Then
                ' Offset is the node's second attribute plus its parent's second attribute, both
                ' read as hex. For example, "1A" + "100" gives 26 + 256 = 282, written back as the
                ' decimal text "282".
                txtOffSet1.Text = Long.Parse(SelectedNode.Attributes(1).Value.ToString(), System.Globalization.NumberStyles.HexNumber) + Long.Parse(SelectedNode.ParentNode.Attributes(1).Value.ToString(), System.Globalization.NumberStyles.HexNumber)
                txtSize.Text = SelectedNode.Attributes(2).Value.ToString()
                ' The end value is plain addition of the two boxes. With offset 282 and size 64 it
                ' shows 346.
                txtOffSet2.Text = CInt(txtOffSet1.Text) + CInt(txtSize.Text)
            ElseIf SelectedNode.Name = "mainfiles" Then
                txtSize.Text = SelectedNode.Attributes(2).Value.ToString()
                ' A mainfiles offset uses only its own hex attribute, with no parent offset added.
                txtOffSet1.Text = Long.Parse(SelectedNode.Attributes(1).Value.ToString(), System.Globalization.NumberStyles.HexNumber)
                txtOffSet2.Text = CInt(txtSize.Text) + CInt(txtOffSet1.Text)
            End If
        End If

    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Dim selectedNode As XmlNode
        btnExport.Enabled = False
        selectedNode = XmlTreeView1.XmlDropTarget
        ' Offset and size are there only once a files or mainfiles node has been selected.
        If selectedNode Is Nothing OrElse txtSize.Text = "" Then
            MessageBox.Show("Select a files or mainfiles node to export.", "Export Error")
            btnExport.Enabled = True
            Exit Sub
        End If

        ' The first matching keyword wins, in the order cpudata, cdata, stage, human. Any name
        ' containing "olk" falls through to 0. For example, "stage01" gives &H2000 (8192).
        If selectedNode.Attributes(0).Value.IndexOf("cpudata") <> -1 And selectedNode.Attributes(0).Value.IndexOf("olk") = -1 Then
            lngFlag = &H800
        ElseIf selectedNode.Attributes(0).Value.IndexOf("cdata") <> -1 And selectedNode.Attributes(0).Value.IndexOf("olk") = -1 Then
            lngFlag = &H2800
        ElseIf selectedNode.Attributes(0).Value.IndexOf("stage") <> -1 And selectedNode.Attributes(0).Value.IndexOf("olk") = -1 Then
            lngFlag = &H2000
        ElseIf selectedNode.Attributes(0).Value.IndexOf("human") <> -1 And selectedNode.Attributes(0).Value.IndexOf("olk") = -1 Then
            lngFlag = &H4000
        Else
            lngFlag = 0
        End If

        dlgSave.Title = "Select the location to save " + selectedNode.Attributes(0).Value.ToString()
        dlgSave.FileName = selectedNode.Attributes(0).Value.ToString()

        ' Cancelling the dialog only shows a message. In every path the button is re-enabled
        ' afterwards.
        If dlgSave.ShowDialog() <> System.Windows.Forms.DialogResult.OK OrElse dlgSave.FileName = "" Then
            MessageBox.Show("You didn't select a valid directory, please try your export again.", "Export Error")
        Else
            ExportFile(dlgSave.FileName, CLng(txtOffSet1.Text), CLng(txtSize.Text))
        End If
        btnExport.Enabled = True
    End Sub

    ''' <summary>
    ''' Copies lngSize bytes of the archive, starting at lngOffset * 16 + lngFlag, into strFileName,
    ''' or as many of them as the archive holds.
    ''' lngFlag must already be set by btnExport_Click.
    ''' </summary>
    Private Sub ExportFile(ByVal strFileName As String, ByVal lngOffset As Long, ByVal lngSize As Long)
        Dim intCtr As Long
        Dim arrInputBuffer() As Byte
        Dim fs As FileStream
        Dim offset_convert As Long
        Dim br As BinaryReader = New BinaryReader(File.OpenRead(txtFile.Text))

        ' With offset 282 and flag &H2000, the seek position is 282 × 16 + 8192 = 12704.
        offset_convert = (lngOffset * intBuffSize) + lngFlag

        br.BaseStream.Seek(offset_convert, SeekOrigin.Begin)
        ' ReadBytes stops at the end of the stream, so the buffer can be shorter than lngSize and
        ' the output shorter than requested.
        arrInputBuffer = br.ReadBytes(lngSize)
        br.Close()

        ' FileMode.Create overwrites any existing file of that name.
        fs = New FileStream(strFileName, FileMode.Create)
        Dim bw As BinaryWriter = New BinaryWriter(fs)

        For intCtr = 0 To arrInputBuffer.Length - 1
            bw.Write(arrInputBuffer(intCtr))
        Next

        bw.Close()
        fs.Close()
    End Sub

    Private Sub btnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFile.Click
        ' This changes the filter of the same dlgOpen that btnLoad_Click uses, and later loads
        ' keep it. The ".xml" check in btnLoad_Click still rejects other files.
        dlgOpen.Filter = "All Files|*.*"
        dlgOpen.Title = "Load Associated File"
        If dlgOpen.ShowDialog() <> System.Windows.Forms.DialogResult.OK OrElse dlgOpen.FileName = "" Then
            MessageBox.Show("No File Loaded")
            Exit Sub
        End If

        txtFile.Text = dlgOpen.FileName
        ' This enables export once an archive path is set.
        btnExport.Enabled = True
    End Sub

    Private Sub btnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout.Click
        MessageBox.Show("OLK Ninja is an XML based file parsing system." & ControlChars.NewLine & _
        "Originally written for gamemods.example." & ControlChars.NewLine & ControlChars.NewLine & _
        "Written by Jane Doe (jdoe)" & ControlChars.NewLine & ControlChars.NewLine & _
        "Additional Information Provided by contributor42 & everyone @ gamemods.example", "About OLK Ninja")
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        MessageBox.Show("In order to extract any files, you have to load the included (or modified) sc2x.xml AND the ORIGINAL root.olk." & ControlChars.NewLine & _
        "Feel free to edit the XML template. Please share any additional findings with gamemods.example." & ControlChars.NewLine & ControlChars.NewLine & _
        "Visit www.gamemods.example for full help and updated XML templates.", "OLK Ninja QuickHelp")
    End Sub
End Class
