<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NetworkToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AlarmsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DemoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LabelDevice = New System.Windows.Forms.Label
        Me.cbxDevice = New System.Windows.Forms.ComboBox
        Me.ButtonConnect = New System.Windows.Forms.Button
        Me.cbxMode = New System.Windows.Forms.ComboBox
        Me.ButtonStart = New System.Windows.Forms.Button
        Me.ButtonStop = New System.Windows.Forms.Button
        Me.plotArea = New System.Windows.Forms.PictureBox
        Me.MenuStrip1.SuspendLayout()
        CType(Me.plotArea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveToolStripMenuItem, Me.NetworkToolStripMenuItem, Me.AlarmsToolStripMenuItem, Me.DemoToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(640, 24)
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'NetworkToolStripMenuItem
        '
        Me.NetworkToolStripMenuItem.Name = "NetworkToolStripMenuItem"
        Me.NetworkToolStripMenuItem.Text = "Network"
        '
        'AlarmsToolStripMenuItem
        '
        Me.AlarmsToolStripMenuItem.Name = "AlarmsToolStripMenuItem"
        Me.AlarmsToolStripMenuItem.Text = "Alarms"
        '
        'DemoToolStripMenuItem
        '
        Me.DemoToolStripMenuItem.Name = "DemoToolStripMenuItem"
        Me.DemoToolStripMenuItem.Text = "Demo"
        '
        'LabelDevice
        '
        Me.LabelDevice.AutoSize = True
        Me.LabelDevice.Location = New System.Drawing.Point(12, 36)
        Me.LabelDevice.Name = "LabelDevice"
        Me.LabelDevice.Text = "Device"
        '
        'cbxDevice
        '
        Me.cbxDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxDevice.Location = New System.Drawing.Point(60, 33)
        Me.cbxDevice.Name = "cbxDevice"
        Me.cbxDevice.Size = New System.Drawing.Size(120, 21)
        Me.cbxDevice.TabIndex = 0
        '
        'ButtonConnect
        '
        Me.ButtonConnect.Location = New System.Drawing.Point(190, 32)
        Me.ButtonConnect.Name = "ButtonConnect"
        Me.ButtonConnect.Size = New System.Drawing.Size(75, 23)
        Me.ButtonConnect.TabIndex = 1
        Me.ButtonConnect.Text = "Connect"
        '
        'cbxMode
        '
        Me.cbxMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxMode.Location = New System.Drawing.Point(280, 33)
        Me.cbxMode.Name = "cbxMode"
        Me.cbxMode.Size = New System.Drawing.Size(150, 21)
        Me.cbxMode.TabIndex = 2
        Me.cbxMode.Visible = False
        '
        'ButtonStart
        '
        Me.ButtonStart.Location = New System.Drawing.Point(445, 32)
        Me.ButtonStart.Name = "ButtonStart"
        Me.ButtonStart.Size = New System.Drawing.Size(75, 23)
        Me.ButtonStart.TabIndex = 3
        Me.ButtonStart.Text = "Start"
        '
        'ButtonStop
        '
        Me.ButtonStop.Location = New System.Drawing.Point(530, 32)
        Me.ButtonStop.Name = "ButtonStop"
        Me.ButtonStop.Size = New System.Drawing.Size(75, 23)
        Me.ButtonStop.TabIndex = 4
        Me.ButtonStop.Text = "Stop"
        '
        'plotArea
        '
        Me.plotArea.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.plotArea.BackColor = System.Drawing.Color.White
        Me.plotArea.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.plotArea.Location = New System.Drawing.Point(12, 66)
        Me.plotArea.Name = "plotArea"
        Me.plotArea.Size = New System.Drawing.Size(616, 362)
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 440)
        Me.Controls.Add(Me.plotArea)
        Me.Controls.Add(Me.ButtonStop)
        Me.Controls.Add(Me.ButtonStart)
        Me.Controls.Add(Me.cbxMode)
        Me.Controls.Add(Me.ButtonConnect)
        Me.Controls.Add(Me.cbxDevice)
        Me.Controls.Add(Me.LabelDevice)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FormMain"
        Me.Text = "Vibration Evaluation"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.plotArea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NetworkToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlarmsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DemoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelDevice As System.Windows.Forms.Label
    Friend WithEvents cbxDevice As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonConnect As System.Windows.Forms.Button
    Friend WithEvents cbxMode As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonStart As System.Windows.Forms.Button
    Friend WithEvents ButtonStop As System.Windows.Forms.Button
    Friend WithEvents plotArea As System.Windows.Forms.PictureBox
End Class
