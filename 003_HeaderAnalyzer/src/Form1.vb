Imports System.IO

Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Windows Forms dialogs such as OpenFileDialog need a single-threaded apartment.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub

    ''' <summary>
    ''' Overwrites the two alpha-mode bytes of one texture record in place. It returns True after
    ''' the write, or False after showing the exception. An alphaType other than 0, 1 or 2 writes
    ''' nothing and still returns True.
    ''' </summary>
    Private Function EditVXT(ByVal file As String, ByVal textureIndex As Integer, ByVal alphaType As Integer) As Boolean
        Dim fs As FileStream = Nothing
        Dim bw As BinaryWriter = Nothing

        Dim start As Integer = 20
        ' Records start after a 20-byte header. For textureIndex 2 the two mode bytes are at 20 +
        ' 72 + 4 = 96, which must match the layout read in ReloadView.
        start = start + (textureIndex * 36)         '36 bytes each textureIndex
        start = start + 4       '4 bytes from within textureIndex

        Try
            fs = New FileStream(file, FileMode.Open)
            bw = New BinaryWriter(fs)
            bw.Seek(start, SeekOrigin.Begin)

            Select Case (alphaType)
                Case (0)
                    bw.Write(CByte(&H1B)) 'specular
                    bw.Write(CByte(&H24))
                Case (1)
                    bw.Write(CByte(&H9)) 'transparent A
                    bw.Write(CByte(&H24))
                Case (2)
                    bw.Write(CByte(&H1B)) 'transparent B
                    bw.Write(CByte(&H25))
            End Select

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not (bw Is Nothing) Then bw.Close()
            If Not (fs Is Nothing) Then fs.Close()
        End Try

    End Function

    Private Sub lstTextures_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTextures.SelectedIndexChanged
        Dim x As Integer

        ' MultiSelect is False, so at most one row matches. The button for the row's current mode
        ' is disabled, and a row with an unknown mode leaves the buttons as they were. With no row
        ' selected there is no record to write, so all three are disabled.
        If lstTextures.SelectedItems.Count = 0 Then
            btnSpec.Enabled = False
            btnTransA.Enabled = False
            btnTransB.Enabled = False
        End If
        For x = 0 To lstTextures.Items.Count - 1
            If lstTextures.Items.Item(x).Selected Then
                grpBox.Text = lstTextures.Items.Item(x).Text

                If lstTextures.Items.Item(x).SubItems.Item(1).Text = "Specular" Then
                    btnSpec.Enabled = False
                    btnTransA.Enabled = True
                    btnTransB.Enabled = True
                ElseIf lstTextures.Items.Item(x).SubItems.Item(1).Text = "Transparent A" Then
                    btnSpec.Enabled = True
                    btnTransA.Enabled = False
                    btnTransB.Enabled = True
                ElseIf lstTextures.Items.Item(x).SubItems.Item(1).Text = "Transparent B" Then
                    btnSpec.Enabled = True
                    btnTransA.Enabled = True
                    btnTransB.Enabled = False
                End If
            End If
        Next
    End Sub

    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        Dim dlgOpen As New OpenFileDialog
        Dim res As DialogResult

        btnLoad.Enabled = False
        lstTextures.Items.Clear()

        btnSpec.Enabled = False
        btnTransA.Enabled = False
        btnTransB.Enabled = False
        grpBox.Text = ""

        'filter file selection
        dlgOpen.Title = "Open file"
        dlgOpen.Filter = "VXT File|*.vxt|All Files|*.*"
        res = dlgOpen.ShowDialog
        If res = DialogResult.OK Then txtFile.Text = dlgOpen.FileName Else btnLoad.Enabled = True : Exit Sub

        ReloadView()
        btnLoad.Enabled = True

        Return
    End Sub

    Private Sub btnSpec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSpec.Click
        Dim Success As Boolean

        ' SelectedItems.Item(0) needs a selected row. Only the selection handler enables these
        ' buttons, and ReloadView disables them again.
        Success = EditVXT(txtFile.Text, lstTextures.SelectedItems.Item(0).Index, 0)
        If Success = False Then
            MessageBox.Show("Error")
        Else
            MessageBox.Show("Success")
        End If

        ReloadView()
    End Sub

    Private Sub btnTransA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransA.Click
        Dim Success As Boolean

        Success = EditVXT(txtFile.Text, lstTextures.SelectedItems.Item(0).Index, 1)
        If Success = False Then
            MessageBox.Show("Error")
        Else
            MessageBox.Show("Success")
        End If

        ReloadView()
    End Sub

    Private Sub btnTransB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransB.Click
        Dim Success As Boolean

        Success = EditVXT(txtFile.Text, lstTextures.SelectedItems.Item(0).Index, 2)
        If Success = False Then
            MessageBox.Show("Error")
        Else
            MessageBox.Show("Success")
        End If

        ReloadView()
    End Sub

    ''' <summary>
    ''' Lists the texture records of the file in txtFile. Load calls it once the file is chosen,
    ''' and the mode buttons after a write, so that the list shows the bytes just written.
    ''' </summary>
    Private Sub ReloadView()
        Dim tMaps, textures, width, height, x, ddsType As Integer
        Dim bytes(35) As Byte
        Dim alphaCode, alphaName, ddsName, textureNo As String

        lstTextures.Items.Clear()

        btnSpec.Enabled = False
        btnTransA.Enabled = False
        btnTransB.Enabled = False
        grpBox.Text = ""

        Dim fs As FileStream = Nothing
        Dim br As BinaryReader = Nothing
        Try
            fs = New FileStream(txtFile.Text, FileMode.Open)
            br = New BinaryReader(fs)
            'get at texture info
            br.ReadBytes(8)
            ' Header byte 8 is the texture count, so at most 255 records are listed. Bytes 9 to 19 are
            ' skipped to reach the first record at offset 20.
            tMaps = br.ReadByte()

            br.ReadBytes(11)
            textures = tMaps

            For x = 0 To textures - 1
                ' If the file ends early, ReadBytes returns fewer than 36 bytes and the indexing below
                ' throws.
                bytes = br.ReadBytes(36)

                textureNo = "Tex" + x.ToString
                ' The four bytes are joined as decimal text, not added as a number. For Specular,
                ' EditVXT writes 0x1b (27) and 0x24 (36) at record bytes 4 and 5, so with bytes 6 and
                ' 7 zero this gives "0" + "0" + "36" + "27" = 3627. In the same way, 0x09, 0x24 gives
                ' 369 and 0x1b, 0x25 gives 3727.
                alphaCode = bytes(7).ToString + bytes(6).ToString + bytes(5).ToString + bytes(4).ToString
                ' This is joined the same way as alphaCode. A byte 20 of 12 with bytes 21 to 23 zero
                ' gives "00012", so ddsType is 12 and the label is DXT1.
                ddsType = CInt(bytes(23).ToString + bytes(22).ToString + bytes(21).ToString + bytes(20).ToString)
                ' Width and height are joined the same way. Byte 25 = 0 and byte 24 = 10 give "010",
                ' which is 10 and becomes 256 below.
                width = CInt(bytes(25).ToString + bytes(24).ToString)
                height = CInt(bytes(27).ToString + bytes(26).ToString)
                ' tMaps is reused here for the mipmap count. This does not change the loop, because
                ' textures holds the header count and For evaluates its bound once.
                tMaps = bytes(31).ToString + bytes(30).ToString + bytes(29).ToString + bytes(28).ToString

                Select Case ddsType
                    Case 11 'luminance
                        ddsName = "P256s"
                    Case 12
                        ddsName = "DXT1"
                    Case 14
                        ddsName = "DXT2"
                    Case 15
                        ddsName = "DXT5"
                    Case Else
                        ddsName = "xxxx"
                End Select

                Select Case CInt(alphaCode)
                    Case 3627 'no alpha -- non-transparent ("Specular")
                        alphaName = "Specular"
                    Case 369 ' no direct alpha -- transparent A
                        alphaName = "Transparent A"
                    Case 3727 ' luminance or direct alpha -- transparent B
                        alphaName = "Transparent B"
                    Case Else
                        alphaName = "xxxx"
                End Select

                ' Only the stored values 10 and 20 are mapped, to 256 and 512. Any other value is
                ' shown as read.
                If width = 10 Then
                    width = 256
                End If
                If width = 20 Then
                    width = 512
                End If
                If height = 10 Then
                    height = 256
                End If
                If height = 20 Then
                    height = 512
                End If

                ' Rows are inserted in file order, so a row's Index equals the record index that
                ' EditVXT uses.
                lstTextures.Items.Insert(x, Trim(textureNo))

                lstTextures.Items.Item(x).SubItems.Add(Trim(alphaName))
                lstTextures.Items.Item(x).SubItems.Add(Trim(ddsName))
                lstTextures.Items.Item(x).SubItems.Add(Trim(width.ToString))
                lstTextures.Items.Item(x).SubItems.Add(Trim(height.ToString))
                lstTextures.Items.Item(x).SubItems.Add(Trim(tMaps.ToString))
            Next
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If Not (br Is Nothing) Then br.Close()
            If Not (fs Is Nothing) Then fs.Close()
        End Try

        Me.lstTextures.Refresh()
    End Sub

End Class
