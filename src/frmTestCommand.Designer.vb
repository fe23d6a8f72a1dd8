<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestCommand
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
        Me.cbCommand_1 = New System.Windows.Forms.ComboBox
        Me.cbCommand_2 = New System.Windows.Forms.ComboBox
        Me.btnCommand_1 = New System.Windows.Forms.Button
        Me.btnCommand_2 = New System.Windows.Forms.Button
        Me.tbTx_1 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnSend = New System.Windows.Forms.Button
        Me.lbRx = New System.Windows.Forms.ListBox
        Me.btnClearRx = New System.Windows.Forms.Button
        Me.lblStatus = New System.Windows.Forms.Label
        Me.btnConnect = New System.Windows.Forms.Button
        Me.lblPort = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cbCommand_1
        '
        Me.cbCommand_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbCommand_1.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbCommand_1.FormattingEnabled = True
        Me.cbCommand_1.Location = New System.Drawing.Point(12, 12)
        Me.cbCommand_1.Name = "cbCommand_1"
        Me.cbCommand_1.Size = New System.Drawing.Size(229, 20)
        Me.cbCommand_1.TabIndex = 0
        '
        'cbCommand_2
        '
        Me.cbCommand_2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbCommand_2.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbCommand_2.FormattingEnabled = True
        Me.cbCommand_2.Location = New System.Drawing.Point(12, 42)
        Me.cbCommand_2.Name = "cbCommand_2"
        Me.cbCommand_2.Size = New System.Drawing.Size(229, 20)
        Me.cbCommand_2.TabIndex = 1
        '
        'btnCommand_1
        '
        Me.btnCommand_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCommand_1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCommand_1.Location = New System.Drawing.Point(262, 13)
        Me.btnCommand_1.Name = "btnCommand_1"
        Me.btnCommand_1.Size = New System.Drawing.Size(40, 20)
        Me.btnCommand_1.TabIndex = 2
        Me.btnCommand_1.Text = "cmd"
        Me.btnCommand_1.UseVisualStyleBackColor = True
        '
        'btnCommand_2
        '
        Me.btnCommand_2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCommand_2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCommand_2.Location = New System.Drawing.Point(262, 43)
        Me.btnCommand_2.Name = "btnCommand_2"
        Me.btnCommand_2.Size = New System.Drawing.Size(40, 20)
        Me.btnCommand_2.TabIndex = 3
        Me.btnCommand_2.Text = "cmd"
        Me.btnCommand_2.UseVisualStyleBackColor = True
        '
        'tbTx_1
        '
        Me.tbTx_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tbTx_1.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbTx_1.Location = New System.Drawing.Point(12, 98)
        Me.tbTx_1.Name = "tbTx_1"
        Me.tbTx_1.Size = New System.Drawing.Size(229, 19)
        Me.tbTx_1.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 82)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(26, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "cmd"
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(57, 82)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "parameters"
        '
        'btnSend
        '
        Me.btnSend.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSend.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSend.Location = New System.Drawing.Point(262, 92)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(62, 30)
        Me.btnSend.TabIndex = 9
        Me.btnSend.Text = "Send"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'lbRx
        '
        Me.lbRx.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbRx.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbRx.FormattingEnabled = True
        Me.lbRx.HorizontalScrollbar = True
        Me.lbRx.ItemHeight = 12
        Me.lbRx.Location = New System.Drawing.Point(12, 132)
        Me.lbRx.Name = "lbRx"
        Me.lbRx.Size = New System.Drawing.Size(229, 88)
        Me.lbRx.TabIndex = 10
        '
        'btnClearRx
        '
        Me.btnClearRx.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearRx.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearRx.Location = New System.Drawing.Point(262, 203)
        Me.btnClearRx.Name = "btnClearRx"
        Me.btnClearRx.Size = New System.Drawing.Size(40, 20)
        Me.btnClearRx.TabIndex = 11
        Me.btnClearRx.Text = "Clear"
        Me.btnClearRx.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(87, 235)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(35, 13)
        Me.lblStatus.TabIndex = 12
        Me.lblStatus.Text = "status"
        '
        'btnConnect
        '
        Me.btnConnect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConnect.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConnect.Location = New System.Drawing.Point(262, 132)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(62, 30)
        Me.btnConnect.TabIndex = 13
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'lblPort
        '
        Me.lblPort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblPort.AutoSize = True
        Me.lblPort.Location = New System.Drawing.Point(12, 235)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(25, 13)
        Me.lblPort.TabIndex = 14
        Me.lblPort.Text = "port"
        '
        'frmTestCommand
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(339, 277)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnClearRx)
        Me.Controls.Add(Me.lbRx)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbTx_1)
        Me.Controls.Add(Me.btnCommand_2)
        Me.Controls.Add(Me.btnCommand_1)
        Me.Controls.Add(Me.cbCommand_2)
        Me.Controls.Add(Me.cbCommand_1)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(355, 600)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(355, 315)
        Me.Name = "frmTestCommand"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Test Command"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbCommand_1 As System.Windows.Forms.ComboBox
    Friend WithEvents cbCommand_2 As System.Windows.Forms.ComboBox
    Friend WithEvents btnCommand_1 As System.Windows.Forms.Button
    Friend WithEvents btnCommand_2 As System.Windows.Forms.Button
    Friend WithEvents tbTx_1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents lbRx As System.Windows.Forms.ListBox
    Friend WithEvents btnClearRx As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
