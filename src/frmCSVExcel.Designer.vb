<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCSVExcel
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCSVExcel))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.objProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.CmdStop = New System.Windows.Forms.Button()
        Me.ChkChar34 = New System.Windows.Forms.CheckBox()
        Me.objToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.CmbCharCode = New System.Windows.Forms.ComboBox()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.objProgressBar, Me.lblMessage})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 51)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(167, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'objProgressBar
        '
        Me.objProgressBar.Name = "objProgressBar"
        Me.objProgressBar.Size = New System.Drawing.Size(100, 16)
        '
        'lblMessage
        '
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(12, 17)
        Me.lblMessage.Text = "-"
        '
        'CmdStop
        '
        Me.CmdStop.BackColor = System.Drawing.Color.Red
        Me.CmdStop.ForeColor = System.Drawing.Color.White
        Me.CmdStop.Location = New System.Drawing.Point(46, 1)
        Me.CmdStop.Name = "CmdStop"
        Me.CmdStop.Size = New System.Drawing.Size(81, 25)
        Me.CmdStop.TabIndex = 1
        Me.CmdStop.Text = "処理中止"
        Me.CmdStop.UseVisualStyleBackColor = False
        '
        'ChkChar34
        '
        Me.ChkChar34.AutoSize = True
        Me.ChkChar34.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ChkChar34.Location = New System.Drawing.Point(69, 33)
        Me.ChkChar34.Name = "ChkChar34"
        Me.ChkChar34.Size = New System.Drawing.Size(94, 15)
        Me.ChkChar34.TabIndex = 2
        Me.ChkChar34.Text = "文字列は、""""で"
        Me.objToolTip.SetToolTip(Me.ChkChar34, """""で囲まれている")
        Me.ChkChar34.UseVisualStyleBackColor = True
        '
        'CmbCharCode
        '
        Me.CmbCharCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCharCode.FormattingEnabled = True
        Me.CmbCharCode.Location = New System.Drawing.Point(2, 28)
        Me.CmbCharCode.Name = "CmbCharCode"
        Me.CmbCharCode.Size = New System.Drawing.Size(61, 21)
        Me.CmbCharCode.TabIndex = 3
        '
        'frmCSVExcel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(167, 73)
        Me.Controls.Add(Me.CmbCharCode)
        Me.Controls.Add(Me.ChkChar34)
        Me.Controls.Add(Me.CmdStop)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCSVExcel"
        ' Set here, not in Load: changed after the window exists, Mono makes it anew and runs Load again.
        Me.ShowInTaskbar = False
        Me.Text = "CSV⇒Excel"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents objProgressBar As ToolStripProgressBar
    Friend WithEvents CmdStop As Button
    Friend WithEvents lblMessage As ToolStripStatusLabel
    Friend WithEvents ChkChar34 As System.Windows.Forms.CheckBox
    Friend WithEvents objToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents CmbCharCode As System.Windows.Forms.ComboBox
End Class
