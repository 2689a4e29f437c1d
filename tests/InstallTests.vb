Imports System.Reflection
Imports Install
Imports Microsoft.Win32

''' <summary>
''' Drives Form1's installer helpers against a temporary folder and LocalMachine registry keys. Each
''' test gets a fresh instance, and Dispose removes what the test created.
''' </summary>
Public Class InstallTests
    Implements IDisposable

    Private ReadOnly form As New Form1
    ''' <summary>
    ''' The random Guid folder name keeps paths from separate instances from clashing.
    ''' </summary>
    Private ReadOnly work As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())

    Public Sub New()
        Directory.CreateDirectory(work)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The False argument lets cleanup pass quietly for editions the test never registered.
        For Each edition In {"ePap", "ePapCloud", "ePAPR"}
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\MelvoTo\" & edition, False)
        Next
        form.Dispose()
        Directory.Delete(work, True)
    End Sub

    ''' <summary>
    ''' Reflection reaches Form1's non-public instance methods, and their return value is passed
    ''' back as Object.
    ''' </summary>
    Private Function CallPrivate(ByVal name As String, ParamArray args As Object()) As Object
        Return GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Function

    ''' <summary>
    ''' エディションを登録し、toolsFolder があればツールフォルダを作る。position が Nothing なら値を置かない
    ''' </summary>
    Private Function Register(ByVal edition As String, ByVal position As String, ByVal toolsFolder As String) As String
        ' CreateSubKey opens the key if it already exists, so registering the same edition twice
        ' reuses it.
        Using key = Registry.LocalMachine.CreateSubKey("SOFTWARE\MelvoTo\" & edition & "\InstallInfo")
            If position IsNot Nothing Then key.SetValue("InstallPosition", position)
        End Using
        If toolsFolder Is Nothing Then Return Nothing
        Return Directory.CreateDirectory(IO.Path.Combine(position, toolsFolder)).FullName
    End Function

    <Fact>
    Public Sub FindsTheInstallPathsInEditionOrder()
        Dim ePAPR = Register("ePAPR", IO.Path.Combine(work, "r"), "Tools\ePapInputControl")
        Register("ePapCloud", IO.Path.Combine(work, "cloud"), Nothing)
        Dim ePap = Register("ePap", IO.Path.Combine(work, "p"), "ePap\Tools\ePapInputControl")
        ' The editions are registered in reverse order, yet ePap is expected before ePAPR.
        ' ePapCloud has a position but no tools folder and is left out.
        Assert.Equal({ePap, ePAPR}, CallPrivate("GetInstallPaths"))

        'キーの無いもの、値の無いものは数えない
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\MelvoTo\ePap")
        ' This leaves the key in place but with no InstallPosition value.
        Register("ePapCloud", Nothing, Nothing)
        Assert.Equal({ePAPR}, CallPrivate("GetInstallPaths"))
    End Sub

    <Fact>
    Public Sub CopiesTopLevelFilesOverReadOnlyOnes()
        Dim source = Directory.CreateDirectory(IO.Path.Combine(work, "source")).FullName
        Dim target = Directory.CreateDirectory(IO.Path.Combine(work, "target")).FullName
        File.WriteAllText(IO.Path.Combine(source, "ePapInputControl.exe"), "new")
        File.WriteAllText(IO.Path.Combine(target, "ePapInputControl.exe"), "old")
        ' The read-only old file checks that copying still replaces it.
        File.SetAttributes(IO.Path.Combine(target, "ePapInputControl.exe"), FileAttributes.ReadOnly)
        Directory.CreateDirectory(IO.Path.Combine(source, "sub"))

        CallPrivate("CopyFiles", source, target)

        Assert.Equal("new", File.ReadAllText(IO.Path.Combine(target, "ePapInputControl.exe")))
        Assert.False(New FileInfo(IO.Path.Combine(target, "ePapInputControl.exe")).IsReadOnly)
        ' Only top-level files are copied; the empty sub folder must not appear in the target.
        Assert.False(Directory.Exists(IO.Path.Combine(target, "sub")))
    End Sub

    <Fact>
    Public Sub KillProcessEndsTheNamedProcess()
        'このテストが自分で起動した、自分だけの名前のプロセスだけを止める
        Dim name = "kt" & New Random().Next(100000, 999999)
        Dim exe = IO.Path.Combine(work, name)
        ' Running a renamed copy of sleep gives a process whose name is unique to this test.
        File.Copy("/bin/sleep", exe)
        Using p = Process.Start(exe, "20")
            ' The padding and upper case check that matching trims the name and ignores case
            ' against the "name.exe" description.
            form.KillProcess(" " & name.ToUpper() & ".EXE ")
            Assert.True(p.WaitForExit(5000))
            ' A nonzero exit well inside 5 seconds shows the process was killed, not left to
            ' finish its 20-second sleep.
            Assert.NotEqual(0, p.ExitCode)
        End Using
    End Sub
End Class
