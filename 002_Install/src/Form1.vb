' Copies a folder of files shipped beside this executable into each install location found in the
' registry, then starts the copied executable. The button handler gets its targets from
' GetInstallPaths, which joins the value read by ReadInstallPosition with each InstallInfo
' subfolder. It stops running instances through KillProcess, copies into every target with
' CopyFiles, and launches from the first target. Errors in these steps are shown in a message box,
' but a failed launch is ignored.
Imports System.IO
Imports Microsoft.Win32

Public Class Form1



    Private Sub btnInstall_Click(sender As Object, e As EventArgs) Handles btnInstall.Click
        Try

            ' With no target the handler stops before killing or copying anything, so running
            ' processes are left alone when there is nowhere to install.
            Dim targets = GetInstallPaths()
            If targets.Count = 0 Then
                MessageBox.Show("e-Papがインストールされていません。終了します。")
                Me.Close()
                Return
            End If

            Dim sourceDir = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ePapInputControl")
            If Not Directory.Exists(sourceDir) Then
                MessageBox.Show("コピー元フォルダがありません。終了します。")
                Me.Close()
                Return
            End If
            ' Running instances are stopped first, since an open executable would make the delete
            ' and overwrite in CopyFiles fail.
            KillProcess("ePapInputControl.exe")

            For Each targetDir In targets
                CopyFiles(sourceDir, targetDir)
            Next

            'ePapInputControlを動かすか確認しないで起動
            Try
                Dim psi As ProcessStartInfo = New ProcessStartInfo()

                ' Only the first target is launched, and its order follows the list in
                ' GetInstallPaths.
                Dim targetDir As String = targets.Item(0)

                psi.FileName = System.IO.Path.Combine(targetDir, "ePapInputControl.exe")
                psi.WorkingDirectory = targetDir
                If File.Exists(psi.FileName) Then
                    System.Diagnostics.Process.Start(psi)
                End If
            Catch ex As Exception
                ' Nothing
            End Try

            MessageBox.Show("インストールが完了しました。")
            Me.Close()

        Catch ex As Exception
            ' The form stays open after an error, unlike the success path and the early exits.
            MessageBox.Show("インストール時にエラーが発生しました。" & System.Environment.NewLine & ex.ToString)
        End Try
    End Sub

    Public Sub KillProcess(ByVal ArgPrcName As String)
        Dim _Process As Process
        Dim _SearchProcess = New System.Management.ManagementObjectSearcher
        Dim _SearchResult As System.Management.ManagementObjectCollection
        Dim _ObjectItem As System.Management.ManagementObject

        Dim _ProcessName As String


        Try
            _SearchProcess.Query.QueryString = "SELECT * FROM Win32_Process"
            _SearchResult = _SearchProcess.Get()

            For Each _ObjectItem In _SearchResult
                ' Matching uses the WMI Description column, upper-cased and trimmed on both sides,
                ' so the comparison ignores case and surrounding spaces.
                _ProcessName = UCase(_ObjectItem("Description").ToString).Trim

                If _ProcessName.Equals(UCase(Trim(ArgPrcName))) Then
                    _Process = Process.GetProcessById(_ObjectItem("ProcessId").ToString)

                    ' WaitForExit after Kill makes sure the process has released its files before
                    ' copying begins.
                    _Process.Kill()

                    '指定したプロセスが完全に停止するまで待機する
                    _Process.WaitForExit()
                End If
            Next

        Catch ex As Exception
            Throw ex
        Finally
            _Process = Nothing
            _SearchProcess = Nothing
            _SearchResult = Nothing
            _ObjectItem = Nothing
        End Try
    End Sub


    Private Function GetInstallPaths() As List(Of String)
        Dim ret As New List(Of String)
        Dim list As New List(Of InstallInfo)
        ' Each entry pairs an HKLM subkey with a folder relative to its InstallPosition value; for
        ' example, position C:\X plus "Tools\ePapInputControl" gives C:\X\Tools\ePapInputControl.
        list.Add(New InstallInfo("SOFTWARE\MelvoTo\ePap\InstallInfo", "ePap\Tools\ePapInputControl"))
        list.Add(New InstallInfo("SOFTWARE\MelvoTo\ePapCloud\InstallInfo", "ePapCloud\Tools\ePapInputControl"))
        list.Add(New InstallInfo("SOFTWARE\MelvoTo\ePAPR\InstallInfo", "Tools\ePapInputControl"))
        For Each reg In list
            Dim pos = ReadInstallPosition(reg.RegistryKey)
            If Not String.IsNullOrEmpty(pos) Then
                Dim path = System.IO.Path.Combine(pos, reg.SubPath)
                ' A registry entry is not enough on its own: the combined folder must already
                ' exist to count as a target.
                If Directory.Exists(path) Then
                    ret.Add(path)
                End If

            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Returns an empty string for a missing key, a missing value or a blank value, and Nothing if
    ''' reading throws; the caller's IsNullOrEmpty treats both the same.
    ''' </summary>
    Private Function ReadInstallPosition(ByVal subKeyPath As String) As String
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(subKeyPath, False)
                If key Is Nothing Then
                    Return String.Empty
                End If
                Dim ret = key.GetValue("InstallPosition")
                If ret Is Nothing Then
                    Return String.Empty
                End If
                Dim s = ret.ToString()
                If String.IsNullOrWhiteSpace(s) Then
                    Return String.Empty
                End If

                Return s
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only top-level files of the source are copied, not subfolders. A read-only attribute is
    ''' cleared before Delete, which would otherwise fail on such a file.
    ''' </summary>
    Private Sub CopyFiles(ByVal sourceDir As String, ByVal targetDir As String)
        For Each fileName As String In Directory.GetFiles(sourceDir)
            Dim fileNameOnly = System.IO.Path.GetFileName(fileName)

            Dim fi As System.IO.FileInfo = New System.IO.FileInfo(System.IO.Path.Combine(targetDir, fileNameOnly))
            If fi.Exists Then
                fi.IsReadOnly = False
                fi.Attributes = IO.FileAttributes.Normal
                fi.Delete()
            End If
            File.Copy(fileName, fi.FullName, True)
            ' Refresh is needed because the FileInfo still holds its state from before the delete
            ' and copy; setting Normal afterwards keeps a read-only attribute on the source from
            ' reaching the target.
            fi.Refresh()
            fi.Attributes = IO.FileAttributes.Normal

        Next


    End Sub
End Class

''' <summary>
''' A plain pair of a registry subkey path and a subfolder relative to the install position read
''' from that key.
''' </summary>
Public Class InstallInfo
    Public RegistryKey As String
    Public SubPath As String
    Public Sub New(regKey As String, subPath As String)
        Me.RegistryKey = regKey
        Me.SubPath = subPath
    End Sub

End Class
