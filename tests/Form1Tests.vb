' Drives the real Form1 as a user does, against files in a temporary folder.
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly Temp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly LogFile As String = Path.Combine(Application.StartupPath, "VFS_log.txt")
    Private ReadOnly LogBefore As String = If(File.Exists(LogFile), File.ReadAllText(LogFile), Nothing)

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Temp, "FileEditor"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Temp, True)
        ' the program logs beside the test host: put that log back as it was
        If LogBefore Is Nothing Then File.Delete(LogFile) Else File.WriteAllText(LogFile, LogBefore)
    End Sub

    Private Shared Function Member(ByVal f As Form1, ByVal name As String) As Reflection.FieldInfo
        Return GetType(Form1).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    End Function

    ' A Form1 whose settings live in the temporary folder, shown as at start
    Private Function NewForm() As Form1
        Dim f As New Form1
        Member(f, "AppData").SetValue(f, Temp)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    <Fact>
    Public Sub StartRestoresAndClosingWritesTheLastFolder()
        Dim settings As String = Path.Combine(Temp, "FileEditor", "settings.dat")
        Dim f As Form1 = NewForm()
        Assert.Equal("C:\", Member(f, "ActivePath").GetValue(f))
        f.Close()

        File.WriteAllText(settings, Temp & vbCrLf)
        f = NewForm()
        Assert.Equal(Temp, Member(f, "ActivePath").GetValue(f))
        File.Delete(settings)
        f.Close()
        Assert.Equal(Temp, File.ReadAllLines(settings)(0))
    End Sub
End Class
