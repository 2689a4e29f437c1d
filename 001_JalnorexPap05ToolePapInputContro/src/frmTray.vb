''' <summary>
''' Keeps the keyboard's NumLock state in line with the settings in EPapInputControlData while only
''' a tray icon is visible. Each tick of tmrNumLock runs two steps in order. First, if fixing is
''' allowed, it toggles NumLock to the configured always-on or always-off state. Then, if notices
''' are allowed, it shows a balloon tip when the state differs from the previous tick. m_lastNumLock
''' carries the state from one tick to the next.
''' </summary>
Public Class frmTray

    ''' <summary>
    ''' 前回のタイマー時点のNumLock状態
    ''' </summary>
    Private m_lastNumLock As Boolean = My.Computer.Keyboard.NumLock

    Private Sub frmTray_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        'ウィンドウは出さず、通知領域のアイコンだけにする
        Me.Hide()
    End Sub

    Private Sub tmrNumLock_Tick(sender As Object, e As EventArgs) Handles tmrNumLock.Tick
        Dim data As EPapInputControlData = EPapInputControlData.Instance
        Dim numLock As Boolean = My.Computer.Keyboard.NumLock

        'NumLock固定
        If data.CanNumLockFix() Then
            ' Example: with AlwaysOn configured and NumLock off, False <> True holds, so a NUMLOCK
            ' keypress is sent and the local value is flipped to True rather than read again, so
            ' the notice step sees the forced state.
            If numLock <> (data.NumLockFixType = EPapInputControlData.NumLockFixTypes.AlwaysOn) Then
                My.Computer.Keyboard.SendKeys("{NUMLOCK}")
                numLock = Not numLock
            End If
        End If

        'NumLock変更通知
        If data.CanUseNumLockNotice() AndAlso numLock <> m_lastNumLock Then
            Dim eventType = data.NumLockNoticeEventType
            ' Both reports either direction, while ChangedOn and ChangedOff report only when the
            ' new state matches their direction.
            If eventType = EPapInputControlData.NumLockNoticeEventTypes.Both _
                OrElse (numLock AndAlso eventType = EPapInputControlData.NumLockNoticeEventTypes.ChangedOn) _
                OrElse (Not numLock AndAlso eventType = EPapInputControlData.NumLockNoticeEventTypes.ChangedOff) Then
                nicTray.ShowBalloonTip(3000, "e-PAP入力支援ツール", If(numLock, "NumLockがONになりました。", "NumLockがOFFになりました。"), ToolTipIcon.Info)
            End If
        End If

        ' This is stored even when notices are off, so turning them on later does not report a
        ' change made earlier.
        m_lastNumLock = numLock
    End Sub
End Class
