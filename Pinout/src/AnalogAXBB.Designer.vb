<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AnalogAXBB
    Inherits AnalogPort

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
        Me.components = New System.ComponentModel.Container
        Me.ttAna = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbWarning = New System.Windows.Forms.TextBox
        Me.tbAttachIn1 = New System.Windows.Forms.TextBox
        Me.tbAttachIn2 = New System.Windows.Forms.TextBox
        Me.tbAnOut1Var = New System.Windows.Forms.TextBox
        Me.tbAnIn2Var = New System.Windows.Forms.TextBox
        Me.tbAnIn1Var = New System.Windows.Forms.TextBox
        Me.tbAnOut1 = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.tbAnIn2 = New System.Windows.Forms.TextBox
        Me.tbAnIn1 = New System.Windows.Forms.TextBox
        Me.pbAOut1 = New ProgressBar
        Me.pbAIn2 = New ProgressBar
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.pbAIn1 = New ProgressBar
        Me.picArrowIn2 = New System.Windows.Forms.PictureBox
        Me.picArrowIn1 = New System.Windows.Forms.PictureBox
        CType(Me.picArrowIn2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picArrowIn1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.tbWarning.Location = New System.Drawing.Point(120, 306)
        Me.tbWarning.Multiline = True
        Me.tbWarning.Name = "tbWarning"
        Me.tbWarning.ReadOnly = True
        Me.tbWarning.Size = New System.Drawing.Size(253, 80)
        Me.tbWarning.TabIndex = 67
        Me.tbWarning.TabStop = False
        Me.tbWarning.Visible = False
        '
        'tbAttachIn1
        '
        Me.tbAttachIn1.Location = New System.Drawing.Point(120, 273)
        Me.tbAttachIn1.Name = "tbAttachIn1"
        Me.tbAttachIn1.ReadOnly = True
        Me.tbAttachIn1.Size = New System.Drawing.Size(100, 20)
        Me.tbAttachIn1.TabIndex = 64
        Me.tbAttachIn1.TabStop = False
        Me.tbAttachIn1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.tbAttachIn1.Visible = False
        '
        'tbAttachIn2
        '
        Me.tbAttachIn2.Location = New System.Drawing.Point(120, 179)
        Me.tbAttachIn2.Name = "tbAttachIn2"
        Me.tbAttachIn2.ReadOnly = True
        Me.tbAttachIn2.Size = New System.Drawing.Size(100, 20)
        Me.tbAttachIn2.TabIndex = 63
        Me.tbAttachIn2.TabStop = False
        Me.tbAttachIn2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.tbAttachIn2.Visible = False
        '
        'tbAnOut1Var
        '
        Me.tbAnOut1Var.Location = New System.Drawing.Point(229, 146)
        Me.tbAnOut1Var.Name = "tbAnOut1Var"
        Me.tbAnOut1Var.ReadOnly = True
        Me.tbAnOut1Var.Size = New System.Drawing.Size(60, 20)
        Me.tbAnOut1Var.TabIndex = 57
        Me.tbAnOut1Var.TabStop = False
        Me.tbAnOut1Var.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbAnIn2Var
        '
        Me.tbAnIn2Var.Location = New System.Drawing.Point(313, 210)
        Me.tbAnIn2Var.Name = "tbAnIn2Var"
        Me.tbAnIn2Var.ReadOnly = True
        Me.tbAnIn2Var.Size = New System.Drawing.Size(60, 20)
        Me.tbAnIn2Var.TabIndex = 56
        Me.tbAnIn2Var.TabStop = False
        Me.tbAnIn2Var.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbAnIn1Var
        '
        Me.tbAnIn1Var.Location = New System.Drawing.Point(313, 242)
        Me.tbAnIn1Var.Name = "tbAnIn1Var"
        Me.tbAnIn1Var.ReadOnly = True
        Me.tbAnIn1Var.Size = New System.Drawing.Size(60, 20)
        Me.tbAnIn1Var.TabIndex = 55
        Me.tbAnIn1Var.TabStop = False
        Me.tbAnIn1Var.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbAnOut1
        '
        Me.tbAnOut1.Location = New System.Drawing.Point(313, 146)
        Me.tbAnOut1.Name = "tbAnOut1"
        Me.tbAnOut1.ReadOnly = True
        Me.tbAnOut1.Size = New System.Drawing.Size(60, 20)
        Me.tbAnOut1.TabIndex = 53
        Me.tbAnOut1.TabStop = False
        Me.tbAnOut1.Text = "0"
        Me.tbAnOut1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(292, 149)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(19, 13)
        Me.Label7.TabIndex = 51
        Me.Label7.Text = "=>"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(292, 213)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(19, 13)
        Me.Label6.TabIndex = 50
        Me.Label6.Text = "=>"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(292, 245)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(19, 13)
        Me.Label5.TabIndex = 49
        Me.Label5.Text = "=>"
        '
        'tbAnIn2
        '
        Me.tbAnIn2.Location = New System.Drawing.Point(229, 210)
        Me.tbAnIn2.Name = "tbAnIn2"
        Me.tbAnIn2.ReadOnly = True
        Me.tbAnIn2.Size = New System.Drawing.Size(60, 20)
        Me.tbAnIn2.TabIndex = 48
        Me.tbAnIn2.TabStop = False
        Me.tbAnIn2.Text = "0"
        Me.tbAnIn2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbAnIn1
        '
        Me.tbAnIn1.Location = New System.Drawing.Point(229, 242)
        Me.tbAnIn1.Name = "tbAnIn1"
        Me.tbAnIn1.ReadOnly = True
        Me.tbAnIn1.Size = New System.Drawing.Size(60, 20)
        Me.tbAnIn1.TabIndex = 47
        Me.tbAnIn1.TabStop = False
        Me.tbAnIn1.Text = "0"
        Me.tbAnIn1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'pbAOut1
        '
        Me.pbAOut1.BackColor = System.Drawing.SystemColors.Window
        Me.pbAOut1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbAOut1.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.pbAOut1.Location = New System.Drawing.Point(120, 147)
        Me.pbAOut1.Maximum = 65520
        Me.pbAOut1.Name = "pbAOut1"
        Me.pbAOut1.ShowPercent = True
        Me.pbAOut1.Size = New System.Drawing.Size(100, 18)
        Me.pbAOut1.TabIndex = 45
        Me.pbAOut1.TabStop = False
        Me.pbAOut1.Value = 0
        '
        'pbAIn2
        '
        Me.pbAIn2.BackColor = System.Drawing.SystemColors.Window
        Me.pbAIn2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbAIn2.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.pbAIn2.Location = New System.Drawing.Point(120, 211)
        Me.pbAIn2.Maximum = 65535
        Me.pbAIn2.Name = "pbAIn2"
        Me.pbAIn2.ShowPercent = True
        Me.pbAIn2.Size = New System.Drawing.Size(100, 18)
        Me.pbAIn2.TabIndex = 44
        Me.pbAIn2.TabStop = False
        Me.pbAIn2.Value = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(49, 149)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 13)
        Me.Label3.TabIndex = 42
        Me.Label3.Text = "Analog out 1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(49, 213)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 41
        Me.Label2.Text = "Analog in 2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(49, 245)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 40
        Me.Label1.Text = "Analog in 1"
        '
        'pbAIn1
        '
        Me.pbAIn1.BackColor = System.Drawing.SystemColors.Window
        Me.pbAIn1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbAIn1.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.pbAIn1.Location = New System.Drawing.Point(120, 243)
        Me.pbAIn1.Maximum = 65535
        Me.pbAIn1.Name = "pbAIn1"
        Me.pbAIn1.ShowPercent = True
        Me.pbAIn1.Size = New System.Drawing.Size(100, 18)
        Me.pbAIn1.TabIndex = 39
        Me.pbAIn1.TabStop = False
        Me.pbAIn1.Value = 0
        '
        'picArrowIn2
        '
        Me.picArrowIn2.Image = Global.Pinout.My.Resources.Resources.arrow_up
        Me.picArrowIn2.Location = New System.Drawing.Point(162, 197)
        Me.picArrowIn2.Name = "picArrowIn2"
        Me.picArrowIn2.Size = New System.Drawing.Size(16, 16)
        Me.picArrowIn2.TabIndex = 65
        Me.picArrowIn2.TabStop = False
        Me.picArrowIn2.Visible = False
        '
        'picArrowIn1
        '
        Me.picArrowIn1.Image = Global.Pinout.My.Resources.Resources.arrow_down
        Me.picArrowIn1.Location = New System.Drawing.Point(162, 259)
        Me.picArrowIn1.Name = "picArrowIn1"
        Me.picArrowIn1.Size = New System.Drawing.Size(16, 16)
        Me.picArrowIn1.TabIndex = 66
        Me.picArrowIn1.TabStop = False
        Me.picArrowIn1.Visible = False
        '
        'AnalogAXBB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tbWarning)
        Me.Controls.Add(Me.tbAttachIn1)
        Me.Controls.Add(Me.tbAttachIn2)
        Me.Controls.Add(Me.tbAnOut1Var)
        Me.Controls.Add(Me.tbAnIn2Var)
        Me.Controls.Add(Me.tbAnIn1Var)
        Me.Controls.Add(Me.tbAnOut1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.tbAnIn2)
        Me.Controls.Add(Me.tbAnIn1)
        Me.Controls.Add(Me.pbAOut1)
        Me.Controls.Add(Me.pbAIn2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pbAIn1)
        Me.Controls.Add(Me.picArrowIn2)
        Me.Controls.Add(Me.picArrowIn1)
        Me.Name = "AnalogAXBB"
        Me.Size = New System.Drawing.Size(436, 436)
        CType(Me.picArrowIn2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picArrowIn1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ttAna As System.Windows.Forms.ToolTip
    Friend WithEvents tbWarning As System.Windows.Forms.TextBox
    Friend WithEvents tbAttachIn1 As System.Windows.Forms.TextBox
    Friend WithEvents tbAttachIn2 As System.Windows.Forms.TextBox
    Friend WithEvents tbAnOut1Var As System.Windows.Forms.TextBox
    Friend WithEvents tbAnIn2Var As System.Windows.Forms.TextBox
    Friend WithEvents tbAnIn1Var As System.Windows.Forms.TextBox
    Friend WithEvents tbAnOut1 As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbAnIn2 As System.Windows.Forms.TextBox
    Friend WithEvents tbAnIn1 As System.Windows.Forms.TextBox
    Friend WithEvents pbAOut1 As ProgressBar
    Friend WithEvents pbAIn2 As ProgressBar
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pbAIn1 As ProgressBar
    Friend WithEvents picArrowIn2 As System.Windows.Forms.PictureBox
    Friend WithEvents picArrowIn1 As System.Windows.Forms.PictureBox

End Class
