Imports System.IO
Imports HeaderAnalyzer
Imports Xunit

''' <summary>
''' Each test drives Form1 through its buttons, with Dialogs answering the file dialog and message
''' boxes, against a binary file that Archive writes.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly form As New Form1()
    ''' <summary>
    ''' A fresh GUID name per test instance keeps tests from reading each other's files; Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".vxt")

    Public Sub New()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        File.Delete(path)
    End Sub

    Private Function Find(Of T As Control)(ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Function List() As ListView
        Return Find(Of ListView)("lstTextures")
    End Function

    ''' <summary>
    ''' The texts come in column order: name, mode, type, width, height and mipmap count.
    ''' </summary>
    Private Function Row(ByVal index As Integer) As String()
        Return List().Items(index).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray()
    End Function

    Private Function Buttons() As Boolean()
        Return {Find(Of Button)("btnSpec").Enabled, Find(Of Button)("btnTransA").Enabled, Find(Of Button)("btnTransB").Enabled}
    End Function

    ''' <summary>
    ''' A 36-byte record: the two mode bytes, type, width and height as stored (low byte, high
    ''' byte) and the mipmap count.
    ''' </summary>
    Private Shared Function Record(ByVal mode4 As Byte, ByVal mode5 As Byte, ByVal type As Byte, ByVal width() As Byte, ByVal height() As Byte, ByVal maps As Byte) As Byte()
        ' Width {0, 1} reads back as 0 + 1 * 256 = 256, and height {0, 2} as 512.
        Dim bytes(35) As Byte
        bytes(4) = mode4
        bytes(5) = mode5
        bytes(20) = type
        width.CopyTo(bytes, 24)
        height.CopyTo(bytes, 26)
        bytes(28) = maps
        Return bytes
    End Function

    ''' <summary>Four records after the 20-byte header, whose byte 8 is the count.</summary>
    Private Function Archive() As Byte()
        ' The file is 20 + 4 * 36 = 164 bytes.
        Dim header(19) As Byte
        header(8) = 4
        Dim bytes As Byte() = header.Concat(Record(&H1B, &H24, &HC, {0, 1}, {0, 2}, 9)) _
            .Concat(Record(&H9, &H24, &HF, {128, 0}, {64, 0}, 1)) _
            .Concat(Record(&H1B, &H25, &HB, {16, 0}, {16, 0}, 1)) _
            .Concat(Record(&H1B, &H24, &HE, {8, 0}, {8, 0}, 4)).ToArray()
        ' The bytes are returned as well, so a test can patch its copy and compare it with the
        ' file after a write.
        File.WriteAllBytes(path, bytes)
        Return bytes
    End Function

    Private Sub Load()
        ' The path is the single answer, for the open dialog; any message boxes are dropped.
        Dialogs.Run(AddressOf Find(Of Button)("btnLoad").PerformClick, path)
    End Sub

    <Fact>
    Public Sub MainOpensTheWindowAndClosesCleanly()
        Assert.Equal("VXT TexEd", Dialogs.StartAndClose(GetType(Form1).Assembly))
    End Sub

    <Fact>
    Public Sub LoadListsEveryRecordAndACancelLeavesTheListEmpty()
        Archive()
        Load()
        ' Record 0's mode bytes 1B 24 show as Specular, type C as DXT1.
        Assert.Equal({"Tex0", "Specular", "DXT1", "256", "512", "9"}, Row(0))
        Assert.Equal({"Tex1", "Transparent A", "DXT5", "128", "64", "1"}, Row(1))
        Assert.Equal({"Tex2", "Transparent B", "P256s", "16", "16", "1"}, Row(2))
        Assert.Equal({"Tex3", "Specular", "DXT2", "8", "8", "4"}, Row(3))

        ' Nothing presses Cancel in the open dialog.
        Dialogs.Run(AddressOf Find(Of Button)("btnLoad").PerformClick, New String() {Nothing})
        Assert.Empty(List().Items)
        Assert.True(Find(Of Button)("btnLoad").Enabled)

        ' A file that ends inside its second record lists the first, says why and lets go of it.
        File.WriteAllBytes(path, Archive().Take(20 + 36 + 10).ToArray())
        Dim messages = Dialogs.Run(AddressOf Find(Of Button)("btnLoad").PerformClick, path)
        Assert.StartsWith(": System.IndexOutOfRangeException", messages.Single())
        Assert.Equal({"Tex0"}, List().Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        Assert.True(Find(Of Button)("btnLoad").Enabled)
        ' File.Open with only a mode shares nothing, so it throws if the form still holds the file
        ' open.
        File.Open(path, FileMode.Open).Close()
    End Sub

    <Fact>
    Public Sub SelectingARecordDisablesOnlyTheButtonOfItsMode()
        Archive()
        Load()
        ' Records 0 to 2 are Specular, Transparent A and Transparent B.
        Dim expected = {({False, True, True}), ({True, False, True}), ({True, True, False})}
        For index As Integer = 0 To 2
            List().Items(index).Selected = True
            Assert.Equal("Tex" & index, Find(Of GroupBox)("grpBox").Text)
            Assert.Equal(expected(index), Buttons())
        Next

        ' With the row deselected, no button is left to write to it.
        List().Items(2).Selected = False
        Assert.Equal({False, False, False}, Buttons())
    End Sub

    <Fact>
    Public Sub EachModeButtonWritesItsTwoBytesSaysSuccessAndReloads()
        Dim bytes As Byte() = Archive()
        Load()
        ' Record n's mode bytes are at 20 + 36 * n + 4 and 5.
        For Each change In {({"btnSpec", "1", "Specular", &H1B, &H24}), ({"btnTransA", "2", "Transparent A", &H9, &H24}), ({"btnTransB", "0", "Transparent B", &H1B, &H25})}
            Dim index As Integer = CInt(change(1))
            List().Items(index).Selected = True
            ' A Success box with an empty caption is the only message.
            Assert.Equal({": Success"}, Dialogs.Run(AddressOf Find(Of Button)(CStr(change(0))).PerformClick))
            bytes(24 + 36 * index) = CByte(change(3))
            bytes(25 + 36 * index) = CByte(change(4))
            ' Comparing the whole file shows that only those two bytes changed.
            Assert.Equal(bytes, File.ReadAllBytes(path))
            ' The row shows the new mode, so the list was read again from the file.
            Assert.Equal(change(2), Row(index)(1))
        Next

        ' A file gone since the load is reported, not written.
        List().Items(0).Selected = True
        ' The file goes after the row is selected, so the write is tried on a path that no longer
        ' exists.
        File.Delete(path)
        Dim messages = Dialogs.Run(AddressOf Find(Of Button)("btnTransA").PerformClick)
        ' The Error box is the second message; every other one starts with the exception text.
        Assert.Equal(": Error", messages(1))
        Assert.All(messages.Where(Function(m, i) i <> 1), Sub(m) Assert.StartsWith(": System.IO.FileNotFoundException", m))
    End Sub

End Class
