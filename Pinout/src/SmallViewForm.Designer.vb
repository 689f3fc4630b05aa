<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SmallViewForm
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MoveWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpacityMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Opa100 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Opa75 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Opa50 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackgroundMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackNormal = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackDark = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ttLED = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmsMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(150, 16)
        Me.Panel1.TabIndex = 0
        '
        'cmsMenu
        '
        Me.cmsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MoveWindow, Me.OpacityMenu, Me.BackgroundMenu, Me.ToolStripSeparator1, Me.CloseToolStripMenuItem})
        Me.cmsMenu.Name = "ContextMenuStrip1"
        Me.cmsMenu.Size = New System.Drawing.Size(161, 98)
        '
        'MoveWindow
        '
        Me.MoveWindow.Name = "MoveWindow"
        Me.MoveWindow.Size = New System.Drawing.Size(160, 22)
        Me.MoveWindow.Text = "Move window"
        '
        'OpacityMenu
        '
        Me.OpacityMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Opa100, Me.Opa75, Me.Opa50})
        Me.OpacityMenu.Name = "OpacityMenu"
        Me.OpacityMenu.Size = New System.Drawing.Size(160, 22)
        Me.OpacityMenu.Text = "Opacity"
        '
        'Opa100
        '
        Me.Opa100.Name = "Opa100"
        Me.Opa100.Size = New System.Drawing.Size(102, 22)
        Me.Opa100.Text = "100%"
        '
        'Opa75
        '
        Me.Opa75.Name = "Opa75"
        Me.Opa75.Size = New System.Drawing.Size(102, 22)
        Me.Opa75.Text = "75%"
        '
        'Opa50
        '
        Me.Opa50.Name = "Opa50"
        Me.Opa50.Size = New System.Drawing.Size(102, 22)
        Me.Opa50.Text = "50%"
        '
        'BackgroundMenu
        '
        Me.BackgroundMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BackNormal, Me.BackDark})
        Me.BackgroundMenu.Name = "BackgroundMenu"
        Me.BackgroundMenu.Size = New System.Drawing.Size(160, 22)
        Me.BackgroundMenu.Text = "Background"
        '
        'BackNormal
        '
        Me.BackNormal.Name = "BackNormal"
        Me.BackNormal.Size = New System.Drawing.Size(114, 22)
        Me.BackNormal.Text = "Normal"
        '
        'BackDark
        '
        Me.BackDark.Name = "BackDark"
        Me.BackDark.Size = New System.Drawing.Size(114, 22)
        Me.BackDark.Text = "Dark"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(157, 6)
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.CloseToolStripMenuItem.Text = "Close SmallView"
        '
        'SmallViewForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(150, 16)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "SmallViewForm"
        Me.ShowInTaskbar = False
        Me.Text = "SmallViewForm"
        Me.cmsMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MoveWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpacityMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Opa100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Opa75 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Opa50 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackgroundMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackNormal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackDark As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ttLED As System.Windows.Forms.ToolTip
End Class
