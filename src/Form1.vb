Imports System.IO

''' <summary>
''' Form1 reads an archive index file, shows its entries as a folder tree and copies entry bytes out
''' of the archive files onto disk. Positions in VFSFileData are shared with the tree: each file
''' node's Tag holds its entry's position in that list.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Settings are kept under this folder, in FileEditor\settings.dat.
    ''' </summary>
    Dim AppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    Dim WRITTENBYZenroDor As String = "WRITTEN BY ZenroDor"
    ''' <summary>
    ''' The last folder used in a dialog. When taken from a dialog it keeps its trailing separator.
    ''' LoadPath restores it, and closing or exiting saves it.
    ''' </summary>
    Dim ActivePath As String
    Dim subs As Integer
    ''' <summary>
    ''' Holds the 1-based position of the first backslash. AddNode and the extract loops share it to
    ''' split entry paths.
    ''' </summary>
    Dim sLen As Integer
    Dim TotalTSI As Integer
    Dim sIndex As String
    Dim type As String
    ''' <summary>
    ''' Names in the index are decoded as UTF-7.
    ''' </summary>
    Dim UTF As Text.Decoder = System.Text.Encoding.UTF7.GetDecoder()
    Dim Ascii As Text.Decoder = System.Text.Encoding.ASCII.GetDecoder()
    ''' <summary>
    ''' The VFSFileData position of the last selected file node. MenuFile_Click extracts this entry.
    ''' </summary>
    Dim SelectedNode As Integer
    ''' <summary>
    ''' Holds one File structure for each entry whose deleted field is zero, in index order. Tree
    ''' node Tags point into this list.
    ''' </summary>
    Dim VFSFileData As New ArrayList
    Dim dir As String
    ''' <summary>
    ''' A cursor that AddNode walks down from the root node.
    ''' </summary>
    Dim node As TreeNode
    ''' <summary>
    ''' ReadStr resizes this buffer on every call.
    ''' </summary>
    Dim chars(1) As Char
    ''' <summary>
    ''' The full path of the archive that Extract is reading from.
    ''' </summary>
    Dim VFSFile As String
    Dim ProductCount As Integer
    Dim retVal As DialogResult
    ''' <summary>
    ''' The folder where Extract looks for archive files. It starts as the index's folder and moves
    ''' to wherever Extract last found an archive.
    ''' </summary>
    Dim VFSPath As String
    Dim FullStr As String
    Dim TSIdata(1, 1) As String
    Dim FontTest As Integer
    Dim FileName2 As String
    Dim filename3 As String

    ' Structures = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =

    Structure File
        ''' <summary>
        ''' The full internal path, using backslashes. The extract routines drop its last character
        ''' before building a disk path.
        ''' </summary>
        Public Name As String
        ''' <summary>
        ''' The absolute byte position of the entry's data inside its archive.
        ''' </summary>
        Public Offset As Integer
        ''' <summary>
        ''' The archive name copied from the owning VFSDat entry. VFSPath is prefixed to it when
        ''' opening.
        ''' </summary>
        Public VFS As String
        ''' <summary>
        ''' ReadVFS keeps only entries where this is zero.
        ''' </summary>
        Public deleted As Integer
        Public Check As Integer
        ''' <summary>
        ''' The number of bytes Extract copies.
        ''' </summary>
        Public Size As Integer
        Public Size2 As Integer
        Public unk3 As Byte
        Public version As Integer
    End Structure

    ''' <summary>
    ''' One archive listed in the index: its name, where its file directory starts in the index, and
    ''' how many entries it holds.
    ''' </summary>
    Structure VFSDat
        Public Name As String
        Public Offset As Integer
        Public Files As Integer
    End Structure

    ' General procedures = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
    ' Form resize
    Private Sub Form1_Resize() Handles Me.SizeChanged
        ' The tree and the log follow the form height, leaving 140 pixels for the controls around
        ' them.
        TreeView1.Height = Me.Height - 140
        txtLog.Height = Me.Height - 140
    End Sub

    ' Form opening
    Private Sub Form1_Load() Handles MyBase.Load
        ' This runs before any dialog opens, so ActivePath is already set for the first Open.
        LoadPath()
        TreeView1.Location = New Point(12, 70)
        TreeView1.Visible = True
        ' Sizes the tree for the starting form height, because SizeChanged has not fired yet.
        Form1_Resize()
    End Sub

    ' General - Load last used file path
    Private Sub LoadPath()

        ' A missing folder, a missing file or an empty file all fall through to the C:\ default.
        If Directory.Exists(AppData & "\FileEditor") = True Then  ' does config directory exist?

        Else
            GoTo no_setting
        End If

        If IO.File.Exists(AppData & "\FileEditor\settings.dat") = True Then  ' does settings file exist?
        Else
            GoTo no_setting
        End If


        Dim fs As New FileStream(AppData & "\FileEditor\settings.dat", FileMode.Open)
        Dim sr As New StreamReader(fs)

        If sr.EndOfStream Then
        Else
            ActivePath = sr.ReadLine
            ' A stored path is kept only if that folder still exists. Otherwise the code continues
            ' on to the default.
            If Directory.Exists(ActivePath) Then
                sr.Close()
                fs.Close()
                Return
            End If
        End If

        sr.Close()
        fs.Close()

no_setting:
        ActivePath = "C:\"
    End Sub


    ' General - Form closes
    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Appends the log to VFS_log.txt beside the executable. The leading newline separates
        ' sessions.
        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\VFS_log.txt", vbCrLf & txtLog.Text, True)

        ' The files are deleted first because Directory.Delete without the recursive flag needs an
        ' empty folder.
        If Directory.Exists("C:\Temp_VFS") Then
            Kill("C:\Temp_VFS\*.*")
        End If

        If Directory.Exists("C:\Temp_VFS") Then
            Directory.Delete("C:\Temp_VFS\")
        End If

        ' The folder must exist before the FileStream below can create the settings file.
        If Directory.Exists(AppData & "\FileEditor") = True Then  ' does config directory exist?
            GoTo yes_setting_dir
        Else
            Directory.CreateDirectory(AppData & "\FileEditor")
            GoTo yes_setting_dir
        End If

yes_setting_dir:
        If IO.File.Exists(AppData & "\FileEditor\settings.dat") = True Then  ' does settings file exist?
            ' The old file is removed because FileMode.CreateNew throws if the file already
            ' exists.
            Kill(AppData & "\FileEditor\settings.dat")
            GoTo overwrite_settings
        Else
            GoTo overwrite_settings
        End If

overwrite_settings:

        Dim fs As New FileStream(AppData & "\FileEditor\settings.dat", FileMode.CreateNew, FileAccess.Write)
        Dim sw As New StreamWriter(fs)

        ' A single line that LoadPath reads back on the next start.
        sw.WriteLine(ActivePath)

        sw.Close()
        fs.Close()
    End Sub

    ' Menus = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =

    ' Help>About
    Private Sub HelpMenu_Click() Handles HelpMenu.Click
        MsgBox("© 2009 www.Welrivia.example")
    End Sub


    ' File>Exit
    Private Sub ExitMenu() Handles ExitTool.Click
        ' This repeats the FormClosing work. Me.Close below raises FormClosing, so the cleanup and
        ' settings save run a second time and the log is appended there.
        If Directory.Exists("C:\Temp_VFS") Then
            Kill("C:\Temp_VFS\*.*")
        End If

        If Directory.Exists("C:\Temp_VFS") Then
            Directory.Delete("C:\Temp_VFS\")
        End If

        If Directory.Exists(AppData & "\FileEditor") = True Then  ' does config directory exist?
            GoTo yes_setting_dir
        Else
            Directory.CreateDirectory(AppData & "\FileEditor")
            GoTo yes_setting_dir
        End If

yes_setting_dir:
        If IO.File.Exists(AppData & "\FileEditor\settings.dat") = True Then  ' does settings file exist?
            Kill(AppData & "\FileEditor\settings.dat")
            GoTo overwrite_settings
        Else
            GoTo overwrite_settings
        End If

overwrite_settings:

        Dim fs As New FileStream(AppData & "\FileEditor\settings.dat", FileMode.CreateNew, FileAccess.Write)
        Dim sw As New StreamWriter(fs)

        sw.WriteLine(ActivePath)

        sw.Close()
        fs.Close()

        Me.Close()


    End Sub

    ' General procedures = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
    ' Loading file data
    Private Function ReadStr(ByVal Reader As BinaryReader, ByVal Length As Integer, ByVal Decode As Text.Decoder) As String
        ' Reads exactly Length bytes. The char buffer is sized to the byte count, and any slots
        ' the decoder leaves unfilled remain Chr(0) in the result. A length of 0 gives an empty
        ' array and returns "".
        Dim bytes As Byte() = Reader.ReadBytes(Length)
        ReDim chars(UBound(bytes))
        Decode.GetChars(bytes, 0, bytes.Length, chars, 0)
        Return New String(chars)
    End Function

    Private Function WriteStr(ByVal Writer As BinaryWriter, ByVal thestring As String) As String
        Dim i As Integer
        Dim Length As Integer
        Length = Len(thestring)

        ' Writes a one-byte length prefix followed by one byte per character. CByte throws
        ' OverflowException on a length or character code above 255. The returned String is always
        ' "1".
        Writer.BaseStream.WriteByte(CByte(Length))
        For i = 0 To Length - 1

            Writer.BaseStream.WriteByte(CByte(Asc(thestring.Chars(i))))

        Next i
        Writer.Flush()

        Return 1
    End Function

    Private Sub WriteRaw(ByVal Writer As BinaryWriter, ByVal thestring As String)
        Dim i As Integer
        Dim Length As Integer
        Length = Len(thestring)


        ' The same byte-per-character output as WriteStr, but with no length prefix.
        For i = 0 To Length - 1

            Writer.BaseStream.WriteByte(CByte(Asc(thestring.Chars(i))))

        Next i
        Writer.Flush()

    End Sub

    ' File > Open
    Private Sub Load_File(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadFile.Click
        FileDialog.InitialDirectory = ActivePath
        FileDialog.Title = "Load File"
        FileDialog.Filter = "VFS Index (*.IDX)|*.IDX"
        FileDialog.FileName = ""
        retVal = FileDialog.ShowDialog()


        If retVal = DialogResult.OK Then ' user pressed OK
            sIndex = FileDialog.FileName
            ' Keeps everything up to and including the last separator, so "C:\Game\data.idx"
            ' becomes "C:\Game\".
            ActivePath = Mid(sIndex, 1, InStrRev(sIndex, Path.DirectorySeparatorChar))
            Dim ext As String = Path.GetExtension(sIndex)
            If String.Compare(ext.ToUpper, ".IDX") = 0 Then
                ReadVFS(sIndex)
                ' Set after ReadVFS returns, so Extract looks for archives beside the index.
                VFSPath = ActivePath
            End If

            lblFile.Text = sIndex
        End If
    End Sub

    ' Open VFS index, and display in file tree
    Private Sub ReadVFS(ByVal FileName As String)
        Me.Show()
        ProgressBar1.Minimum = 0
        ' A large maximum lets integer per-file steps approximate small fractions of the bar.
        ProgressBar1.Maximum = 1000000
        ProgressBar1.Value = 0
        Dim prog As Double
        TreeView1.Nodes.Clear()
        VFSFileData.Clear()

        Dim VFSCount As Integer
        Dim ff As New FileStream(FileName, FileMode.Open, FileAccess.Read)
        Dim fsr As New BinaryReader(ff)


        Dim VFSDataArray(1) As VFSDat

        ' Skips an 8-byte header, then reads the archive count as an Int32.
        ff.Seek(8, SeekOrigin.Current)
        VFSCount = fsr.ReadInt32

        ' Holds VFSCount+1 slots; only 0 to VFSCount-1 are filled.
        ReDim VFSDataArray(VFSCount)

        ' READ vfs size and location
        Dim j As Integer
        Dim f As Integer
        Dim NameLength As Integer
        Dim prog2 As Integer
        Dim TotalSize As Long
        Dim TotalFiles As Long
        Dim TotalUsedSize As Long

        Try
            For j = 0 To VFSCount - 1 ' for every vfs file
                ' Each archive record is an Int16 name length, the name bytes and an Int32
                ' directory offset.
                NameLength = fsr.ReadInt16
                VFSDataArray(j).Name = ReadStr(fsr, NameLength, UTF)
                ' The decoded name loses its last character, which also counts in NameLength.
                VFSDataArray(j).Name = Mid(VFSDataArray(j).Name, 1, Len(VFSDataArray(j).Name) - 1)
                VFSDataArray(j).Offset = fsr.ReadInt32 ' offset of directory
            Next j

            ' Each archive gets an equal share of the bar. A count of 0 makes this integer
            ' division throw, and the generic Catch logs the failure.
            prog2 = ProgressBar1.Maximum \ VFSCount
            lblProgress.Text = "Loading files."
            ' READ list of files, from each VFS
            For j = 0 To VFSCount - 1 ' for every vfs file
                ' Seeks to an absolute position in the index, so the archive records above may be
                ' stored in any order.
                ff.Seek(VFSDataArray(j).Offset, SeekOrigin.Begin) ' go to the files directory
                VFSDataArray(j).Files = fsr.ReadInt32
                TotalFiles = TotalFiles + VFSDataArray(j).Files 'read the # of files in this file
                ' Example: 4 archives give a share of 250,000 each, so an archive with 1,000
                ' entries steps 250 per entry. Int rounds down, which keeps the total at or below
                ' Maximum.
                prog = Int(prog2 / VFSDataArray(j).Files)
                ' The directory header is the entry count followed by two more Int32 values that
                ' are skipped.
                fsr.ReadInt32()
                fsr.ReadInt32() ' the total size of the files

                For f = 1 To VFSDataArray(j).Files ' for each file...
                    Dim File As New File

                    ' Each entry record is an Int16 name length, the name, then Int32 offset,
                    ' Int32 size, Int32 second size, Int16 deleted flag, one byte, Int32 version
                    ' and Int32 check.
                    NameLength = fsr.ReadInt16
                    File.Name = ReadStr(fsr, NameLength, UTF) ' read the filename and the offset
                    File.Offset = fsr.ReadInt32

                    File.Size = fsr.ReadInt32
                    TotalSize = TotalSize + File.Size
                    File.Size2 = fsr.ReadInt32

                    File.deleted = fsr.ReadInt16
                    File.unk3 = fsr.ReadByte
                    File.version = fsr.ReadInt32

                    File.Check = fsr.ReadInt32
                    File.VFS = VFSDataArray(j).Name

                    ' TotalSize counts every record, while TotalUsedSize and the list count only
                    ' those with a zero deleted flag.
                    If File.deleted = 0 Then
                        VFSFileData.Add(File) ' add the file data and offset to the list
                        TotalUsedSize = TotalUsedSize + File.Size
                    End If

                    ProgressBar1.Value += prog
                Next f
                ' Lets the UI repaint once per archive instead of once per entry.
                Application.DoEvents()
            Next j

            ProgressBar1.Value = 0

            ' The single root node. AddNode always starts from Nodes(0).
            node = TreeView1.Nodes.Add("\")

            lblProgress.Text = "Creating file tree."
            Application.DoEvents()

            prog = Int(ProgressBar1.Maximum / VFSFileData.Count)
            For j = 0 To VFSFileData.Count - 1 ' for every file in the list
                ' The list position j becomes the node Tag, which links the tree back to
                ' VFSFileData.
                AddNode(VFSFileData(j).Name, j) ' add to the file tree
                ProgressBar1.Value += prog
            Next j

            txtLog.Text = txtLog.Text & "" & Now() & vbCrLf & (TotalFiles).ToString("#,##0") & " files" & vbCrLf & _
            (TotalSize).ToString("#,##0") & " bytes" & vbCrLf & _
            (VFSFileData.Count).ToString("#,##0") & " used files" & vbCrLf & _
            (TotalUsedSize).ToString("#,##0") & " used bytes" & vbCrLf

            lblProgress.Text = VFSFileData.Count & " Files loaded."
            ' The context menu is attached only after a load succeeds.
            TreeView1.ContextMenuStrip = RightMenu
            fsr.Close()
            ff.Close()
            ProgressBar1.Value = 0
            TreeView1.Nodes.Item(0).Expand()
            ' Returning here skips the failure message below. Both paths close the streams.
            Return
        Catch exc As AccessViolationException
            txtLog.Text = txtLog.Text & "Could not load index file." & vbNewLine
            MsgBox(exc.ToString)
        Catch ex As Exception
            txtLog.Text = txtLog.Text & "Could not load index file." & vbNewLine
            txtLog.Text = txtLog.Text & ex.ToString & vbNewLine

        End Try

        ' Reached only after one of the Catch blocks has run.
        lblProgress.Text = "No index file selected."
        fsr.Close()
        ff.Close()
        ProgressBar1.Value = 0
    End Sub

    ' General procedure for creating a node on the file tree
    Private Sub AddNode(ByVal pat As String, ByVal id As Integer)
        node = TreeView1.Nodes.Item(0)

        ' Starts above zero so the loop body runs at least once.
        sLen = 2
        While sLen >= 1
            ' Example: "data\tex\a.dds" splits off "data", then "tex". The loop stops when no
            ' backslash is left, leaving "a.dds" as the leaf.
            sLen = InStr(pat, "\")
            If sLen > 0 Then
                dir = Mid(pat, 1, sLen - 1)
                pat = Mid(pat, sLen + 1, Len(pat) - sLen + 1)

                ' Folder nodes use their text as key, so Find locates an existing folder among the
                ' direct children only. Its absence creates the folder node.
                Dim tmp As TreeNode() = node.Nodes.Find(dir, False)

                If UBound(tmp) < 0 Then
                    node = node.Nodes.Add(dir, dir)
                Else
                    node = tmp(0)
                End If
            End If
        End While
        ' Leaf nodes are always added, even when a sibling has the same name.
        node = node.Nodes.Add(pat, pat)
        node.Tag = id
    End Sub

    ' File tree, click a node
    Private Sub TreeClick() Handles TreeView1.AfterSelect
        ' Folder nodes have no Tag, which converts to 0, so Selected is then entry 0.
        Dim Id As Integer = TreeView1.SelectedNode.Tag
        Dim Selected As File = DirectCast(VFSFileData.Item(Id), Form1.File)

        ' With "\" as both the root text and the path separator, a file node's FullPath is "\\"
        ' plus its full name. Only file nodes match, so folders switch the menu to folder
        ' extraction.
        If "\\" & Selected.Name = TreeView1.SelectedNode.FullPath Then
            SelectedNode = Id
            With RightMenu
                .Items(0).Visible = True
                .Items(1).Visible = False ' Folder extract
            End With
        Else
            RightMenu.Items(0).Visible = False
            RightMenu.Items(1).Visible = True ' Folder extract
            RightMenu.Items(2).Visible = False
            RightMenu.Items(3).Visible = False
        End If
    End Sub

    ' File tree, Extract file
    Private Sub Extract_file(ByVal id As Integer)
        Dim lastslash As Integer = InStrRev(VFSFileData(id).Name, "\")
        ' Takes the text after the last backslash minus its final character. For "data\a.dds" plus
        ' one trailing character, lastslash is 5 and Mid returns "a.dds".
        SaveDialog.FileName = Mid(VFSFileData(id).Name, lastslash + 1, Len(VFSFileData(id).Name) - lastslash - 1)

        SaveDialog.InitialDirectory = ActivePath
        SaveDialog.Filter = "All files (*.*)|*.*"
        retVal = SaveDialog.ShowDialog()

        If retVal = DialogResult.OK Then
            ProgressBar1.Value = 0
            Dim NewFile As String = SaveDialog.FileName
            ActivePath = Mid(NewFile, 1, InStrRev(NewFile, Path.DirectorySeparatorChar))
            ProgressBar1.Maximum = VFSFileData(id).Size
            lblProgress.Text = "Extracting file."
            ' False means the archive could not be located or the target file could not be
            ' created.
            If Extract(NewFile, id) = True Then
                txtLog.Text = txtLog.Text & "- File extracted to " & NewFile & vbNewLine
            Else
                txtLog.Text = txtLog.Text & "- Error at file " & Chr(34) & VFSFileData(id).Name & Chr(34) & vbNewLine
            End If
        End If

    End Sub

    ' File tree, Extract All files
    Private Sub Extract_all()
        Dim j As Integer

        FolderBrowser.SelectedPath = ActivePath
        retVal = FolderBrowser.ShowDialog()
        If retVal = DialogResult.OK Then
            ProgressBar1.Value = 0
            ProgressBar1.Maximum = VFSFileData.Count
            Dim FileDir As String = FolderBrowser.SelectedPath & "\"
            lblProgress.Text = "Extracting files..."
            Dim NewFileDir As String
            Dim VFSname As String

            For j = 0 To VFSFileData.Count - 1
                VFSname = VFSFileData(j).Name
                NewFileDir = FileDir
                ' Drops the trailing character, as Extract_file does, before building the disk
                ' path.
                VFSname = Mid(VFSname, 1, Len(VFSname) - 1)
                Dim name2 As String = VFSname

                ' Rejects entries whose path, once resolved (for example through ".." segments),
                ' lands outside the chosen folder.
                If Not IsInsideFolder(FileDir, FileDir & name2) Then
                    GoTo FailOne
                End If

                ' Creates each intermediate folder in turn, checking each one against the chosen
                ' folder before creating it.
                sLen = 2
                While sLen >= 1
                    sLen = InStr(VFSname, "\")
                    If sLen > 0 Then
                        dir = Mid(VFSname, 1, sLen - 1)
                        VFSname = Mid(VFSname, sLen + 1, Len(VFSname) - sLen + 1)
                        NewFileDir = NewFileDir & dir & "\"
                        If Not IsInsideFolder(FileDir, NewFileDir) Then
                            GoTo FailOne
                        End If
                        If Directory.Exists(NewFileDir) = False Then
                            Directory.CreateDirectory(NewFileDir)
                        End If
                    End If
                End While
                Application.DoEvents()
                ' Extract overwrites existing files here. The first failure jumps to FailOne and
                ' stops the whole run, with j still pointing at the failing entry.
                If Extract(FileDir & name2, j) = True Then
                    ProgressBar1.Value += 1
                Else
                    GoTo FailOne
                End If
            Next
            ' Reached only when every entry was written.
            txtLog.Text = txtLog.Text & "- All files have been extracted to " & FileDir & vbNewLine
        End If

        Return

FailOne:
        txtLog.Text = txtLog.Text & "- Error at file " & Chr(34) & VFSFileData(j).Name & Chr(34) & vbNewLine
        Return

    End Sub

    ' File tree, Extract folder
    Private Sub Extract_folder()
        ' The root node means the whole index, so Extract_all is used instead.
        If TreeView1.SelectedNode.FullPath = "\" Then
            Extract_all()
            Return
        End If

        Dim FolderName As String = TreeView1.SelectedNode.FullPath
        ' "\\data\tex" becomes "data\tex\". Entries starting with this prefix match, including
        ' those nested deeper.
        FolderName = Mid(FolderName, 3, Len(FolderName) - 2) & "\"

        Dim i As Integer
        Dim LL As Integer = Len(FolderName)

        FolderBrowser.SelectedPath = ActivePath
        retVal = FolderBrowser.ShowDialog()

        ' The count includes subfolder nodes, but the value grows only per matching entry.
        ProgressBar1.Maximum = TreeView1.SelectedNode.GetNodeCount(True)
        ProgressBar1.Value = 0

        If retVal = DialogResult.OK Then
            Dim FileDir As String = FolderBrowser.SelectedPath & "\"
            lblProgress.Text = "Extracting files..."

            Application.DoEvents()
            Dim NewFileDir As String
            Dim VFSname As String
            Dim fname As String
            Dim name2 As String

            For i = 0 To VFSFileData.Count - 1
                VFSname = VFSFileData(i).Name
                fname = Mid(VFSname, 1, LL)
                If fname = FolderName Then
                    ' Files keep their full internal path under the chosen folder, including the
                    ' selected folder's parents.
                    NewFileDir = FileDir
                    VFSname = Mid(VFSname, 1, Len(VFSname) - 1)
                    name2 = VFSname

                    If Not IsInsideFolder(FileDir, FileDir & name2) Then
                        GoTo FailOne
                    End If

                    sLen = 2
                    While sLen >= 1
                        sLen = InStr(VFSname, "\")
                        If sLen > 0 Then
                            dir = Mid(VFSname, 1, sLen - 1)
                            VFSname = Mid(VFSname, sLen + 1, Len(VFSname) - sLen + 1)
                            NewFileDir = NewFileDir & dir & "\"
                            If Not IsInsideFolder(FileDir, NewFileDir) Then
                                GoTo FailOne
                            End If
                            If Directory.Exists(NewFileDir) = False Then
                                Directory.CreateDirectory(NewFileDir)
                            End If
                        End If
                    End While

                    ProgressBar1.Value += 1
                    Application.DoEvents()

                    ' Unlike Extract_all, files already on disk are left alone rather than
                    ' rewritten.
                    If IO.File.Exists(FileDir & name2) = False Then
                        If Extract(FileDir & name2, i) = True Then
                        Else
                            GoTo FailOne
                        End If

                    End If
                End If
            Next

            txtLog.Text = txtLog.Text & "- " & TreeView1.SelectedNode.FullPath & " has been extracted to " & FileDir & vbNewLine

        End If

        Return

FailOne:
        txtLog.Text = txtLog.Text & "- Error at file " & Chr(34) & VFSFileData(i).Name & Chr(34) & vbNewLine
        Return


    End Sub

    ' Checks that a target path resolves to a location inside the given folder
    Private Function IsInsideFolder(ByVal baseDir As String, ByVal target As String) As Boolean
        Try
            ' Adds a trailing separator so that "C:\out" does not match "C:\outside\x".
            Dim root As String = Path.GetFullPath(baseDir)
            If Not root.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                root = root & Path.DirectorySeparatorChar
            End If
            ' GetFullPath resolves relative segments before the case-insensitive prefix check.
            ' Paths it cannot parse throw and return False.
            Return Path.GetFullPath(target).StartsWith(root, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Extract procedure
    Private Function Extract(ByVal NewFile As String, ByVal id As Integer) As Boolean
        ' Looks for the archive beside VFSPath first. If it is not there, the user is asked to
        ' locate it, and cancelling returns False.
        If IO.File.Exists(VFSPath & VFSFileData(id).VFS) = True Then
            VFSFile = VFSPath & VFSFileData(id).VFS
        Else
            MsgBox(VFSFileData(id).VFS & " not found")

            FileDialog.InitialDirectory = VFSPath
            FileDialog.Title = "Load VFS file."
            FileDialog.Filter = "VFS files (" & VFSFileData(id).VFS & ")|" & VFSFileData(id).VFS
            FileDialog.FileName = VFSFileData(id).VFS
            retVal = FileDialog.ShowDialog()
            If retVal = DialogResult.OK Then
                VFSFile = FileDialog.FileName
            Else
                Return False
            End If
        End If

        ' Later extractions look in the folder where this archive was found.
        VFSPath = Mid(VFSFile, 1, InStrRev(VFSFile, Path.DirectorySeparatorChar))

        If IO.File.Exists(NewFile) = True Then
            ' The target is deleted first because CreateNew below fails if the file exists.
            Kill(NewFile)
        End If

        Dim ff, nff As FileStream

        ff = New FileStream(VFSFile, FileMode.Open, IO.FileAccess.Read)

        Try
            nff = New FileStream(NewFile, FileMode.CreateNew)
        Catch ex As Exception
            ff.Close()
            Return False
        End Try

        Dim thesize As Integer = VFSFileData(id).Size
        Dim buff() As Byte
        ' Size+1 elements are allocated, and only the first Size bytes are written. The whole
        ' entry is held in memory.
        ReDim buff(thesize)

        ff.Seek(VFSFileData(id).Offset, SeekOrigin.Begin)

        ff.Read(buff, 0, thesize)

        ff.Flush()
        ff.Close()

        nff.Write(buff, 0, thesize)

        nff.Flush()
        nff.Close()

        Return True

    End Function

    ' File log, Save log
    Private Sub SaveLogToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveLogToolStripMenuItem.Click
        ' Appends the same text as on close, with a newline before it.
        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\VFS_log.txt", vbCrLf & txtLog.Text, True)
    End Sub

    Private Sub MenuFile_Click() Handles MenuItem1.Click
        ' SelectedNode is set only when a file node is clicked.
        Extract_file(SelectedNode)
    End Sub

    Private Sub MenuFolder_Click() Handles MenuItem2.Click
        Extract_folder()
    End Sub

End Class
