<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
		Me.tmrMain = New System.Windows.Forms.Timer(Me.components)
		Me.nicMain = New System.Windows.Forms.NotifyIcon(Me.components)
		Me.mnuMain = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.mnuAutoHide = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSepa2 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuHide = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuShow = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSepa1 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuEnd = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuMain.SuspendLayout()
		Me.SuspendLayout()
		'
		'nicMain
		'
		Me.nicMain.ContextMenuStrip = Me.mnuMain
		Me.nicMain.Text = "NotifyIcon1"
		Me.nicMain.Visible = True
		'
		'mnuMain
		'
		Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAutoHide, Me.mnuSepa2, Me.mnuHide, Me.mnuShow, Me.mnuSepa1, Me.mnuEnd})
		Me.mnuMain.Name = "ContextMenuStrip1"
		Me.mnuMain.Size = New System.Drawing.Size(122, 104)
		'
		'mnuAutoHide
		'
		Me.mnuAutoHide.Name = "mnuAutoHide"
		Me.mnuAutoHide.Size = New System.Drawing.Size(121, 22)
		Me.mnuAutoHide.Text = "Auto Hide"
		'
		'mnuSepa2
		'
		Me.mnuSepa2.Name = "mnuSepa2"
		Me.mnuSepa2.Size = New System.Drawing.Size(118, 6)
		'
		'mnuHide
		'
		Me.mnuHide.Name = "mnuHide"
		Me.mnuHide.Size = New System.Drawing.Size(121, 22)
		Me.mnuHide.Text = "Hide "
		'
		'mnuShow
		'
		Me.mnuShow.Name = "mnuShow"
		Me.mnuShow.Size = New System.Drawing.Size(121, 22)
		Me.mnuShow.Text = "Show"
		'
		'mnuSepa1
		'
		Me.mnuSepa1.Name = "mnuSepa1"
		Me.mnuSepa1.Size = New System.Drawing.Size(118, 6)
		'
		'mnuEnd
		'
		Me.mnuEnd.Name = "mnuEnd"
		Me.mnuEnd.Size = New System.Drawing.Size(121, 22)
		Me.mnuEnd.Text = "End"
		'
		'frmMain
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(121, 0)
		Me.ControlBox = False
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "frmMain"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "TaskTrayExec"
		Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
		Me.mnuMain.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents tmrMain As System.Windows.Forms.Timer
	Friend WithEvents nicMain As System.Windows.Forms.NotifyIcon
	Friend WithEvents mnuMain As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents mnuHide As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuShow As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSepa1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mnuEnd As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuAutoHide As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSepa2 As System.Windows.Forms.ToolStripSeparator

End Class
