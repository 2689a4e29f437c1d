' Keeps a single copy of the program running by holding a named system-wide mutex from startup to
' shutdown, exiting at once with code 99 when another process already owns it, and offers two
' helpers that write information or error entries to the Windows event log under one fixed source
' name.
Imports System.Threading

Namespace My
    Partial Friend Class MyApplication
        Private sourceName As String = "ePapInputControl 調査用"
        '2重起動チェック用Mutex
        Private mx As Mutex
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            '2重起動防止の為
            mx = New Mutex(False, "Jalnorex.ePAPInputControl.{D10DF660-20E8-4F92-8BC5-A6AEA3D7FAF1}")

            ' WaitOne with a zero timeout does not block; it returns False immediately when
            ' another process already holds the named mutex.
            If mx.WaitOne(0, False) = False Then
                Environment.Exit(99)
                Exit Sub
            End If
        End Sub

        Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            e.BringToForeground = False '明示的に何もしない
        End Sub

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
            If mx IsNot Nothing Then
                ' ReleaseMutex must run on the thread that acquired the mutex at startup; closing
                ' the handle afterwards lets a later launch take the name.
                mx.ReleaseMutex()
                mx.Close()
            End If
        End Sub

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        End Sub

        Public Sub WriteInfoEvent(ByVal message As String)
            EventLog.WriteEntry(sourceName, message, EventLogEntryType.Information)
        End Sub

        Public Sub WriteErrorEvent(ByVal errorMessage As String)
            EventLog.WriteEntry(sourceName, errorMessage, EventLogEntryType.Error)
        End Sub

    End Class
End Namespace
