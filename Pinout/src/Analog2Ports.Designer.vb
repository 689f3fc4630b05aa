<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Analog2Ports
#Region "Windows Form Designer generated code"

    'Windows Form Designer requires the following procedure
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ttAna As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ttAna = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbWarning = New System.Windows.Forms.TextBox()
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
        Me.tbWarning.Location = New System.Drawing.Point(120, 400)
        Me.tbWarning.Multiline = True
        Me.tbWarning.Name = "tbWarning"
        Me.tbWarning.ReadOnly = True
        Me.tbWarning.Size = New System.Drawing.Size(253, 36)
        Me.tbWarning.TabIndex = 82
        Me.tbWarning.TabStop = False
        Me.tbWarning.Visible = False
        '
        'Analog2Ports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tbWarning)
        Me.Name = "Analog2Ports"
        Me.Size = New System.Drawing.Size(436, 436)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tbWarning As System.Windows.Forms.TextBox

#End Region

End Class
