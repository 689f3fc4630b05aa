<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PluginForm))
        Me.tcPorts = New System.Windows.Forms.TabControl
        Me.tpIOFn = New System.Windows.Forms.TabPage
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnConnector = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnResetFnM = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.lInfo = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.btnReload = New System.Windows.Forms.Button
        Me.btnForeign = New System.Windows.Forms.Button
        Me.ofdForeignProfile = New System.Windows.Forms.OpenFileDialog
        Me.btnUCCNC = New System.Windows.Forms.Button
        Me.btnProblems = New System.Windows.Forms.Button
        Me.PictureBox5 = New System.Windows.Forms.PictureBox
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.btnSmallView = New System.Windows.Forms.Button
        Me.tcPorts.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcPorts
        '
        Me.tcPorts.Controls.Add(Me.tpIOFn)
        Me.tcPorts.Location = New System.Drawing.Point(12, 12)
        Me.tcPorts.Multiline = True
        Me.tcPorts.Name = "tcPorts"
        Me.tcPorts.SelectedIndex = 0
        Me.tcPorts.Size = New System.Drawing.Size(464, 476)
        Me.tcPorts.TabIndex = 0
        '
        'tpIOFn
        '
        Me.tpIOFn.BackColor = System.Drawing.SystemColors.Control
        Me.tpIOFn.Location = New System.Drawing.Point(4, 22)
        Me.tpIOFn.Name = "tpIOFn"
        Me.tpIOFn.Size = New System.Drawing.Size(456, 450)
        Me.tpIOFn.TabIndex = 0
        Me.tpIOFn.Text = "Function monitor"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(482, 34)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(110, 23)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnConnector
        '
        Me.btnConnector.Location = New System.Drawing.Point(482, 63)
        Me.btnConnector.Name = "btnConnector"
        Me.btnConnector.Size = New System.Drawing.Size(110, 23)
        Me.btnConnector.TabIndex = 2
        Me.btnConnector.Text = "IDC26 < - > DB25"
        Me.btnConnector.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(500, 381)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Low level pin or flag"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(500, 403)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "High level input"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(500, 425)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "High level output"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(500, 469)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(95, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Power (GND, +5V)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(479, 317)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(108, 26)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "ITn_fn: input trigger n" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "   function fn"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(479, 347)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(126, 26)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "OTn_btn: output trigger n" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "   button btn"
        '
        'btnResetFnM
        '
        Me.btnResetFnM.Location = New System.Drawing.Point(482, 121)
        Me.btnResetFnM.Name = "btnResetFnM"
        Me.btnResetFnM.Size = New System.Drawing.Size(110, 23)
        Me.btnResetFnM.TabIndex = 4
        Me.btnResetFnM.Text = "Reset Fn monitor"
        Me.btnResetFnM.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(500, 447)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(74, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "High level flag"
        '
        'lInfo
        '
        Me.lInfo.AutoSize = True
        Me.lInfo.Location = New System.Drawing.Point(16, 491)
        Me.lInfo.Name = "lInfo"
        Me.lInfo.Size = New System.Drawing.Size(571, 26)
        Me.lInfo.TabIndex = 17
        Me.lInfo.Text = "This plugin uses the current profile as data source. If you have made any changes" & _
            " to the pin settings, then save settings" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " in UCCNC configur" & _
            "ation and press Reload settings."
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(479, 300)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(109, 13)
        Me.Label9.TabIndex = 9
        Me.Label9.Text = "/name: active low pin"
        '
        'btnReload
        '
        Me.btnReload.Location = New System.Drawing.Point(482, 92)
        Me.btnReload.Name = "btnReload"
        Me.btnReload.Size = New System.Drawing.Size(110, 23)
        Me.btnReload.TabIndex = 3
        Me.btnReload.Text = "Reload settings"
        Me.btnReload.UseVisualStyleBackColor = True
        '
        'btnForeign
        '
        Me.btnForeign.Location = New System.Drawing.Point(482, 150)
        Me.btnForeign.Name = "btnForeign"
        Me.btnForeign.Size = New System.Drawing.Size(110, 23)
        Me.btnForeign.TabIndex = 5
        Me.btnForeign.Text = "Load foreign profile"
        Me.btnForeign.UseVisualStyleBackColor = True
        '
        'ofdForeignProfile
        '
        Me.ofdForeignProfile.Filter = "Profiles|*.pro"
        '
        'btnUCCNC
        '
        Me.btnUCCNC.Location = New System.Drawing.Point(482, 179)
        Me.btnUCCNC.Name = "btnUCCNC"
        Me.btnUCCNC.Size = New System.Drawing.Size(110, 23)
        Me.btnUCCNC.TabIndex = 6
        Me.btnUCCNC.Text = "Load UCCNC profile"
        Me.btnUCCNC.UseVisualStyleBackColor = True
        '
        'btnProblems
        '
        Me.btnProblems.Image = My.Resources.Resources.warning_w
        Me.btnProblems.Location = New System.Drawing.Point(482, 208)
        Me.btnProblems.Name = "btnProblems"
        Me.btnProblems.Size = New System.Drawing.Size(110, 23)
        Me.btnProblems.TabIndex = 7
        Me.btnProblems.Text = "Problems"
        Me.btnProblems.UseVisualStyleBackColor = True
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = My.Resources.Resources.LEDOrange
        Me.PictureBox5.Location = New System.Drawing.Point(482, 446)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox5.TabIndex = 14
        Me.PictureBox5.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = My.Resources.Resources.LEDPower
        Me.PictureBox4.Location = New System.Drawing.Point(482, 468)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox4.TabIndex = 6
        Me.PictureBox4.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = My.Resources.Resources.LEDRed
        Me.PictureBox3.Location = New System.Drawing.Point(482, 424)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox3.TabIndex = 5
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.LEDGreen
        Me.PictureBox2.Location = New System.Drawing.Point(482, 402)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox2.TabIndex = 4
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.LEDOff
        Me.PictureBox1.Location = New System.Drawing.Point(482, 380)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'btnSmallView
        '
        Me.btnSmallView.Location = New System.Drawing.Point(482, 237)
        Me.btnSmallView.Name = "btnSmallView"
        Me.btnSmallView.Size = New System.Drawing.Size(110, 23)
        Me.btnSmallView.TabIndex = 8
        Me.btnSmallView.Text = "Small view"
        Me.btnSmallView.UseVisualStyleBackColor = True
        '
        'PluginForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(604, 521)
        Me.Controls.Add(Me.btnSmallView)
        Me.Controls.Add(Me.btnProblems)
        Me.Controls.Add(Me.btnUCCNC)
        Me.Controls.Add(Me.btnForeign)
        Me.Controls.Add(Me.btnReload)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.lInfo)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.PictureBox5)
        Me.Controls.Add(Me.btnResetFnM)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox4)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnConnector)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.tcPorts)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PluginForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pin mapping"
        Me.TopMost = True
        Me.tcPorts.ResumeLayout(False)
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tcPorts As System.Windows.Forms.TabControl
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnConnector As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tpIOFn As System.Windows.Forms.TabPage
    Friend WithEvents btnResetFnM As System.Windows.Forms.Button
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lInfo As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnReload As System.Windows.Forms.Button
    Friend WithEvents btnForeign As System.Windows.Forms.Button
    Friend WithEvents ofdForeignProfile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnUCCNC As System.Windows.Forms.Button
    Friend WithEvents btnProblems As System.Windows.Forms.Button
    Friend WithEvents btnSmallView As System.Windows.Forms.Button

End Class
