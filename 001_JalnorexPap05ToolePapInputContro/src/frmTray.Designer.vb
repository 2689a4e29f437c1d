<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTray
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.nicTray = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.tmrNumLock = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'nicTray
        '
        Me.nicTray.Icon = System.Drawing.SystemIcons.Application
        Me.nicTray.Text = "e-PAP入力支援ツール"
        Me.nicTray.Visible = True
        '
        'tmrNumLock
        '
        Me.tmrNumLock.Enabled = True
        Me.tmrNumLock.Interval = 200
        '
        'frmTray
        '
        Me.ClientSize = New System.Drawing.Size(120, 40)
        Me.Name = "frmTray"
        Me.ShowInTaskbar = False
        Me.Text = "e-PAP入力支援ツール"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents nicTray As NotifyIcon
    Friend WithEvents tmrNumLock As Timer
End Class
