<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DranoRiaForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DranoRiaForm))
        Me.CheckDoneTimer = New System.Windows.Forms.Timer(Me.components)
        Me.StartTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIconContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CancelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShutDownWindowsWhenCompleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.ContinueRadioButton = New System.Windows.Forms.RadioButton()
        Me.ContinueAndCloseWindowsRadioButton = New System.Windows.Forms.RadioButton()
        Me.StopRadioButton = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NotifyIconContextMenuStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CheckDoneTimer
        '
        Me.CheckDoneTimer.Interval = 1000
        '
        'StartTimer
        '
        Me.StartTimer.Enabled = True
        Me.StartTimer.Interval = 3000
        '
        'NotifyIconContextMenuStrip
        '
        Me.NotifyIconContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CancelToolStripMenuItem, Me.ShutDownWindowsWhenCompleteToolStripMenuItem})
        Me.NotifyIconContextMenuStrip.Name = "NotifyIconContextMenuStrip"
        Me.NotifyIconContextMenuStrip.Size = New System.Drawing.Size(252, 48)
        '
        'CancelToolStripMenuItem
        '
        Me.CancelToolStripMenuItem.Image = CType(resources.GetObject("CancelToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CancelToolStripMenuItem.Name = "CancelToolStripMenuItem"
        Me.CancelToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.CancelToolStripMenuItem.Text = "&Cancel Optimization"
        '
        'ShutDownWindowsWhenCompleteToolStripMenuItem
        '
        Me.ShutDownWindowsWhenCompleteToolStripMenuItem.CheckOnClick = True
        Me.ShutDownWindowsWhenCompleteToolStripMenuItem.Name = "ShutDownWindowsWhenCompleteToolStripMenuItem"
        Me.ShutDownWindowsWhenCompleteToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.ShutDownWindowsWhenCompleteToolStripMenuItem.Text = "&Shut Down Windows When Complete"
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.Color.Gainsboro
        Me.OkButton.Location = New System.Drawing.Point(275, 158)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(71, 25)
        Me.OkButton.TabIndex = 9
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'ContinueRadioButton
        '
        Me.ContinueRadioButton.AutoSize = True
        Me.ContinueRadioButton.Checked = True
        Me.ContinueRadioButton.Location = New System.Drawing.Point(21, 79)
        Me.ContinueRadioButton.Name = "ContinueRadioButton"
        Me.ContinueRadioButton.Size = New System.Drawing.Size(127, 17)
        Me.ContinueRadioButton.TabIndex = 10
        Me.ContinueRadioButton.TabStop = True
        Me.ContinueRadioButton.Text = "Continue Optimization"
        Me.ContinueRadioButton.UseVisualStyleBackColor = True
        '
        'ContinueAndCloseWindowsRadioButton
        '
        Me.ContinueAndCloseWindowsRadioButton.AutoSize = True
        Me.ContinueAndCloseWindowsRadioButton.Location = New System.Drawing.Point(21, 102)
        Me.ContinueAndCloseWindowsRadioButton.Name = "ContinueAndCloseWindowsRadioButton"
        Me.ContinueAndCloseWindowsRadioButton.Size = New System.Drawing.Size(325, 17)
        Me.ContinueAndCloseWindowsRadioButton.TabIndex = 11
        Me.ContinueAndCloseWindowsRadioButton.Text = "Continue Optimization and shut down Windows when complete."
        Me.ContinueAndCloseWindowsRadioButton.UseVisualStyleBackColor = True
        '
        'StopRadioButton
        '
        Me.StopRadioButton.AutoSize = True
        Me.StopRadioButton.Location = New System.Drawing.Point(21, 125)
        Me.StopRadioButton.Name = "StopRadioButton"
        Me.StopRadioButton.Size = New System.Drawing.Size(116, 17)
        Me.StopRadioButton.TabIndex = 12
        Me.StopRadioButton.Text = "Stop DranoRia"
        Me.StopRadioButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label3.Location = New System.Drawing.Point(18, 46)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(181, 18)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Optimization in progress..."
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(368, 31)
        Me.Panel1.TabIndex = 75
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(368, 31)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "DranoRia"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DranoRiaForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(368, 196)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.StopRadioButton)
        Me.Controls.Add(Me.ContinueAndCloseWindowsRadioButton)
        Me.Controls.Add(Me.ContinueRadioButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DranoRiaForm"
        Me.Opacity = 0R
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.NotifyIconContextMenuStrip.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckDoneTimer As System.Windows.Forms.Timer
    Friend WithEvents StartTimer As System.Windows.Forms.Timer
    Friend WithEvents NotifyIconContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CancelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShutDownWindowsWhenCompleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ContinueRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ContinueAndCloseWindowsRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents StopRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
