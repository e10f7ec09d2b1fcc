Namespace ASCOM.FensaNix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupDialogForm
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
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkTrace = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtLowerSecs = New System.Windows.Forms.TextBox()
        Me.txtRaiseSecs = New System.Windows.Forms.TextBox()
        Me.chkLower = New System.Windows.Forms.CheckBox()
        Me.chkRaise = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(338, 181)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox1.Image = My.Resources.Resources.ASCOM
        Me.PictureBox1.Location = New System.Drawing.Point(357, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 56)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'chkTrace
        '
        Me.chkTrace.AutoSize = True
        Me.chkTrace.Location = New System.Drawing.Point(12, 12)
        Me.chkTrace.Name = "chkTrace"
        Me.chkTrace.Size = New System.Drawing.Size(69, 17)
        Me.chkTrace.TabIndex = 8
        Me.chkTrace.Text = "Trace on"
        Me.chkTrace.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtLowerSecs)
        Me.GroupBox1.Controls.Add(Me.txtRaiseSecs)
        Me.GroupBox1.Controls.Add(Me.chkLower)
        Me.GroupBox1.Controls.Add(Me.chkRaise)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 47)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(228, 124)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "ValdaniaPier"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(157, 71)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Secs"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "On Open/Close"
        '
        'txtLowerSecs
        '
        Me.txtLowerSecs.Location = New System.Drawing.Point(95, 86)
        Me.txtLowerSecs.Name = "txtLowerSecs"
        Me.txtLowerSecs.Size = New System.Drawing.Size(42, 20)
        Me.txtLowerSecs.TabIndex = 3
        Me.txtLowerSecs.Text = "0"
        '
        'txtRaiseSecs
        '
        Me.txtRaiseSecs.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "raisesecs", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtRaiseSecs.Location = New System.Drawing.Point(95, 52)
        Me.txtRaiseSecs.Name = "txtRaiseSecs"
        Me.txtRaiseSecs.Size = New System.Drawing.Size(42, 20)
        Me.txtRaiseSecs.TabIndex = 2
        Me.txtRaiseSecs.Text = My.MySettings.Default.raisesecs
        '
        'chkLower
        '
        Me.chkLower.AutoSize = True
        Me.chkLower.Location = New System.Drawing.Point(5, 88)
        Me.chkLower.Name = "chkLower"
        Me.chkLower.Size = New System.Drawing.Size(76, 17)
        Me.chkLower.TabIndex = 1
        Me.chkLower.Text = "Lower Pier"
        Me.chkLower.UseVisualStyleBackColor = True
        '
        'chkRaise
        '
        Me.chkRaise.AutoSize = True
        Me.chkRaise.Location = New System.Drawing.Point(5, 53)
        Me.chkRaise.Name = "chkRaise"
        Me.chkRaise.Size = New System.Drawing.Size(74, 17)
        Me.chkRaise.TabIndex = 0
        Me.chkRaise.Text = "Raise Pier"
        Me.chkRaise.UseVisualStyleBackColor = True
        '
        'SetupDialogForm
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(418, 216)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.chkTrace)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SetupDialogForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FensaNix Setup v1.67"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents chkTrace As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtLowerSecs As System.Windows.Forms.TextBox
    Friend WithEvents txtRaiseSecs As System.Windows.Forms.TextBox
    Friend WithEvents chkLower As System.Windows.Forms.CheckBox
    Friend WithEvents chkRaise As System.Windows.Forms.CheckBox

End Class
End Namespace
