Partial Class Form1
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

    Friend WithEvents colItem As System.Windows.Forms.ColumnHeader
    Friend WithEvents lstTextures As System.Windows.Forms.ListView
    Friend WithEvents colAlpha As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDXT As System.Windows.Forms.ColumnHeader
    Friend WithEvents colWidth As System.Windows.Forms.ColumnHeader
    Friend WithEvents colHeight As System.Windows.Forms.ColumnHeader
    Friend WithEvents colMaps As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents btnSpec As System.Windows.Forms.Button
    Friend WithEvents grpBox As System.Windows.Forms.GroupBox
    Friend WithEvents btnTransB As System.Windows.Forms.Button
    Friend WithEvents btnTransA As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstTextures = New System.Windows.Forms.ListView
        Me.colItem = New System.Windows.Forms.ColumnHeader
        Me.colAlpha = New System.Windows.Forms.ColumnHeader
        Me.colDXT = New System.Windows.Forms.ColumnHeader
        Me.colWidth = New System.Windows.Forms.ColumnHeader
        Me.colHeight = New System.Windows.Forms.ColumnHeader
        Me.colMaps = New System.Windows.Forms.ColumnHeader
        Me.btnLoad = New System.Windows.Forms.Button
        Me.txtFile = New System.Windows.Forms.TextBox
        Me.grpBox = New System.Windows.Forms.GroupBox
        Me.btnTransB = New System.Windows.Forms.Button
        Me.btnTransA = New System.Windows.Forms.Button
        Me.btnSpec = New System.Windows.Forms.Button
        Me.grpBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstTextures
        '
        Me.lstTextures.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colItem, Me.colAlpha, Me.colDXT, Me.colWidth, Me.colHeight, Me.colMaps})
        Me.lstTextures.Location = New System.Drawing.Point(8, 40)
        Me.lstTextures.MultiSelect = False
        Me.lstTextures.Name = "lstTextures"
        Me.lstTextures.Size = New System.Drawing.Size(464, 184)
        Me.lstTextures.TabIndex = 3
        Me.lstTextures.View = System.Windows.Forms.View.Details
        '
        'colItem
        '
        Me.colItem.Text = "Name"
        '
        'colAlpha
        '
        Me.colAlpha.Text = "Alpha Type"
        Me.colAlpha.Width = 100
        '
        'colDXT
        '
        Me.colDXT.Text = "DDS Type"
        Me.colDXT.Width = 100
        '
        'colWidth
        '
        Me.colWidth.Text = "Width"
        '
        'colHeight
        '
        Me.colHeight.Text = "Height"
        '
        'colMaps
        '
        Me.colMaps.Text = "Mipmaps"
        '
        'btnLoad
        '
        Me.btnLoad.Location = New System.Drawing.Point(8, 8)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.TabIndex = 5
        Me.btnLoad.Text = "Load VXT"
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(88, 9)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(384, 20)
        Me.txtFile.TabIndex = 6
        Me.txtFile.Text = ""
        '
        'grpBox
        '
        Me.grpBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnTransB, Me.btnTransA, Me.btnSpec})
        Me.grpBox.Location = New System.Drawing.Point(8, 232)
        Me.grpBox.Name = "grpBox"
        Me.grpBox.Size = New System.Drawing.Size(192, 136)
        Me.grpBox.TabIndex = 7
        Me.grpBox.TabStop = False
        '
        'btnTransB
        '
        Me.btnTransB.Enabled = False
        Me.btnTransB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTransB.Location = New System.Drawing.Point(24, 89)
        Me.btnTransB.Name = "btnTransB"
        Me.btnTransB.Size = New System.Drawing.Size(144, 23)
        Me.btnTransB.TabIndex = 2
        Me.btnTransB.Text = "Transparency B"
        '
        'btnTransA
        '
        Me.btnTransA.Enabled = False
        Me.btnTransA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTransA.Location = New System.Drawing.Point(24, 57)
        Me.btnTransA.Name = "btnTransA"
        Me.btnTransA.Size = New System.Drawing.Size(144, 23)
        Me.btnTransA.TabIndex = 1
        Me.btnTransA.Text = "Transparency A"
        '
        'btnSpec
        '
        Me.btnSpec.Enabled = False
        Me.btnSpec.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSpec.Location = New System.Drawing.Point(24, 25)
        Me.btnSpec.Name = "btnSpec"
        Me.btnSpec.Size = New System.Drawing.Size(144, 23)
        Me.btnSpec.TabIndex = 0
        Me.btnSpec.Text = "Non-transparent"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(480, 373)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grpBox, Me.txtFile, Me.btnLoad, Me.lstTextures})
        Me.Name = "Form1"
        Me.Text = "VXT TexEd"
        Me.grpBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
