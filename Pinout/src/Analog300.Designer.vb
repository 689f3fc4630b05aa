Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Analog300
    Inherits Pinout.AnalogPort

    'UserControl1 overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.tbAnIn1 = New System.Windows.Forms.TextBox
        Me.tbAnIn2 = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.tbAnOut1 = New System.Windows.Forms.TextBox
        Me.tbAnOut2 = New System.Windows.Forms.TextBox
        Me.tbAnIn1Var = New System.Windows.Forms.TextBox
        Me.tbAnIn2Var = New System.Windows.Forms.TextBox
        Me.tbAnOut1Var = New System.Windows.Forms.TextBox
        Me.tbAnOut2Var = New System.Windows.Forms.TextBox
        Me.l12V1 = New System.Windows.Forms.Label
        Me.lGND1 = New System.Windows.Forms.Label
        Me.lGND2 = New System.Windows.Forms.Label
        Me.l12V2 = New System.Windows.Forms.Label
        Me.tbAttachIn2 = New System.Windows.Forms.TextBox
        Me.tbAttachIn1 = New System.Windows.Forms.TextBox
        Me.picPort = New System.Windows.Forms.PictureBox
        Me.picArrowIn2 = New System.Windows.Forms.PictureBox
        Me.picArrowIn1 = New System.Windows.Forms.PictureBox
        Me.ttAna = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbWarning = New System.Windows.Forms.TextBox
        Me.pbAOut2 = New Pinout.ProgressBar
        Me.pbAOut1 = New Pinout.ProgressBar
        Me.pbAIn2 = New Pinout.ProgressBar
        Me.pbAIn1 = New Pinout.ProgressBar
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        CType(Me.picPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picArrowIn2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picArrowIn1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(92, 261)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Analog in 1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(92, 229)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Analog in 2"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(92, 165)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Analog out 1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(92, 133)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Analog out 2"
        '
        'tbAnIn1
        '
        Me.tbAnIn1.Location = New System.Drawing.Point(272, 258)
        Me.tbAnIn1.Name = "tbAnIn1"
        Me.tbAnIn1.ReadOnly = True
        Me.tbAnIn1.Size = New System.Drawing.Size(60, 20)
        Me.tbAnIn1.TabIndex = 13
        Me.tbAnIn1.TabStop = False
        Me.tbAnIn1.Text = "0"
        Me.tbAnIn1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbAnIn2
        '
        Me.tbAnIn2.Location = New System.Drawing.Point(272, 226)
        Me.tbAnIn2.Name = "tbAnIn2"
        Me.tbAnIn2.ReadOnly = True
        Me.tbAnIn2.Size = New System.Drawing.Size(60, 20)
        Me.tbAnIn2.TabIndex = 14
        Me.tbAnIn2.TabStop = False
        Me.tbAnIn2.Text = "0"
        Me.tbAnIn2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(335, 261)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(19, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "=>"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(335, 229)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(19, 13)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "=>"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(335, 165)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(19, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "=>"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(335, 133)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(19, 13)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "=>"
        '
        'tbAnOut1
        '
        Me.tbAnOut1.Location = New System.Drawing.Point(356, 162)
        Me.tbAnOut1.Name = "tbAnOut1"
        Me.tbAnOut1.ReadOnly = True
        Me.tbAnOut1.Size = New System.Drawing.Size(60, 20)
        Me.tbAnOut1.TabIndex = 19
        Me.tbAnOut1.TabStop = False
        Me.tbAnOut1.Text = "0"
        Me.tbAnOut1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbAnOut2
        '
        Me.tbAnOut2.Location = New System.Drawing.Point(356, 130)
        Me.tbAnOut2.Name = "tbAnOut2"
        Me.tbAnOut2.ReadOnly = True
        Me.tbAnOut2.Size = New System.Drawing.Size(60, 20)
        Me.tbAnOut2.TabIndex = 20
        Me.tbAnOut2.TabStop = False
        Me.tbAnOut2.Text = "0"
        Me.tbAnOut2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbAnIn1Var
        '
        Me.tbAnIn1Var.Location = New System.Drawing.Point(356, 258)
        Me.tbAnIn1Var.Name = "tbAnIn1Var"
        Me.tbAnIn1Var.ReadOnly = True
        Me.tbAnIn1Var.Size = New System.Drawing.Size(60, 20)
        Me.tbAnIn1Var.TabIndex = 21
        Me.tbAnIn1Var.TabStop = False
        Me.tbAnIn1Var.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbAnIn2Var
        '
        Me.tbAnIn2Var.Location = New System.Drawing.Point(356, 226)
        Me.tbAnIn2Var.Name = "tbAnIn2Var"
        Me.tbAnIn2Var.ReadOnly = True
        Me.tbAnIn2Var.Size = New System.Drawing.Size(60, 20)
        Me.tbAnIn2Var.TabIndex = 22
        Me.tbAnIn2Var.TabStop = False
        Me.tbAnIn2Var.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbAnOut1Var
        '
        Me.tbAnOut1Var.Location = New System.Drawing.Point(272, 162)
        Me.tbAnOut1Var.Name = "tbAnOut1Var"
        Me.tbAnOut1Var.ReadOnly = True
        Me.tbAnOut1Var.Size = New System.Drawing.Size(60, 20)
        Me.tbAnOut1Var.TabIndex = 23
        Me.tbAnOut1Var.TabStop = False
        Me.tbAnOut1Var.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbAnOut2Var
        '
        Me.tbAnOut2Var.Location = New System.Drawing.Point(272, 130)
        Me.tbAnOut2Var.Name = "tbAnOut2Var"
        Me.tbAnOut2Var.ReadOnly = True
        Me.tbAnOut2Var.Size = New System.Drawing.Size(60, 20)
        Me.tbAnOut2Var.TabIndex = 24
        Me.tbAnOut2Var.TabStop = False
        Me.tbAnOut2Var.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'l12V1
        '
        Me.l12V1.AutoSize = True
        Me.l12V1.Location = New System.Drawing.Point(92, 325)
        Me.l12V1.Name = "l12V1"
        Me.l12V1.Size = New System.Drawing.Size(32, 13)
        Me.l12V1.TabIndex = 25
        Me.l12V1.Text = "+12V"
        '
        'lGND1
        '
        Me.lGND1.AutoSize = True
        Me.lGND1.Location = New System.Drawing.Point(92, 293)
        Me.lGND1.Name = "lGND1"
        Me.lGND1.Size = New System.Drawing.Size(31, 13)
        Me.lGND1.TabIndex = 26
        Me.lGND1.Text = "GND"
        '
        'lGND2
        '
        Me.lGND2.AutoSize = True
        Me.lGND2.Location = New System.Drawing.Point(92, 197)
        Me.lGND2.Name = "lGND2"
        Me.lGND2.Size = New System.Drawing.Size(31, 13)
        Me.lGND2.TabIndex = 27
        Me.lGND2.Text = "GND"
        '
        'l12V2
        '
        Me.l12V2.AutoSize = True
        Me.l12V2.Location = New System.Drawing.Point(92, 101)
        Me.l12V2.Name = "l12V2"
        Me.l12V2.Size = New System.Drawing.Size(32, 13)
        Me.l12V2.TabIndex = 28
        Me.l12V2.Text = "+12V"
        '
        'tbAttachIn2
        '
        Me.tbAttachIn2.Location = New System.Drawing.Point(163, 195)
        Me.tbAttachIn2.Name = "tbAttachIn2"
        Me.tbAttachIn2.ReadOnly = True
        Me.tbAttachIn2.Size = New System.Drawing.Size(100, 20)
        Me.tbAttachIn2.TabIndex = 29
        Me.tbAttachIn2.TabStop = False
        Me.tbAttachIn2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.tbAttachIn2.Visible = False
        '
        'tbAttachIn1
        '
        Me.tbAttachIn1.Location = New System.Drawing.Point(163, 289)
        Me.tbAttachIn1.Name = "tbAttachIn1"
        Me.tbAttachIn1.ReadOnly = True
        Me.tbAttachIn1.Size = New System.Drawing.Size(100, 20)
        Me.tbAttachIn1.TabIndex = 30
        Me.tbAttachIn1.TabStop = False
        Me.tbAttachIn1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.tbAttachIn1.Visible = False
        '
        'picPort
        '
        Me.picPort.Image = My.Resources.Resources.Analog
        Me.picPort.Location = New System.Drawing.Point(14, 0)
        Me.picPort.Name = "picPort"
        Me.picPort.Size = New System.Drawing.Size(76, 436)
        Me.picPort.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picPort.TabIndex = 0
        Me.picPort.TabStop = False
        '
        'picArrowIn2
        '
        Me.picArrowIn2.Image = My.Resources.Resources.arrow_up
        Me.picArrowIn2.Location = New System.Drawing.Point(205, 213)
        Me.picArrowIn2.Name = "picArrowIn2"
        Me.picArrowIn2.Size = New System.Drawing.Size(16, 16)
        Me.picArrowIn2.TabIndex = 31
        Me.picArrowIn2.TabStop = False
        Me.picArrowIn2.Visible = False
        '
        'picArrowIn1
        '
        Me.picArrowIn1.Image = My.Resources.Resources.arrow_down
        Me.picArrowIn1.Location = New System.Drawing.Point(205, 275)
        Me.picArrowIn1.Name = "picArrowIn1"
        Me.picArrowIn1.Size = New System.Drawing.Size(16, 16)
        Me.picArrowIn1.TabIndex = 32
        Me.picArrowIn1.TabStop = False
        Me.picArrowIn1.Visible = False
        '
        'ttAna
        '
        Me.ttAna.AutoPopDelay = 30000
        Me.ttAna.InitialDelay = 1
        Me.ttAna.ReshowDelay = 100
        '
        'tbWarning
        '
        Me.tbWarning.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbWarning.Location = New System.Drawing.Point(163, 322)
        Me.tbWarning.Multiline = True
        Me.tbWarning.Name = "tbWarning"
        Me.tbWarning.ReadOnly = True
        Me.tbWarning.Size = New System.Drawing.Size(253, 80)
        Me.tbWarning.TabIndex = 33
        Me.tbWarning.TabStop = False
        Me.tbWarning.Visible = False
        '
        'pbAOut2
        '
        Me.pbAOut2.BackColor = System.Drawing.SystemColors.Window
        Me.pbAOut2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbAOut2.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.pbAOut2.Location = New System.Drawing.Point(163, 131)
        Me.pbAOut2.Maximum = 65520
        Me.pbAOut2.Name = "pbAOut2"
        Me.pbAOut2.ShowPercent = True
        Me.pbAOut2.Size = New System.Drawing.Size(100, 18)
        Me.pbAOut2.TabIndex = 9
        Me.pbAOut2.TabStop = False
        Me.pbAOut2.Value = 0.0R
        '
        'pbAOut1
        '
        Me.pbAOut1.BackColor = System.Drawing.SystemColors.Window
        Me.pbAOut1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbAOut1.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.pbAOut1.Location = New System.Drawing.Point(163, 163)
        Me.pbAOut1.Maximum = 65520
        Me.pbAOut1.Name = "pbAOut1"
        Me.pbAOut1.ShowPercent = True
        Me.pbAOut1.Size = New System.Drawing.Size(100, 18)
        Me.pbAOut1.TabIndex = 8
        Me.pbAOut1.TabStop = False
        Me.pbAOut1.Value = 0.0R
        '
        'pbAIn2
        '
        Me.pbAIn2.BackColor = System.Drawing.SystemColors.Window
        Me.pbAIn2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbAIn2.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.pbAIn2.Location = New System.Drawing.Point(163, 227)
        Me.pbAIn2.Maximum = 65535
        Me.pbAIn2.Name = "pbAIn2"
        Me.pbAIn2.ShowPercent = True
        Me.pbAIn2.Size = New System.Drawing.Size(100, 18)
        Me.pbAIn2.TabIndex = 7
        Me.pbAIn2.TabStop = False
        Me.pbAIn2.Value = 0.0R
        '
        'pbAIn1
        '
        Me.pbAIn1.BackColor = System.Drawing.SystemColors.Window
        Me.pbAIn1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbAIn1.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.pbAIn1.Location = New System.Drawing.Point(163, 259)
        Me.pbAIn1.Maximum = 65535
        Me.pbAIn1.Name = "pbAIn1"
        Me.pbAIn1.ShowPercent = True
        Me.pbAIn1.Size = New System.Drawing.Size(100, 18)
        Me.pbAIn1.TabIndex = 1
        Me.pbAIn1.TabStop = False
        Me.pbAIn1.Value = 0.0R
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(62, 357)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(13, 13)
        Me.Label9.TabIndex = 34
        Me.Label9.Text = "1"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(62, 66)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(13, 13)
        Me.Label10.TabIndex = 35
        Me.Label10.Text = "8"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(30, 357)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(13, 13)
        Me.Label11.TabIndex = 36
        Me.Label11.Text = "9"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(27, 66)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(19, 13)
        Me.Label12.TabIndex = 37
        Me.Label12.Text = "16"
        '
        'Analog300
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.tbWarning)
        Me.Controls.Add(Me.tbAttachIn1)
        Me.Controls.Add(Me.tbAttachIn2)
        Me.Controls.Add(Me.l12V2)
        Me.Controls.Add(Me.lGND2)
        Me.Controls.Add(Me.lGND1)
        Me.Controls.Add(Me.l12V1)
        Me.Controls.Add(Me.tbAnOut2Var)
        Me.Controls.Add(Me.tbAnOut1Var)
        Me.Controls.Add(Me.tbAnIn2Var)
        Me.Controls.Add(Me.tbAnIn1Var)
        Me.Controls.Add(Me.tbAnOut2)
        Me.Controls.Add(Me.tbAnOut1)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.tbAnIn2)
        Me.Controls.Add(Me.tbAnIn1)
        Me.Controls.Add(Me.pbAOut2)
        Me.Controls.Add(Me.pbAOut1)
        Me.Controls.Add(Me.pbAIn2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pbAIn1)
        Me.Controls.Add(Me.picPort)
        Me.Controls.Add(Me.picArrowIn2)
        Me.Controls.Add(Me.picArrowIn1)
        Me.Name = "Analog300"
        Me.Size = New System.Drawing.Size(436, 436)
        CType(Me.picPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picArrowIn2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picArrowIn1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picPort As System.Windows.Forms.PictureBox
    Friend WithEvents pbAIn1 As Pinout.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pbAIn2 As Pinout.ProgressBar
    Friend WithEvents pbAOut1 As Pinout.ProgressBar
    Friend WithEvents pbAOut2 As Pinout.ProgressBar
    Friend WithEvents tbAnIn1 As System.Windows.Forms.TextBox
    Friend WithEvents tbAnIn2 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tbAnOut1 As System.Windows.Forms.TextBox
    Friend WithEvents tbAnOut2 As System.Windows.Forms.TextBox
    Friend WithEvents tbAnIn1Var As System.Windows.Forms.TextBox
    Friend WithEvents tbAnIn2Var As System.Windows.Forms.TextBox
    Friend WithEvents tbAnOut1Var As System.Windows.Forms.TextBox
    Friend WithEvents tbAnOut2Var As System.Windows.Forms.TextBox
    Friend WithEvents l12V1 As System.Windows.Forms.Label
    Friend WithEvents lGND1 As System.Windows.Forms.Label
    Friend WithEvents lGND2 As System.Windows.Forms.Label
    Friend WithEvents l12V2 As System.Windows.Forms.Label
    Friend WithEvents tbAttachIn2 As System.Windows.Forms.TextBox
    Friend WithEvents tbAttachIn1 As System.Windows.Forms.TextBox
    Friend WithEvents picArrowIn2 As System.Windows.Forms.PictureBox
    Friend WithEvents picArrowIn1 As System.Windows.Forms.PictureBox
    Friend WithEvents ttAna As System.Windows.Forms.ToolTip
    Friend WithEvents tbWarning As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label

End Class
