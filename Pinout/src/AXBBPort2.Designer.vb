<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AXBBPort2
    Inherits Pinout.DigitalPort

    'UserControl overrides dispose to clean up the component list.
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
        Me.pbPort = New System.Windows.Forms.PictureBox()
        Me.ttInfo = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.pbPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbPort
        '
        Me.pbPort.Image = My.Resources.AXBB2
        Me.pbPort.Location = New System.Drawing.Point(180, 0)
        Me.pbPort.Name = "pbPort"
        Me.pbPort.Size = New System.Drawing.Size(76, 436)
        Me.pbPort.TabIndex = 2
        Me.pbPort.TabStop = False
        '
        'ttInfo
        '
        Me.ttInfo.AutoPopDelay = 30000
        Me.ttInfo.InitialDelay = 1
        Me.ttInfo.ReshowDelay = 100
        '
        'AXBBPort2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pbPort)
        Me.Name = "AXBBPort2"
        Me.Size = New System.Drawing.Size(436, 436)
        CType(Me.pbPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pbPort As System.Windows.Forms.PictureBox
    Friend WithEvents ttInfo As System.Windows.Forms.ToolTip

End Class
