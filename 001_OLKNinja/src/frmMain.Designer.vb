Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents XmlTreeView1 As XmlTreeView.XmlTreeView
    Friend WithEvents picPreview As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pb1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents txtXMLFile As System.Windows.Forms.TextBox
    Friend WithEvents txtSize As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tt1 As System.Windows.Forms.ToolTip
    Friend WithEvents txtOffSet1 As System.Windows.Forms.TextBox
    Friend WithEvents txtOffSet2 As System.Windows.Forms.TextBox
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnAbout As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtXMLFile = New System.Windows.Forms.TextBox()
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.XmlTreeView1 = New XmlTreeView.XmlTreeView()
        Me.picPreview = New System.Windows.Forms.PictureBox()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.pb1 = New System.Windows.Forms.ProgressBar()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.txtOffSet1 = New System.Windows.Forms.TextBox()
        Me.txtOffSet2 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSize = New System.Windows.Forms.TextBox()
        Me.tt1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnFile = New System.Windows.Forms.Button()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnAbout = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtXMLFile
        '
        Me.txtXMLFile.Location = New System.Drawing.Point(8, 8)
        Me.txtXMLFile.Name = "txtXMLFile"
        Me.txtXMLFile.ReadOnly = True
        Me.txtXMLFile.Size = New System.Drawing.Size(424, 20)
        Me.txtXMLFile.TabIndex = 0
        Me.txtXMLFile.Text = ""
        '
        'btnLoad
        '
        Me.btnLoad.Location = New System.Drawing.Point(448, 8)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.TabIndex = 1
        Me.btnLoad.Text = "Load XML"
        '
        'dlgOpen
        '
        Me.dlgOpen.Filter = "XML Files|*.xml|All Files|*.*"
        Me.dlgOpen.Title = "Open XML Parser"
        '
        'dlgSave
        '
        Me.dlgSave.Title = "Save Exported File to:"
        '
        'XmlTreeView1
        '
        Me.XmlTreeView1.AllowDrop = True
        Me.XmlTreeView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.XmlTreeView1.EnableDeleteNode = True
        Me.XmlTreeView1.EnableEditNode = True
        Me.XmlTreeView1.EnableInsertNode = True
        Me.XmlTreeView1.ImageIndex = -1
        Me.XmlTreeView1.LabelEdit = True
        Me.XmlTreeView1.Location = New System.Drawing.Point(8, 62)
        Me.XmlTreeView1.Name = "XmlTreeView1"
        Me.XmlTreeView1.SelectedImageIndex = -1
        Me.XmlTreeView1.Size = New System.Drawing.Size(264, 280)
        Me.XmlTreeView1.TabIndex = 10
        Me.XmlTreeView1.XmlInsertionNode = Nothing
        Me.XmlTreeView1.XPathFilter = ""
        '
        'picPreview
        '
        Me.picPreview.Location = New System.Drawing.Point(296, 150)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Size = New System.Drawing.Size(280, 192)
        Me.picPreview.TabIndex = 3
        Me.picPreview.TabStop = False
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(424, 350)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.TabIndex = 5
        Me.btnImport.Text = "Import"
        Me.btnImport.Visible = False
        '
        'pb1
        '
        Me.pb1.Location = New System.Drawing.Point(8, 350)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(264, 23)
        Me.pb1.TabIndex = 6
        '
        'btnExport
        '
        Me.btnExport.Enabled = False
        Me.btnExport.Location = New System.Drawing.Point(336, 350)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.TabIndex = 4
        Me.btnExport.Text = "Export"
        '
        'txtOffSet1
        '
        Me.txtOffSet1.Location = New System.Drawing.Point(384, 66)
        Me.txtOffSet1.Name = "txtOffSet1"
        Me.txtOffSet1.ReadOnly = True
        Me.txtOffSet1.Size = New System.Drawing.Size(192, 20)
        Me.txtOffSet1.TabIndex = 11
        Me.txtOffSet1.Text = ""
        '
        'txtOffSet2
        '
        Me.txtOffSet2.Location = New System.Drawing.Point(384, 90)
        Me.txtOffSet2.Name = "txtOffSet2"
        Me.txtOffSet2.ReadOnly = True
        Me.txtOffSet2.Size = New System.Drawing.Size(192, 20)
        Me.txtOffSet2.TabIndex = 12
        Me.txtOffSet2.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(277, 70)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Beginning Offset:"
        '
        'txtSize
        '
        Me.txtSize.Location = New System.Drawing.Point(384, 114)
        Me.txtSize.Name = "txtSize"
        Me.txtSize.ReadOnly = True
        Me.txtSize.Size = New System.Drawing.Size(192, 20)
        Me.txtSize.TabIndex = 15
        Me.txtSize.Text = ""
        '
        'tt1
        '
        Me.tt1.AutomaticDelay = 100
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(307, 94)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "End Offset:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(288, 118)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Size (in Bytes):"
        '
        'btnFile
        '
        Me.btnFile.Location = New System.Drawing.Point(448, 37)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.TabIndex = 19
        Me.btnFile.Text = "Load OLK"
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(8, 37)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.ReadOnly = True
        Me.txtFile.Size = New System.Drawing.Size(424, 20)
        Me.txtFile.TabIndex = 18
        Me.txtFile.Text = ""
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(520, 360)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(48, 16)
        Me.btnHelp.TabIndex = 20
        Me.btnHelp.Text = "Help"
        '
        'btnAbout
        '
        Me.btnAbout.Location = New System.Drawing.Point(520, 344)
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.Size = New System.Drawing.Size(48, 16)
        Me.btnAbout.TabIndex = 21
        Me.btnAbout.Text = "About"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(584, 381)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnAbout, Me.btnHelp, Me.btnFile, Me.txtFile, Me.Label3, Me.Label2, Me.txtSize, Me.Label1, Me.txtOffSet2, Me.txtOffSet1, Me.XmlTreeView1, Me.pb1, Me.btnImport, Me.btnExport, Me.picPreview, Me.btnLoad, Me.txtXMLFile})
        Me.Name = "frmMain"
        Me.Text = "OLK Ninja"
        Me.ResumeLayout(False)

    End Sub

End Class
