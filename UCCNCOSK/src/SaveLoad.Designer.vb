<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveLoad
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
        Me.btnM01 = New System.Windows.Forms.Button()
        Me.btnM02 = New System.Windows.Forms.Button()
        Me.btnM03 = New System.Windows.Forms.Button()
        Me.btnM04 = New System.Windows.Forms.Button()
        Me.btnM05 = New System.Windows.Forms.Button()
        Me.btnM06 = New System.Windows.Forms.Button()
        Me.btnM07 = New System.Windows.Forms.Button()
        Me.btnM08 = New System.Windows.Forms.Button()
        Me.btnM09 = New System.Windows.Forms.Button()
        Me.btnM10 = New System.Windows.Forms.Button()
        Me.btnESC = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnM01
        '
        Me.btnM01.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnM01.Location = New System.Drawing.Point(11, 12)
        Me.btnM01.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnM01.Name = "btnM01"
        Me.btnM01.Size = New System.Drawing.Size(448, 56)
        Me.btnM01.TabIndex = 1
        Me.btnM01.Text = "1"
        Me.btnM01.UseVisualStyleBackColor = True
        '
        'btnM02
        '
        Me.btnM02.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnM02.Location = New System.Drawing.Point(11, 74)
        Me.btnM02.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnM02.Name = "btnM02"
        Me.btnM02.Size = New System.Drawing.Size(448, 56)
        Me.btnM02.TabIndex = 2
        Me.btnM02.Text = "2"
        Me.btnM02.UseVisualStyleBackColor = True
        '
        'btnM03
        '
        Me.btnM03.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnM03.Location = New System.Drawing.Point(11, 136)
        Me.btnM03.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnM03.Name = "btnM03"
        Me.btnM03.Size = New System.Drawing.Size(448, 56)
        Me.btnM03.TabIndex = 3
        Me.btnM03.Text = "3"
        Me.btnM03.UseVisualStyleBackColor = True
        '
        'btnM04
        '
        Me.btnM04.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnM04.Location = New System.Drawing.Point(11, 198)
        Me.btnM04.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnM04.Name = "btnM04"
        Me.btnM04.Size = New System.Drawing.Size(448, 56)
        Me.btnM04.TabIndex = 4
        Me.btnM04.Text = "4"
        Me.btnM04.UseVisualStyleBackColor = True
        '
        'btnM05
        '
        Me.btnM05.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnM05.Location = New System.Drawing.Point(11, 260)
        Me.btnM05.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnM05.Name = "btnM05"
        Me.btnM05.Size = New System.Drawing.Size(448, 56)
        Me.btnM05.TabIndex = 5
        Me.btnM05.Text = "5"
        Me.btnM05.UseVisualStyleBackColor = True
        '
        'btnM06
        '
        Me.btnM06.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnM06.Location = New System.Drawing.Point(463, 12)
        Me.btnM06.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnM06.Name = "btnM06"
        Me.btnM06.Size = New System.Drawing.Size(448, 56)
        Me.btnM06.TabIndex = 6
        Me.btnM06.Text = "6"
        Me.btnM06.UseVisualStyleBackColor = True
        '
        'btnM07
        '
        Me.btnM07.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnM07.Location = New System.Drawing.Point(463, 74)
        Me.btnM07.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnM07.Name = "btnM07"
        Me.btnM07.Size = New System.Drawing.Size(448, 56)
        Me.btnM07.TabIndex = 7
        Me.btnM07.Text = "7"
        Me.btnM07.UseVisualStyleBackColor = True
        '
        'btnM08
        '
        Me.btnM08.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnM08.Location = New System.Drawing.Point(463, 136)
        Me.btnM08.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnM08.Name = "btnM08"
        Me.btnM08.Size = New System.Drawing.Size(448, 56)
        Me.btnM08.TabIndex = 8
        Me.btnM08.Text = "8"
        Me.btnM08.UseVisualStyleBackColor = True
        '
        'btnM09
        '
        Me.btnM09.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnM09.Location = New System.Drawing.Point(463, 198)
        Me.btnM09.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnM09.Name = "btnM09"
        Me.btnM09.Size = New System.Drawing.Size(448, 56)
        Me.btnM09.TabIndex = 9
        Me.btnM09.Text = "9"
        Me.btnM09.UseVisualStyleBackColor = True
        '
        'btnM10
        '
        Me.btnM10.Font = New System.Drawing.Font("Lucida Console", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnM10.Location = New System.Drawing.Point(463, 260)
        Me.btnM10.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnM10.Name = "btnM10"
        Me.btnM10.Size = New System.Drawing.Size(448, 56)
        Me.btnM10.TabIndex = 10
        Me.btnM10.Text = "10"
        Me.btnM10.UseVisualStyleBackColor = True
        '
        'btnESC
        '
        Me.btnESC.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnESC.Font = New System.Drawing.Font("Lucida Console", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnESC.Location = New System.Drawing.Point(433, 322)
        Me.btnESC.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnESC.Name = "btnESC"
        Me.btnESC.Size = New System.Drawing.Size(56, 56)
        Me.btnESC.TabIndex = 54
        Me.btnESC.Text = "ESC"
        Me.btnESC.UseVisualStyleBackColor = True
        '
        'SaveLoad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnESC
        Me.ClientSize = New System.Drawing.Size(922, 387)
        Me.Controls.Add(Me.btnESC)
        Me.Controls.Add(Me.btnM10)
        Me.Controls.Add(Me.btnM09)
        Me.Controls.Add(Me.btnM08)
        Me.Controls.Add(Me.btnM07)
        Me.Controls.Add(Me.btnM06)
        Me.Controls.Add(Me.btnM05)
        Me.Controls.Add(Me.btnM04)
        Me.Controls.Add(Me.btnM03)
        Me.Controls.Add(Me.btnM02)
        Me.Controls.Add(Me.btnM01)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "SaveLoad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SaveLoad"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnM01 As System.Windows.Forms.Button
    Friend WithEvents btnM02 As System.Windows.Forms.Button
    Friend WithEvents btnM03 As System.Windows.Forms.Button
    Friend WithEvents btnM04 As System.Windows.Forms.Button
    Friend WithEvents btnM05 As System.Windows.Forms.Button
    Friend WithEvents btnM06 As System.Windows.Forms.Button
    Friend WithEvents btnM07 As System.Windows.Forms.Button
    Friend WithEvents btnM08 As System.Windows.Forms.Button
    Friend WithEvents btnM09 As System.Windows.Forms.Button
    Friend WithEvents btnM10 As System.Windows.Forms.Button
    Friend WithEvents btnESC As System.Windows.Forms.Button
End Class
