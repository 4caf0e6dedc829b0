<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPhoneAlert
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNoLogging = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileWatcher = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnChangeSMTPlogon = New System.Windows.Forms.Button()
        Me.AlertProgBar = New System.Windows.Forms.ProgressBar()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblStatusMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip2 = New System.Windows.Forms.StatusStrip()
        Me.tsslMostRecentAlert = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tmrFileCheck = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.StatusStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(484, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNoLogging, Me.mnuFileWatcher})
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(61, 20)
        Me.mnuOptions.Text = "&Options"
        '
        'mnuNoLogging
        '
        Me.mnuNoLogging.Name = "mnuNoLogging"
        Me.mnuNoLogging.Size = New System.Drawing.Size(180, 22)
        Me.mnuNoLogging.Text = "&NoLogging"
        '
        'mnuFileWatcher
        '
        Me.mnuFileWatcher.Checked = True
        Me.mnuFileWatcher.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuFileWatcher.Name = "mnuFileWatcher"
        Me.mnuFileWatcher.Size = New System.Drawing.Size(180, 22)
        Me.mnuFileWatcher.Text = "&FileSystemWatcher"
        '
        'btnChangeSMTPlogon
        '
        Me.btnChangeSMTPlogon.Location = New System.Drawing.Point(12, 36)
        Me.btnChangeSMTPlogon.Name = "btnChangeSMTPlogon"
        Me.btnChangeSMTPlogon.Size = New System.Drawing.Size(180, 28)
        Me.btnChangeSMTPlogon.TabIndex = 1
        Me.btnChangeSMTPlogon.Text = "Change SMTP Logon Info"
        Me.btnChangeSMTPlogon.UseVisualStyleBackColor = True
        '
        'AlertProgBar
        '
        Me.AlertProgBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AlertProgBar.Location = New System.Drawing.Point(12, 76)
        Me.AlertProgBar.Name = "AlertProgBar"
        Me.AlertProgBar.Size = New System.Drawing.Size(460, 20)
        Me.AlertProgBar.TabIndex = 2
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatusMsg})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 117)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(484, 22)
        Me.StatusStrip1.TabIndex = 3
        '
        'lblStatusMsg
        '
        Me.lblStatusMsg.Name = "lblStatusMsg"
        Me.lblStatusMsg.Size = New System.Drawing.Size(0, 17)
        '
        'StatusStrip2
        '
        Me.StatusStrip2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslMostRecentAlert})
        Me.StatusStrip2.Location = New System.Drawing.Point(0, 139)
        Me.StatusStrip2.Name = "StatusStrip2"
        Me.StatusStrip2.Size = New System.Drawing.Size(484, 22)
        Me.StatusStrip2.TabIndex = 4
        '
        'tsslMostRecentAlert
        '
        Me.tsslMostRecentAlert.Name = "tsslMostRecentAlert"
        Me.tsslMostRecentAlert.Size = New System.Drawing.Size(0, 17)
        '
        'tmrFileCheck
        '
        Me.tmrFileCheck.Interval = mconFileCheckTimerInterval
        '
        'frmPhoneAlert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 161)
        Me.Controls.Add(Me.AlertProgBar)
        Me.Controls.Add(Me.btnChangeSMTPlogon)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.StatusStrip2)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmPhoneAlert"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "PhoneAlert"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.StatusStrip2.ResumeLayout(False)
        Me.StatusStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNoLogging As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileWatcher As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnChangeSMTPlogon As System.Windows.Forms.Button
    Friend WithEvents AlertProgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblStatusMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip2 As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslMostRecentAlert As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tmrFileCheck As System.Windows.Forms.Timer
End Class
