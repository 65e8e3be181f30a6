' Drives the real Form1 as a user does, against an index and .vfs files written in a temporary folder.
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly Temp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Game As String = Path.Combine(Temp, "game")
    Private ReadOnly Out As String = Path.Combine(Temp, "out")
    Private ReadOnly Settings As String = Path.Combine(Temp, "FileEditor", "settings.dat")
    Private ReadOnly LogFile As String = Path.Combine(Application.StartupPath, "VFS_log.txt")
    Private ReadOnly LogBefore As String = If(File.Exists(LogFile), File.ReadAllText(LogFile), Nothing)

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Temp, "FileEditor"))
        Directory.CreateDirectory(Out)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Temp, True)
        ' the program logs beside the test host: put that log back as it was
        If LogBefore Is Nothing Then File.Delete(LogFile) Else File.WriteAllText(LogFile, LogBefore)
    End Sub

    ''' <summary>
    ''' Form1 keeps AppData and ActivePath in non-public instance fields, so the tests reach them by
    ''' reflection; an unknown name makes GetField return Nothing, and the following GetValue or
    ''' SetValue then throws NullReferenceException.
    ''' </summary>
    Private Shared Function Member(ByVal name As String) As Reflection.FieldInfo
        Return GetType(Form1).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    End Function

    ' A Form1 whose settings live in the temporary folder, shown as at start
    Private Function NewForm() As Form1
        ' AppData is redirected after construction but before Show, so the settings read while the
        ' form is shown come from the temporary folder.
        Dim f As New Form1
        Member("AppData").SetValue(f, Temp)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' Runs a user's action and answers each dialog it opens in turn: a non-empty answer is typed into
    ' "File name" before the dialog is accepted. Returns each dialog's message, or its title.
    Private Shared Function Answering(ByVal action As Action, ParamArray answers() As String) As List(Of String)
        ' The timer ticks on the UI thread, and a modal dialog opened by the action keeps pumping
        ' messages, so ticks still fire while it waits for input; a tick with no dialog open does
        ' nothing.
        Dim seen As New List(Of String)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ' LastOrDefault takes the most recently opened visible form with an accept
                    ' button, leaving out Form1 itself.
                    Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(
                        Function(d) d.Visible AndAlso d.AcceptButton IsNot Nothing AndAlso Not TypeOf d Is Form1)
                    If dialog Is Nothing Then Return
                    ' Dialogs with a private msgbox_text field report that text and all others
                    ' report their title, so the list mixes messages such as "map.vfs not found"
                    ' with titles such as "Save as..".
                    Dim message = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    seen.Add(If(message Is Nothing, dialog.Text, message.GetValue(dialog)))
                    Dim button As IButtonControl = dialog.AcceptButton
                    ' Dialogs beyond the given answers are cancelled when they have a cancel
                    ' button and otherwise accepted; with answers ("") a second dialog is
                    ' cancelled.
                    If seen.Count > answers.Length Then
                        If dialog.CancelButton IsNot Nothing Then button = dialog.CancelButton
                    ElseIf answers(seen.Count - 1) <> "" Then
                        dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = answers(seen.Count - 1)
                    End If
                    ' clicked after this tick, so that a dialog the click opens gets its own
                    dialog.BeginInvoke(New Action(AddressOf button.PerformClick))
                End Sub
            timer.Start()
            ' The action returns only once all of its dialogs have closed, and the Using block
            ' then disposes the timer.
            action()
        End Using
        Return seen
    End Function

    ''' <summary>
    ''' Each file's content is known and distinct; "MAP\d.dat" gives 18 bytes, 9 for the prefix plus
    ''' 9 for the name.
    ''' </summary>
    Private Shared Function Packed(ByVal name As String) As Byte()
        Return Text.Encoding.ASCII.GetBytes("bytes of " & name)
    End Function

    Private Shared Sub WriteName(ByVal w As BinaryWriter, ByVal name As String)
        ' The Int16 length counts the trailing NUL, so "map.vfs" is written as 8 followed by 8
        ' bytes.
        w.Write(CShort(name.Length + 1))
        w.Write(Text.Encoding.ASCII.GetBytes(name & vbNullChar))
    End Sub

    ' Writes data.idx into folder in the format of shared/JOBS.md, and beside it the .vfs files it lists.
    ' Each entry is "vfs|name", or "vfs|name|deleted"; a file's bytes are Packed(name).
    Private Shared Function WriteIndex(ByVal folder As String, ParamArray entries() As String) As String
        Directory.CreateDirectory(folder)
        ' Each entry splits into vfs and name, with a third part for deleted ones; Distinct keeps
        ' first-seen order, so tables follow the order of the entries.
        Dim files = entries.Select(Function(e) e.Split("|"c)).ToArray()
        Dim vfsNames = files.Select(Function(e) e(0)).Distinct().ToArray()
        Dim idx As New MemoryStream
        Dim w As New BinaryWriter(idx)
        ' Eight zero bytes and an Int32 count of .vfs files come first.
        w.Write(New Byte(7) {})
        w.Write(vfsNames.Length)
        Dim slots As New List(Of Long)
        For Each v In vfsNames
            WriteName(w, v)
            ' Each .vfs name is followed by a zero Int32 placeholder whose position is kept so its
            ' table offset can be filled in later.
            slots.Add(idx.Position)
            w.Write(0)
        Next
        For j = 0 To vfsNames.Length - 1
            Dim vfsName As String = vfsNames(j)
            Dim list = files.Where(Function(e) e(0) = vfsName).ToArray()
            ' The placeholder is back-patched in place, and writing resumes at the table. For the
            ' sample index the header is 12 bytes, "data.vfs" ends its slot at 27 and "map.vfs" at
            ' 41, so the first table starts at 41.
            Dim offset As Long = idx.Position
            idx.Position = slots(j)
            w.Write(CInt(offset))
            idx.Position = offset
            ' The table header is the entry count followed by two zero Int32s.
            w.Write(list.Length)
            w.Write(0)
            w.Write(0)
            Dim vfs As New MemoryStream
            vfs.Write(New Byte(3) {}, 0, 4) ' the packed files start past the .vfs's own header
            For Each e In list
                Dim data = Packed(e(1))
                WriteName(w, e(1))
                ' The offset is relative to the .vfs file, so the first packed file sits at 4,
                ' just past its header.
                w.Write(CInt(vfs.Position))
                w.Write(data.Length)
                w.Write(data.Length)
                ' The Int16 flag is 1 only for "deleted" entries.
                w.Write(CShort(If(e.Length > 2, 1, 0)))
                w.Write(CByte(0))
                w.Write(0)
                w.Write(0)
                vfs.Write(data, 0, data.Length)
            Next
            ' Each .vfs holds only the files listed in its own table.
            File.WriteAllBytes(Path.Combine(folder, vfsName), vfs.ToArray())
        Next
        File.WriteAllBytes(Path.Combine(folder, "data.idx"), idx.ToArray())
        Return Path.Combine(folder, "data.idx")
    End Function

    ' A shown Form1 with File > Load done on the sample index
    Private Function Loaded() As Form1
        ' Five entries across two .vfs files, one of them deleted: four used files under nine tree
        ' nodes.
        Dim index As String = WriteIndex(Game, "data.vfs|3DDATA\NPC\a.dat", "data.vfs|3DDATA\NPC2\b.dat",
                                         "data.vfs|3DDATA\old.dat|deleted", "map.vfs|MAP\c.dat", "map.vfs|MAP\d.dat")
        Dim f As Form1 = NewForm()
        Member("ActivePath").SetValue(f, Temp)
        Answering(AddressOf f.LoadFile.PerformClick, index)
        Return f
    End Function

    Private Shared Function Find(ByVal f As Form1, ByVal fullPath As String) As TreeNode
        ' Tree paths begin at the root "\" and use "\" as separator, hence the "\\" prefix; file
        ' leaves keep the NUL from the index name, so callers append vbNullChar for files but not
        ' for folders.
        Return f.TreeView1.Nodes.Find(fullPath.Split("\"c).Last(), True).First(Function(n) n.FullPath = "\\" & fullPath)
    End Function

    Private Sub Extracted(ByVal folder As String, ByVal name As String)
        ' The backslashes of an index name become the platform separator before the extracted
        ' bytes are compared.
        Assert.Equal(Packed(name), File.ReadAllBytes(Path.Combine(folder, name.Replace("\", Path.DirectorySeparatorChar))))
    End Sub

    <Fact>
    Public Sub StartRestoresAndClosingWritesTheLastFolder()
        Dim f As Form1 = NewForm()
        ' With no settings file the folder starts at "C:\".
        Assert.Equal("C:\", Member("ActivePath").GetValue(f))
        f.Close()

        ' The first line of the settings file is the folder restored on the next start.
        File.WriteAllText(Settings, Temp & vbCrLf)
        f = NewForm()
        Assert.Equal(Temp, Member("ActivePath").GetValue(f))
        ' Deleting the file first means that whatever is read after Close was written by closing.
        File.Delete(Settings)
        f.Close()
        Assert.Equal(Temp, File.ReadAllLines(Settings)(0))
    End Sub

    <Fact>
    Public Sub LoadListsTheUsedFilesOfEveryVfsOnce()
        Dim f As Form1 = Loaded()
        Assert.Equal("4 Files loaded.", f.lblProgress.Text)
        ' The index holds five entries, and the deleted one is left out of the used count and the
        ' tree.
        Assert.Contains("5 files" & vbCrLf, f.txtLog.Text)
        Assert.Contains(vbCrLf & "4 used files" & vbCrLf, f.txtLog.Text)
        Assert.Equal("\", f.TreeView1.Nodes.Cast(Of TreeNode)().Single().Text)
        Assert.Equal(9, f.TreeView1.GetNodeCount(True)) ' \, 3DDATA, NPC, a, NPC2, b, MAP, c, d

        ' a second load, while another program reads the index, shows only that index
        Using reader As New FileStream(Path.Combine(Game, "data.idx"), FileMode.Open, FileAccess.Read, FileShare.Read)
            Answering(AddressOf f.LoadFile.PerformClick, Path.Combine(Game, "data.idx"))
        End Using
        Assert.Equal("4 Files loaded.", f.lblProgress.Text)
        Assert.Equal(9, f.TreeView1.GetNodeCount(True))

        Dim damaged As String = Path.Combine(Temp, "damaged.idx")
        ' Forty bytes end one byte before the first table at offset 41, so loading hits the end of
        ' the stream, logs the exception and resets the label.
        File.WriteAllBytes(damaged, File.ReadAllBytes(Path.Combine(Game, "data.idx")).Take(40).ToArray())
        Answering(AddressOf f.LoadFile.PerformClick, damaged)
        Assert.Contains("EndOfStreamException", f.txtLog.Text)
        Assert.Equal("No index file selected.", f.lblProgress.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub PickOffersFileOrFolderExtract()
        Dim f As Form1 = Loaded()
        ' A file node offers only MenuItem1, and a folder node only MenuItem2.
        f.TreeView1.SelectedNode = Find(f, "3DDATA\NPC\a.dat" & vbNullChar)
        Assert.True(f.MenuItem1.Available)
        Assert.False(f.MenuItem2.Available)
        f.TreeView1.SelectedNode = Find(f, "3DDATA\NPC")
        Assert.False(f.MenuItem1.Available)
        Assert.True(f.MenuItem2.Available)
        f.Close()
    End Sub

    <Fact>
    Public Sub ExtractFileWritesItsBytesAndAsksForAMissingVfsOnce()
        Dim f As Form1 = Loaded()
        f.TreeView1.SelectedNode = Find(f, "3DDATA\NPC\a.dat" & vbNullChar)
        ' An empty answer accepts the save dialog as offered, and the file lands beside the index
        ' in Game.
        Assert.Equal({"Save as.."}, Answering(AddressOf f.MenuItem1.PerformClick, ""))
        Assert.Equal(Packed("3DDATA\NPC\a.dat"), File.ReadAllBytes(Path.Combine(Game, "a.dat")))
        Assert.Contains("- File extracted to " & Path.Combine(Game, "a.dat"), f.txtLog.Text)

        Directory.CreateDirectory(Path.Combine(Temp, "moved"))
        ' With map.vfs moved, the next extraction reports it missing and asks for it, and is
        ' answered with the new path; the extraction after that shows only the save dialog, so the
        ' new location is kept.
        File.Move(Path.Combine(Game, "map.vfs"), Path.Combine(Temp, "moved", "map.vfs"))
        f.TreeView1.SelectedNode = Find(f, "MAP\c.dat" & vbNullChar)
        Assert.Equal({"Save as..", "map.vfs not found", "Load VFS file."},
                     Answering(AddressOf f.MenuItem1.PerformClick, "", "", Path.Combine(Temp, "moved", "map.vfs")))
        f.TreeView1.SelectedNode = Find(f, "MAP\d.dat" & vbNullChar)
        Assert.Equal({"Save as.."}, Answering(AddressOf f.MenuItem1.PerformClick, Path.Combine(Out, "d.dat")))
        Assert.Equal(Packed("MAP\d.dat"), File.ReadAllBytes(Path.Combine(Out, "d.dat")))
        f.Close() ' the last folder saved to is remembered
        ' Closing stores the folder last saved to, with a trailing separator.
        Assert.Equal(Out & Path.DirectorySeparatorChar, File.ReadAllLines(Settings)(0))
    End Sub

    <Fact>
    Public Sub ExtractFolderWritesOnlyThatFolder()
        Dim f As Form1 = Loaded()
        ' With ActivePath set to Out, accepting the folder dialog unchanged extracts into Out.
        Member("ActivePath").SetValue(f, Out)
        f.TreeView1.SelectedNode = Find(f, "3DDATA\NPC")
        Answering(AddressOf f.MenuItem2.PerformClick, "")
        Extracted(Out, "3DDATA\NPC\a.dat")
        ' The sibling folder NPC2 is not written.
        Assert.False(Directory.Exists(Path.Combine(Out, "3DDATA", "NPC2")))
        Assert.Contains("- \\3DDATA\NPC has been extracted to " & Out, f.txtLog.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub ExtractAllWritesEveryUsedFileAndRefusesANameOutside()
        Dim f As Form1 = Loaded()
        Member("ActivePath").SetValue(f, Out)
        ' Selecting the root node extracts every used file.
        f.TreeView1.SelectedNode = f.TreeView1.Nodes(0)
        Answering(AddressOf f.MenuItem2.PerformClick, "")
        For Each name In {"3DDATA\NPC\a.dat", "3DDATA\NPC2\b.dat", "MAP\c.dat", "MAP\d.dat"}
            Extracted(Out, name)
        Next
        ' The deleted entry is skipped.
        Assert.False(File.Exists(Path.Combine(Out, "3DDATA", "old.dat")))
        Assert.Contains("- All files have been extracted to " & Out & "\" & vbNewLine, f.txtLog.Text)

        ' The name "..\escape.dat" would resolve outside Out, into Temp; it is logged as an error
        ' and nothing is written there.
        Answering(AddressOf f.LoadFile.PerformClick, WriteIndex(Path.Combine(Temp, "bad"), "data.vfs|..\escape.dat"))
        f.TreeView1.SelectedNode = f.TreeView1.Nodes(0)
        Answering(AddressOf f.MenuItem2.PerformClick, "")
        Assert.Contains("- Error at file """ & "..\escape.dat", f.txtLog.Text)
        Assert.False(File.Exists(Path.Combine(Temp, "escape.dat")))
        f.Close()
    End Sub

    <Fact>
    Public Sub SaveLogAppendsTheLog()
        Dim f As Form1 = Loaded()
        f.SaveLogToolStripMenuItem.PerformClick()
        ' Saving appends a CRLF and then the whole log text to the log file.
        Assert.EndsWith(vbCrLf & f.txtLog.Text, File.ReadAllText(LogFile))
        f.Close()
    End Sub

    <Fact>
    Public Sub ExitWritesTheLastFolderAndClosingAppendsTheLog()
        Dim f As Form1 = Loaded()
        Dim log As String = f.txtLog.Text
        f.ExitTool.PerformClick()
        ' Exit stores the folder of the loaded index, appends the log and disposes the form.
        Assert.Equal(Game & Path.DirectorySeparatorChar, File.ReadAllLines(Settings)(0))
        Assert.EndsWith(vbCrLf & log, File.ReadAllText(LogFile))
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub AboutShowsTheCopyright()
        Dim f As Form1 = NewForm()
        ' The single empty answer accepts the about box, and its message is the one compared.
        Assert.Equal({"© 2009 www.Welrivia.example"}, Answering(AddressOf f.HelpMenu.PerformClick, ""))
        f.Close()
    End Sub
End Class
