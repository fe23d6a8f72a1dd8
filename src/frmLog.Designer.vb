<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLog))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbHex = New System.Windows.Forms.ListBox()
        Me.lbPort = New System.Windows.Forms.ListBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblLogFile = New System.Windows.Forms.Label()
        Me.btnStartStop = New System.Windows.Forms.Button()
        Me.tbMessageType = New System.Windows.Forms.TextBox()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.chbMsgAlive = New System.Windows.Forms.CheckBox()
        Me.chbMsgVerbose = New System.Windows.Forms.CheckBox()
        Me.btnTestCmd = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(464, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 193)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Port List"
        '
        'lbHex
        '
        Me.lbHex.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbHex.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbHex.FormattingEnabled = True
        Me.lbHex.HorizontalScrollbar = True
        Me.lbHex.ItemHeight = 12
        Me.lbHex.Location = New System.Drawing.Point(12, 6)
        Me.lbHex.Name = "lbHex"
        Me.lbHex.ScrollAlwaysVisible = True
        Me.lbHex.Size = New System.Drawing.Size(446, 388)
        Me.lbHex.TabIndex = 7
        '
        'lbPort
        '
        Me.lbPort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbPort.Enabled = False
        Me.lbPort.FormattingEnabled = True
        Me.lbPort.Location = New System.Drawing.Point(464, 22)
        Me.lbPort.Name = "lbPort"
        Me.lbPort.Size = New System.Drawing.Size(74, 134)
        Me.lbPort.TabIndex = 16
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 410)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(202, 22)
        Me.StatusStrip1.TabIndex = 18
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblLogFile
        '
        Me.lblLogFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLogFile.AutoSize = True
        Me.lblLogFile.Location = New System.Drawing.Point(12, 396)
        Me.lblLogFile.Name = "lblLogFile"
        Me.lblLogFile.Size = New System.Drawing.Size(38, 13)
        Me.lblLogFile.TabIndex = 19
        Me.lblLogFile.Text = "Label2"
        '
        'btnStartStop
        '
        Me.btnStartStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStartStop.Location = New System.Drawing.Point(463, 338)
        Me.btnStartStop.Name = "btnStartStop"
        Me.btnStartStop.Size = New System.Drawing.Size(75, 26)
        Me.btnStartStop.TabIndex = 20
        Me.btnStartStop.Text = "Stop"
        Me.btnStartStop.UseVisualStyleBackColor = True
        '
        'tbMessageType
        '
        Me.tbMessageType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbMessageType.Enabled = False
        Me.tbMessageType.Location = New System.Drawing.Point(463, 162)
        Me.tbMessageType.Multiline = True
        Me.tbMessageType.Name = "tbMessageType"
        Me.tbMessageType.Size = New System.Drawing.Size(74, 92)
        Me.tbMessageType.TabIndex = 21
        Me.tbMessageType.Text = "tbMessageType"
        Me.tbMessageType.WordWrap = False
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Location = New System.Drawing.Point(464, 306)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(75, 26)
        Me.btnClear.TabIndex = 22
        Me.btnClear.Text = "Clear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'chbMsgAlive
        '
        Me.chbMsgAlive.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chbMsgAlive.AutoSize = True
        Me.chbMsgAlive.Location = New System.Drawing.Point(464, 260)
        Me.chbMsgAlive.Name = "chbMsgAlive"
        Me.chbMsgAlive.Size = New System.Drawing.Size(71, 17)
        Me.chbMsgAlive.TabIndex = 23
        Me.chbMsgAlive.Text = "Msg Alive"
        Me.chbMsgAlive.UseVisualStyleBackColor = True
        '
        'chbMsgVerbose
        '
        Me.chbMsgVerbose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chbMsgVerbose.AutoSize = True
        Me.chbMsgVerbose.Location = New System.Drawing.Point(464, 283)
        Me.chbMsgVerbose.Name = "chbMsgVerbose"
        Me.chbMsgVerbose.Size = New System.Drawing.Size(65, 17)
        Me.chbMsgVerbose.TabIndex = 24
        Me.chbMsgVerbose.Text = "Verbose"
        Me.chbMsgVerbose.UseVisualStyleBackColor = True
        '
        'btnTestCmd
        '
        Me.btnTestCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnTestCmd.Location = New System.Drawing.Point(464, 370)
        Me.btnTestCmd.Name = "btnTestCmd"
        Me.btnTestCmd.Size = New System.Drawing.Size(75, 26)
        Me.btnTestCmd.TabIndex = 25
        Me.btnTestCmd.Text = "Test Cmd"
        Me.btnTestCmd.UseVisualStyleBackColor = True
        '
        'frmLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(549, 412)
        Me.Controls.Add(Me.btnTestCmd)
        Me.Controls.Add(Me.chbMsgVerbose)
        Me.Controls.Add(Me.chbMsgAlive)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.tbMessageType)
        Me.Controls.Add(Me.btnStartStop)
        Me.Controls.Add(Me.lblLogFile)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.lbPort)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lbHex)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmLog"
        Me.Text = "Debug Log"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbHex As System.Windows.Forms.ListBox
    Friend WithEvents lbPort As System.Windows.Forms.ListBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblLogFile As System.Windows.Forms.Label
    Private WithEvents btnStartStop As System.Windows.Forms.Button
    Friend WithEvents tbMessageType As System.Windows.Forms.TextBox
    Private WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents chbMsgAlive As System.Windows.Forms.CheckBox
    Friend WithEvents chbMsgVerbose As System.Windows.Forms.CheckBox
    Private WithEvents btnTestCmd As System.Windows.Forms.Button

End Class
