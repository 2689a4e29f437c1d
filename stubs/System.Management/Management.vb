' Stand-in for the Windows WMI service (System.Management), which Mono does not implement.
' It holds only what the installer's Form1.KillProcess calls, and answers the query
' "SELECT * FROM Win32_Process" from the machine's real process list.
Namespace System.Management

    Public Class ObjectQuery
        Public Property QueryString As String
    End Class

    Public Class ManagementObjectSearcher
        Public ReadOnly Property Query As New ObjectQuery

        Public Function [Get]() As ManagementObjectCollection
            If Not Query.QueryString.Trim().Equals("SELECT * FROM Win32_Process", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException(Query.QueryString)
            End If
            Dim result As New ManagementObjectCollection
            For Each p In Process.GetProcesses()
                Dim item As New ManagementObject
                item.Properties("ProcessId") = p.Id
                item.Properties("Description") = DescriptionOf(p)
                result.Add(item)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Windows names a process by its executable. A managed exe runs here as "mono X.exe",
        ''' whose ProcessName is the runtime's, so its name is taken from its command line.
        ''' </summary>
        Private Shared Function DescriptionOf(ByVal p As Process) As String
            Dim cmdline As String = "/proc/" & p.Id & "/cmdline"
            If p.ProcessName.StartsWith("mono") AndAlso IO.File.Exists(cmdline) Then
                For Each arg In IO.File.ReadAllText(cmdline).Split(ChrW(0)).Skip(1)
                    If arg.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
                        Return IO.Path.GetFileName(arg)
                    End If
                Next
            End If
            Return p.ProcessName & ".exe"
        End Function
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObject
        Friend ReadOnly Properties As New Dictionary(Of String, Object)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return Properties(propertyName)
            End Get
        End Property
    End Class

End Namespace
